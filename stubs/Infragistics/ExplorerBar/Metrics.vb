' Stand-in for the control vendor's explorer bar metrics holder and group header metrics
' (Infragistics.Win.UltraWinExplorerBar), which are not in the code base. Written from the callers in
' UltraWinExplorerBar: the header sizes and paddings, beside the family's own item and navigation pane metrics.
Namespace Infragistics.Win.UltraWinExplorerBar

    Friend Class Metrics

        Private ReadOnly _explorerBar As UltraExplorerBar
        Private _header As GroupHeaderMetrics
        Private _item As ItemMetrics
        Private _navigationPane As NavigationPaneMetrics

        Friend Sub New(ByVal explorerBar As UltraExplorerBar)
            Me._explorerBar = explorerBar
        End Sub

        Friend ReadOnly Property Header() As GroupHeaderMetrics
            Get
                If Me._header Is Nothing Then Me._header = New GroupHeaderMetrics(Me._explorerBar)
                Return Me._header
            End Get
        End Property

        Friend ReadOnly Property Item() As ItemMetrics
            Get
                If Me._item Is Nothing Then Me._item = New ItemMetrics(Me._explorerBar)
                Return Me._item
            End Get
        End Property

        Friend ReadOnly Property NavigationPane() As NavigationPaneMetrics
            Get
                If Me._navigationPane Is Nothing Then Me._navigationPane = New NavigationPaneMetrics(Me._explorerBar)
                Return Me._navigationPane
            End Get
        End Property

        Friend Sub ResetCachedMetrics()
            If Me._item IsNot Nothing Then Me._item.ResetCachedMetrics()
            Me._header = Nothing
            Me._navigationPane = Nothing
        End Sub
    End Class

    ''' <summary>Sizes of a group's header: its paddings, expansion button and height for a width.</summary>
    Friend Class GroupHeaderMetrics

        Private ReadOnly _explorerBar As UltraExplorerBar

        Friend Sub New(ByVal explorerBar As UltraExplorerBar)
            Me._explorerBar = explorerBar
        End Sub

        Friend ReadOnly Property ImagePadding() As Padding
            Get
                Return New Padding(3, 3, 3, 3)
            End Get
        End Property

        Friend ReadOnly Property ImagePaddingHorzTotal() As Integer
            Get
                Return Me.ImagePadding.Left + Me.ImagePadding.Right
            End Get
        End Property

        Friend ReadOnly Property TextPadding() As Padding
            Get
                Return New Padding(4, 4, 4, 4)
            End Get
        End Property

        Friend ReadOnly Property TextPaddingHorzTotal() As Integer
            Get
                Return Me.TextPadding.Left + Me.TextPadding.Right
            End Get
        End Property

        Friend ReadOnly Property TextPaddingHorzTotalNavigationPaneHeader() As Integer
            Get
                Return 2 * Me.TextPaddingHorzTotal
            End Get
        End Property

        Friend ReadOnly Property PaddingBetweenTextAndImage() As Padding
            Get
                Return New Padding(2, 0, 2, 0)
            End Get
        End Property

        Friend ReadOnly Property ExpandButtonSize() As Size
            Get
                Return New Size(16, 16)
            End Get
        End Property

        Friend ReadOnly Property ExpandButtonPaddingHorzTotal() As Integer
            Get
                Return 6
            End Get
        End Property

        ''' <summary>The header's height: its text's line height (or its image's, if taller) plus the paddings.</summary>
        Friend Function GetHeight(ByVal group As UltraExplorerBarGroup, ByVal width As Integer, ByVal isNavigationPaneHeader As Boolean) As Integer
            Return Me.GetHeight(group, width)
        End Function

        Friend Function GetHeight(ByVal group As UltraExplorerBarGroup, ByVal width As Integer) As Integer
            If group Is Nothing Then Return 0
            Dim font As Font = Me._explorerBar.Font
            Dim textHeight As Integer = font.Height + Me.TextPadding.Top + Me.TextPadding.Bottom
            Dim imageHeight As Integer = Me._explorerBar.GroupHeaderImageSize.Height + Me.ImagePadding.Top + Me.ImagePadding.Bottom
            Return Math.Max(textHeight, imageHeight)
        End Function
    End Class

End Namespace
