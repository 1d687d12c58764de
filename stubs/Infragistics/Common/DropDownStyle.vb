' Stand-in for the control vendor's DropDownStyle enum (Infragistics.Win), which is not in the code base.
' Written from the callers in Infragistics: whether a combo's text can be edited.
Namespace Infragistics.Win

    Public Enum DropDownStyle
        [Default]
        DropDown
        DropDownList
    End Enum

End Namespace
