' Stand-in for the control vendor's DockAreaPaneEnumerator (Infragistics.Win.UltraWinDock), which is not in the code
' base: enumerates a DockAreasCollection, written like its sibling DockableControlPaneEnumerator.

Namespace Infragistics.Win.UltraWinDock

    Public Class DockAreaPaneEnumerator
        Inherits Infragistics.Shared.DisposableObjectEnumeratorBase

        Public Sub New(ByVal collection As DockAreasCollection)
            MyBase.New(collection)
        End Sub

        Public ReadOnly Shadows Property Current() As DockAreaPane
            Get
                Return DirectCast(DirectCast(Me, IEnumerator).Current, DockAreaPane)
            End Get
        End Property
    End Class

End Namespace
