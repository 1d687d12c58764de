' Stand-in part of the control vendor's AppearanceHolder (Infragistics.Win): a member the dock manager shares with the
' tree family. The same stands in stubs/Infragistics/Tree/CoreParts.vb: App.vbproj leaves this file out when the Tree
' family is built. Written from the callers in UltraWinDock.

Namespace Infragistics.Win

    Partial Public Class AppearanceHolder
        ''' <summary>Takes the source holder's appearance: the same one when it stands in the collection, else a copy.</summary>
        Public Sub InitializeFrom(ByVal source As AppearanceHolder)
            If source Is Nothing OrElse Not source.HasAppearance Then
                Me.Reset()
                Return
            End If
            Me.Appearance = source.Clone().Appearance
        End Sub
    End Class

End Namespace
