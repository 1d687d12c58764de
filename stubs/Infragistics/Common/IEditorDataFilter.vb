' Stand-in for the control vendor's IEditorDataFilter (Infragistics.Win), which is not in the code base.
' Written from the callers in Infragistics: a filter that converts a value on its way between owner, editor and display.
Namespace Infragistics.Win

    Public Interface IEditorDataFilter
        Function Convert(ByVal args As EditorDataFilterConvertArgs) As Object
    End Interface

End Namespace
