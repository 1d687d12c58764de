' Further members of UltraGridLayout (Infragistics' UltraWinGrid/UltraGridLayout*.vb): its view style, tab navigation, scroll
' bars, row connectors, scroll region limits and scroll style, with their serialization tests and resets, whose
' fields the layout's files declare but whose properties no file holds; and its editors, made on first use.

Namespace Infragistics.Win.UltraWinGrid

    Partial Public Class UltraGridLayout

        Public Property ViewStyle() As ViewStyle
            Get
                Return Me._viewStyle
            End Get
            Set(ByVal value As ViewStyle)
                If value <> Me._viewStyle Then
                    Me._viewStyle = value
                    Me.OnLayoutPropertyChanged(PropertyIds.Style)
                End If
            End Set
        End Property

        Protected Function ShouldSerializeViewStyle() As Boolean
            Return Me._viewStyle <> ViewStyle.MultiBand
        End Function

        Public Sub ResetViewStyle()
            Me.ViewStyle = ViewStyle.MultiBand
        End Sub

        Public Property ViewStyleBand() As ViewStyleBand
            Get
                Return Me._viewStyleBand
            End Get
            Set(ByVal value As ViewStyleBand)
                If value <> Me._viewStyleBand Then
                    Me._viewStyleBand = value
                    Me.OnLayoutPropertyChanged(PropertyIds.Style)
                End If
            End Set
        End Property

        Protected Function ShouldSerializeViewStyleBand() As Boolean
            Return Me._viewStyleBand <> ViewStyleBand.Vertical
        End Function

        Public Sub ResetViewStyleBand()
            Me.ViewStyleBand = ViewStyleBand.Vertical
        End Sub

        Public Property TabNavigation() As TabNavigation
            Get
                Return Me._tabNavigation
            End Get
            Set(ByVal value As TabNavigation)
                If value <> Me._tabNavigation Then
                    Me._tabNavigation = value
                    Me.OnLayoutPropertyChanged(PropertyIds.TabStop)
                End If
            End Set
        End Property

        Protected Function ShouldSerializeTabNavigation() As Boolean
            Return Me._tabNavigation <> TabNavigation.NextCell
        End Function

        Public Sub ResetTabNavigation()
            Me.TabNavigation = TabNavigation.NextCell
        End Sub

        Public Property Scrollbars() As Scrollbars
            Get
                Return Me._scrollbars
            End Get
            Set(ByVal value As Scrollbars)
                If value <> Me._scrollbars Then
                    Me._scrollbars = value
                    Me.OnLayoutPropertyChanged(PropertyIds.Scrollbars)
                End If
            End Set
        End Property

        Protected Function ShouldSerializeScrollbars() As Boolean
            Return Me._scrollbars <> Scrollbars.Default
        End Function

        Public Sub ResetScrollbars()
            Me.Scrollbars = Scrollbars.Default
        End Sub

        Public Property RowConnectorStyle() As RowConnectorStyle
            Get
                Return Me._rowConnectorStyle
            End Get
            Set(ByVal value As RowConnectorStyle)
                If value <> Me._rowConnectorStyle Then
                    Me._rowConnectorStyle = value
                    Me.OnLayoutPropertyChanged(PropertyIds.RowConnectorStyle)
                End If
            End Set
        End Property

        Protected Function ShouldSerializeRowConnectorStyle() As Boolean
            Return Me._rowConnectorStyle <> RowConnectorStyle.Default
        End Function

        Public Sub ResetRowConnectorStyle()
            Me.RowConnectorStyle = RowConnectorStyle.Default
        End Sub

        Public Property RowConnectorColor() As Color
            Get
                Return Me._rowConnectorColor
            End Get
            Set(ByVal value As Color)
                If Not value.Equals(Me._rowConnectorColor) Then
                    Me._rowConnectorColor = value
                    Me.OnLayoutPropertyChanged(PropertyIds.RowConnectorColor)
                End If
            End Set
        End Property

        Protected Function ShouldSerializeRowConnectorColor() As Boolean
            Return Not Me._rowConnectorColor.IsEmpty
        End Function

        Public Sub ResetRowConnectorColor()
            Me.RowConnectorColor = Color.Empty
        End Sub

        Public Property MaxRowScrollRegions() As Integer
            Get
                Return Me._maxRowScrollRegions
            End Get
            Set(ByVal value As Integer)
                If value <> Me._maxRowScrollRegions Then
                    Me._maxRowScrollRegions = value
                    Me.OnLayoutPropertyChanged(PropertyIds.RowScrollRegions)
                End If
            End Set
        End Property

        Protected Function ShouldSerializeMaxRowScrollRegions() As Boolean
            Return Me._maxRowScrollRegions <> 0
        End Function

        Public Sub ResetMaxRowScrollRegions()
            Me.MaxRowScrollRegions = 0
        End Sub

        Public Property MaxColScrollRegions() As Integer
            Get
                Return Me._maxColScrollRegions
            End Get
            Set(ByVal value As Integer)
                If value <> Me._maxColScrollRegions Then
                    Me._maxColScrollRegions = value
                    Me.OnLayoutPropertyChanged(PropertyIds.ColScrollRegions)
                End If
            End Set
        End Property

        Protected Function ShouldSerializeMaxColScrollRegions() As Boolean
            Return Me._maxColScrollRegions <> 0
        End Function

        Public Sub ResetMaxColScrollRegions()
            Me.MaxColScrollRegions = 0
        End Sub

        Public Property ScrollStyle() As ScrollStyle
            Get
                Return Me._scrollStyle
            End Get
            Set(ByVal value As ScrollStyle)
                If value <> Me._scrollStyle Then
                    Me._scrollStyle = value
                    Me.OnLayoutPropertyChanged(PropertyIds.Scrollbars)
                End If
            End Set
        End Property

        Protected Function ShouldSerializeScrollStyle() As Boolean
            Return Me._scrollStyle <> ScrollStyle.Deferred
        End Function

        Public Sub ResetScrollStyle()
            Me.ScrollStyle = ScrollStyle.Deferred
        End Sub

        Private Sub OnLayoutPropertyChanged(ByVal propId As PropertyIds)
            If propId = PropertyIds.Style Then Me.ClearViewStyle()
            Me.NotifyPropChange(propId)
        End Sub

        ''' <summary>Makes the view style again from ViewStyle and ViewStyleBand when it is next used.</summary>
        Friend Sub ClearViewStyle()
            Me._viewStyleImpl = Nothing
        End Sub

        ''' <summary>The scroll bars shown: Automatic (as needed) when Default.</summary>
        Friend ReadOnly Property ScrollbarsResolved() As Scrollbars
            Get
                If Me._scrollbars = Scrollbars.Default Then Return Scrollbars.Automatic
                Return Me._scrollbars
            End Get
        End Property

        ''' <summary>The border style of the row connector lines.</summary>
        Friend ReadOnly Property RowConnectorBorderStyle() As UIElementBorderStyle
            Get
                Select Case Me._rowConnectorStyle
                    Case RowConnectorStyle.None
                        Return UIElementBorderStyle.None
                    Case RowConnectorStyle.Dashed
                        Return UIElementBorderStyle.Dashed
                    Case RowConnectorStyle.Solid
                        Return UIElementBorderStyle.Solid
                    Case RowConnectorStyle.Inset
                        Return UIElementBorderStyle.Inset
                    Case RowConnectorStyle.Raised
                        Return UIElementBorderStyle.Raised
                    Case Else
                        Return UIElementBorderStyle.Dotted
                End Select
            End Get
        End Property

        Friend Function GetColScrollRegions(ByVal verify As Boolean) As ColScrollRegionsCollection
            Dim regions As ColScrollRegionsCollection = Me.ColScrollRegions
            If verify Then regions.InitializeMetrics()
            Return regions
        End Function

        Friend Function GetActiveColScrollRegion(ByVal verify As Boolean) As ColScrollRegion
            Return Me.ActiveColScrollRegion
        End Function

        ''' <summary>The grid's client area.</summary>
        Friend ReadOnly Property ClientRect() As Rectangle
            Get
                Return If(Me._grid Is Nothing, Rectangle.Empty, Me._grid.ClientRectangle)
            End Get
        End Property

        Friend ReadOnly Property SizeOfImages() As Size
            Get
                Dim list As ImageList = If(Me._grid Is Nothing, Nothing, Me._grid.ImageList)
                Return If(list Is Nothing, New Size(16, 16), list.ImageSize)
            End Get
        End Property

        Friend Sub OnOverrideChanged()
            Me.DirtyGridElement(True)
        End Sub

        Friend Sub BumpBandCardViewVersion()
            Me.BumpScrollableRowCountVersion()
        End Sub

        Public ReadOnly Property ScrollBarLook() As Infragistics.Win.UltraWinScrollBar.ScrollBarLook
            Get
                If Me._scrollbarLook Is Nothing Then Me._scrollbarLook = New Infragistics.Win.UltraWinScrollBar.ScrollBarLook()
                Return Me._scrollbarLook
            End Get
        End Property

        Protected Function ShouldSerializeScrollBarLook() As Boolean
            Return Me._scrollbarLook IsNot Nothing
        End Function

        Public Sub ResetScrollBarLook()
            Me._scrollbarLook = Nothing
        End Sub

        ''' <summary>The layout's shared EditorWithText (made on first use).</summary>
        Friend ReadOnly Property EditorWithText() As EditorWithText
            Get
                If Me._editorWithText Is Nothing Then Me._editorWithText = New EditorWithText()
                Return Me._editorWithText
            End Get
        End Property

        ''' <summary>The layout's shared EditorWithMask (made on first use).</summary>
        Friend ReadOnly Property EditorWithMask() As EditorWithMask
            Get
                If Me._editorWithMask Is Nothing Then Me._editorWithMask = New EditorWithMask()
                Return Me._editorWithMask
            End Get
        End Property

        ''' <summary>The layout's shared DateTimeEditor (made on first use).</summary>
        Friend ReadOnly Property DateTimeEditor() As DateTimeEditor
            Get
                If Me._dateTimeEditor Is Nothing Then Me._dateTimeEditor = New DateTimeEditor()
                Return Me._dateTimeEditor
            End Get
        End Property

        ''' <summary>The layout's shared CheckEditor (made on first use).</summary>
        Friend ReadOnly Property CheckEditor() As CheckEditor
            Get
                If Me._checkEditor Is Nothing Then Me._checkEditor = New CheckEditor()
                Return Me._checkEditor
            End Get
        End Property

        ''' <summary>The layout's shared ColorPickerEditor (made on first use).</summary>
        Friend ReadOnly Property ColorPickerEditor() As ColorPickerEditor
            Get
                If Me._colorPickerEditor Is Nothing Then Me._colorPickerEditor = New ColorPickerEditor()
                Return Me._colorPickerEditor
            End Get
        End Property

    End Class

End Namespace
