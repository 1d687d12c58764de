' Further members of UltraGridLayout (Infragistics' UltraWinGrid/UltraGridLayout*.vb) that its files and the grid's elements
' use but that no file of the code base holds: the grid's element and active scroll regions, the thickness of a
' border style and whether adjacent borders merge, font measuring, the auto fit style, the scroll bounds, the
' caption's border style, and the version of the scrollable row count. Written from the callers.
Imports System.ComponentModel

Namespace Infragistics.Win.UltraWinGrid

    Partial Public Class UltraGridLayout

        ''' <summary>The main element of the layout's grid (Nothing without a grid).</summary>
        Friend ReadOnly Property UIElement() As UltraGridUIElement
            Get
                Return If(Me._grid Is Nothing, Nothing, Me._grid.GridElement)
            End Get
        End Property

        Friend Function GetUIElement(ByVal verify As Boolean) As UIElement
            Dim element As UltraGridUIElement = Me.UIElement
            If element IsNot Nothing AndAlso verify Then element.VerifyChildElements(True)
            Return element
        End Function

        Friend ReadOnly Property ActiveRowScrollRegion() As RowScrollRegion
            Get
                Return If(Me._grid Is Nothing, Me.RowScrollRegions(0), Me._grid.ActiveRowScrollRegion)
            End Get
        End Property

        Friend ReadOnly Property ActiveColScrollRegion() As ColScrollRegion
            Get
                Return If(Me._grid Is Nothing, Me.ColScrollRegions(0), Me._grid.ActiveColScrollRegion)
            End Get
        End Property

        ''' <summary>The width of a border of the style: none 0, a line 1, a 3D border 2.</summary>
        Friend Function GetBorderThickness(ByVal borderStyle As UIElementBorderStyle) As Integer
            Select Case borderStyle
                Case UIElementBorderStyle.None
                    Return 0
                Case UIElementBorderStyle.Inset, UIElementBorderStyle.Raised, UIElementBorderStyle.Etched, UIElementBorderStyle.TwoColor
                    Return 2
                Case Else
                    Return 1
            End Select
        End Function

        Friend Function GetButtonThickness(ByVal buttonStyle As UIElementButtonStyle) As Integer
            Select Case buttonStyle
                Case UIElementButtonStyle.Borderless, UIElementButtonStyle.FlatBorderless, UIElementButtonStyle.PopupBorderless, UIElementButtonStyle.PopupSoftBorderless
                    Return 0
                Case UIElementButtonStyle.Button3D, UIElementButtonStyle.Button3DOld
                    Return 2
                Case Else
                    Return 1
            End Select
        End Function

        ''' <summary>True when two adjacent borders of these styles are drawn as one line (both mergeable and alike).</summary>
        Friend Function CanMergeAdjacentBorders(ByVal borderStyle1 As UIElementBorderStyle, ByVal borderStyle2 As UIElementBorderStyle) As Boolean
            Return borderStyle1 = borderStyle2 AndAlso Me.CanMergeAdjacentBorders(borderStyle1)
        End Function

        ''' <summary>True when two adjacent borders of the style are drawn as one line.</summary>
        Friend Function CanMergeAdjacentBorders(ByVal borderStyle As UIElementBorderStyle) As Boolean
            Select Case borderStyle
                Case UIElementBorderStyle.Solid, UIElementBorderStyle.Dotted, UIElementBorderStyle.Dashed, UIElementBorderStyle.Default
                    Return True
                Case Else
                    Return False
            End Select
        End Function

        ''' <summary>The font of the grid (the default font without a grid).</summary>
        Friend ReadOnly Property FontDefault() As Font
            Get
                Return If(Me._grid Is Nothing, Control.DefaultFont, Me._grid.Font)
            End Get
        End Property

        Private Function CreateFont(ByVal appData As AppearanceData) As Font
            Dim baseFont As Font = Me.FontDefault
            Dim fd As FontData = appData.FontData
            If fd Is Nothing OrElse (String.IsNullOrEmpty(fd.Name) AndAlso fd.SizeInPoints <= 0 AndAlso fd.Bold <> DefaultableBoolean.True AndAlso fd.Italic <> DefaultableBoolean.True) Then
                Return CType(baseFont.Clone(), Font)
            End If
            Dim style As FontStyle = baseFont.Style
            If fd.Bold = DefaultableBoolean.True Then style = style Or FontStyle.Bold
            If fd.Italic = DefaultableBoolean.True Then style = style Or FontStyle.Italic
            Return New Font(If(String.IsNullOrEmpty(fd.Name), baseFont.Name, fd.Name), If(fd.SizeInPoints > 0, fd.SizeInPoints, baseFont.SizeInPoints), style)
        End Function

        ''' <summary>The size of the text in the appearance's font.</summary>
        Friend Function CalculateFontSize(ByVal appData As AppearanceData, ByVal text As String) As Size
            Using font As Font = Me.CreateFont(appData)
                Return TextRenderer.MeasureText(If(String.IsNullOrEmpty(text), "W", text), font)
            End Using
        End Function

        ''' <summary>The height of a line of the appearance's font.</summary>
        Friend Function CalculateFontHeight(ByVal appData As AppearanceData) As Integer
            Using font As Font = Me.CreateFont(appData)
                Return font.Height
            End Using
        End Function

        Friend ReadOnly Property DefaultFontHeight() As Integer
            Get
                Return Me.FontDefault.Height
            End Get
        End Property

        Friend Sub ClearCachedCaptionHeight()
            Me._cachedCaptionHeight = 0
        End Sub

        Friend Sub OnBaseFontChanged()
            Me.ClearCachedCaptionHeight()
            If Me.Bands IsNot Nothing Then Me.Bands.ClearDrawCache()
        End Sub

        Public Property AutoFitStyle() As AutoFitStyle
            Get
                Return Me._autoFitStyle
            End Get
            Set(ByVal value As AutoFitStyle)
                If value <> Me._autoFitStyle Then
                    Me._autoFitStyle = value
                    Me.NotifyPropChange(PropertyIds.AutoFit)
                End If
            End Set
        End Property

        Protected Function ShouldSerializeAutoFitStyle() As Boolean
            Return Me._autoFitStyle <> AutoFitStyle.None
        End Function

        Public Sub ResetAutoFitStyle()
            Me.AutoFitStyle = AutoFitStyle.None
        End Sub

        ''' <summary>True when the columns are sized to fill the width of the grid.</summary>
        Friend ReadOnly Property AutoFitAllColumns() As Boolean
            Get
                Return Me._autoFitStyle = AutoFitStyle.ResizeAllColumns
            End Get
        End Property

        ''' <summary>True when the last column is widened to fill the width of the grid.</summary>
        Friend ReadOnly Property AutoFitExtendLastColumn() As Boolean
            Get
                Return Me._autoFitStyle = AutoFitStyle.ExtendLastColumn
            End Get
        End Property

        Public Property ScrollBounds() As ScrollBounds
            Get
                Return Me._scrollBounds
            End Get
            Set(ByVal value As ScrollBounds)
                Me._scrollBounds = value
            End Set
        End Property

        Protected Function ShouldSerializeScrollBounds() As Boolean
            Return Me._scrollBounds <> ScrollBounds.ScrollToLastItem
        End Function

        Public Sub ResetScrollBounds()
            Me._scrollBounds = ScrollBounds.ScrollToLastItem
        End Sub

        Public Property BorderStyleCaption() As UIElementBorderStyle
            Get
                Return Me._borderStyleCaption
            End Get
            Set(ByVal value As UIElementBorderStyle)
                If value <> Me._borderStyleCaption Then
                    Me._borderStyleCaption = value
                    Me.NotifyPropChange(PropertyIds.BorderStyle)
                End If
            End Set
        End Property

        Protected Function ShouldSerializeBorderStyleCaption() As Boolean
            Return Me._borderStyleCaption <> UIElementBorderStyle.Default
        End Function

        Public Sub ResetBorderStyleCaption()
            Me.BorderStyleCaption = UIElementBorderStyle.Default
        End Sub

        ''' <summary>Changes each time the number of scrollable rows may have changed.</summary>
        Friend ReadOnly Property ScrollableRowCountVersion() As Integer
            Get
                Return Me._scrollableRowCountVersion
            End Get
        End Property

        Friend Sub BumpScrollableRowCountVersion()
            Me._scrollableRowCountVersion += 1
        End Sub
    End Class

End Namespace

Namespace Infragistics.Win.UltraWinGrid

    Partial Public Class UltraGridLayout

        ''' <summary>Points the layout's appearance holders (and its override's) at its appearances collection.</summary>
        Friend Sub InitAppearanceHolders()
            If Me._appearanceHolders IsNot Nothing Then
                For Each holder As AppearanceHolder In Me._appearanceHolders
                    If holder IsNot Nothing Then holder.Collection = Me.Appearances
                Next
            End If
            If Me.HasOverride Then Me.overrideObj.InitLayout(Me)
        End Sub
    End Class

End Namespace
