' Stand-in for the control vendor's FlagsEnumUITypeEditor (Infragistics.Win.Design), which is not in the code base.
' Written from the callers in Infragistics: the property-grid editor of a flags enum, a drop-down list of checkboxes, one for
' each value of the enum, whose checked values make up the edited value.
Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Windows.Forms.Design

Namespace Infragistics.Win.Design

    Public Class FlagsEnumUITypeEditor
        Inherits UITypeEditor

        Public Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As UITypeEditorEditStyle
            Return UITypeEditorEditStyle.DropDown
        End Function

        Public Overrides Function EditValue(ByVal context As ITypeDescriptorContext, ByVal provider As IServiceProvider, ByVal value As Object) As Object
            Dim service As IWindowsFormsEditorService = If(provider Is Nothing, Nothing, TryCast(provider.GetService(GetType(IWindowsFormsEditorService)), IWindowsFormsEditorService))
            If service Is Nothing OrElse value Is Nothing Then Return value
            Dim enumType As Type = value.GetType()
            Dim list As New CheckedListBox()
            list.CheckOnClick = True
            For Each v As Object In [Enum].GetValues(enumType)
                list.Items.Add(v)
            Next
            Me.UpdateCheckBoxes(enumType, list, Convert.ToInt64(value), True)
            service.DropDownControl(list)
            Dim result As Long = 0
            For Each v As Object In list.CheckedItems
                result = result Or Convert.ToInt64(v)
            Next
            Return [Enum].ToObject(enumType, result)
        End Function

        ''' <summary>Checks (add) or unchecks the items whose bits are all in bitsToCheck.</summary>
        Protected Overridable Sub UpdateCheckBoxes(ByVal enumType As Type, ByVal list As CheckedListBox, ByVal bitsToCheck As Long, ByVal add As Boolean)
            For i As Integer = 0 To list.Items.Count - 1
                Dim bits As Long = Convert.ToInt64(list.Items(i))
                If bits <> 0 AndAlso (bits And bitsToCheck) = bits Then list.SetItemChecked(i, add)
            Next
        End Sub
    End Class

End Namespace
