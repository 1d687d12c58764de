' Stand-in for the control vendor's dock manager interfaces (Infragistics.Win.UltraWinDock), which are not in the
' code base. Written from the implementers and callers in UltraWinDock: only the members they use.

Namespace Infragistics.Win.UltraWinDock

    ''' <summary>A window that gets the mouse messages of the drag that started in it.</summary>
    Public Interface IReceiveMouseMessage
        Sub MouseDown(ByVal e As MouseEventArgs)
        Sub MouseMove(ByVal e As MouseEventArgs)
        Sub MouseUp(ByVal e As MouseEventArgs)
        Sub DoubleClick(ByVal e As MouseEventArgs)
    End Interface

    ''' <summary>The control that shows a dock area and takes its size.</summary>
    Public Interface IDockAreaContainer
        Sub UpdateSize(ByVal size As Size)
    End Interface

End Namespace
