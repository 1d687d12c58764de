' Stand-in for the control vendor's DefaultEditorOwner (Infragistics.Win.UltraWinEditors), which is not in the code
' base: an editor owner that answers from a DefaultEditorOwnerSettings. Written from the caller in Infragistics' UltraWinGrid
' folder (CustomRowFiltersDialog); only the members used.

Namespace Infragistics.Win.UltraWinEditors

    Public Class DefaultEditorOwner
        Inherits Infragistics.Win.EmbeddableEditorOwnerBase

        Private ReadOnly _settings As DefaultEditorOwnerSettings

        Public Sub New(ByVal settings As DefaultEditorOwnerSettings)
            Me._settings = If(settings, New DefaultEditorOwnerSettings())
        End Sub

        Public ReadOnly Property Settings() As DefaultEditorOwnerSettings
            Get
                Return Me._settings
            End Get
        End Property

        Public Overrides Function GetValue(ByVal ownerContext As Object) As Object
            Return Me._settings.Value
        End Function

        Public Overrides Function GetDataType(ByVal ownerContext As Object) As Type
            Return Me._settings.DataType
        End Function
    End Class

End Namespace
