' Stand-in for the dock manager's resource module (Infragistics.Win.UltraWinDock.SR), which is not in the code base:
' its strings come from the family's own table (Infragistics/Win/UltraWinDock/DockStrings.resx), then from the
' core's. Written from the callers in UltraWinDock.

Namespace Infragistics.Win.UltraWinDock

    Friend Module SR

        Private resourceMan As System.Resources.ResourceManager

        Private ReadOnly Property ResourceManager() As System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New System.Resources.ResourceManager("Infragistics.Win.UltraWinDock.DockStrings", GetType(SR).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        ''' <summary>The string of a resource key, formatted with args; the core's string when the family has none.</summary>
        Friend Function GetString(ByVal name As String, ByVal ParamArray args() As Object) As String
            Dim text As String = Nothing
            Try
                text = ResourceManager.GetString(name)
            Catch ex As System.Resources.MissingManifestResourceException
            End Try
            If text Is Nothing Then Return Infragistics.Win.SR.GetString(name, args)
            If args IsNot Nothing AndAlso args.Length > 0 Then
                Try
                    text = String.Format(text, args)
                Catch ex As FormatException
                End Try
            End If
            Return text
        End Function

    End Module

End Namespace
