' Stand-in for the control vendor's DropInfo (Infragistics.Win.UltraWinDock), which is not in the code base: where
' a dragged pane would land. Written from its caller DropLocation.

Namespace Infragistics.Win.UltraWinDock

    Partial Friend Class DropInfo
        Public DockLocation As DockedLocation
        Public DockType As DockChangeType
        Public IsValidLocation As Boolean
        Public Location As Point
        Public NewParent As DockableGroupPane
        Public NewSibling As DockablePaneBase
        Public PaneIndex As Integer
        Public PaneStyle As ChildPaneStyle

        ''' <summary>Floating where the drop location is floating, docked elsewhere.</summary>
        Public ReadOnly Property DockState() As DockedState
            Get
                Return If(Me.DockLocation = DockedLocation.Floating, DockedState.Floating, DockedState.Docked)
            End Get
        End Property

        ''' <summary>Back to "nowhere": no parent, sibling or index.</summary>
        Public Sub Reset()
            Me.DockLocation = DockedLocation.Floating
            Me.DockType = DockChangeType.FloatingWindowReposition
            Me.IsValidLocation = False
            Me.Location = Point.Empty
            Me.NewParent = Nothing
            Me.NewSibling = Nothing
            Me.PaneIndex = -1
            Me.PaneStyle = ChildPaneStyle.HorizontalSplit
        End Sub
    End Class

End Namespace
