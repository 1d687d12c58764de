' Stand-in part of the control vendor's PropChangeInfo (Infragistics.Shared): the change of a chain that a
' source raised. Written from the callers in Infragistics' families.
Namespace Infragistics.Shared

    Partial Public Class PropChangeInfo

        ''' <summary>The change in the chain that came from source; with Nothing, the change that started it.</summary>
        Public Function FindTrigger(ByVal source As Object) As PropChangeInfo
            Dim pci As PropChangeInfo = Me
            If source Is Nothing Then
                While pci.Trigger IsNot Nothing
                    pci = pci.Trigger
                End While
                Return pci
            End If
            Return Me.FindSource(source)
        End Function
    End Class

End Namespace
