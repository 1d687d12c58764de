' Stand-in part of the toolbars' resource module (Infragistics.Win.UltraWinToolbars.SR; its resource manager is in
' stubs/Infragistics/Core.vb, its named strings in the code base's Strings.Designer.vb): the lookup by key.
Namespace Infragistics.Win.UltraWinToolbars

    Partial Friend Module SR

        ''' <summary>The string of a resource key, formatted with args; the key itself when there is none.</summary>
        Friend Function GetString(ByVal name As String, ByVal ParamArray args() As Object) As String
            Dim text As String = Nothing
            Try
                text = ResourceManager.GetString(name, resourceCulture)
            Catch ex As System.Resources.MissingManifestResourceException
            End Try
            If text Is Nothing Then text = name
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
