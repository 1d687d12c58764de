' Stand-in for the control vendor's UITypeEditorListBase (Infragistics.Win), which is not in the code base: a
' property grid editor that drops down a list of the items GetListItems gives. Written from the callers in Infragistics.
Imports System.Drawing.Design
Imports System.Windows.Forms.Design

Namespace Infragistics.Win

    Public MustInherit Class UITypeEditorListBase
        Inherits UITypeEditor

        ''' <summary>The items to list; currentEntry is set to the one to show selected.</summary>
        Protected MustOverride Function GetListItems(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal provider As IServiceProvider, ByVal value As Object, ByRef currentEntry As Object) As Object()

        ''' <summary>The value the picked item gives.</summary>
        Protected MustOverride Function ValidateEditItem(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal provider As IServiceProvider, ByVal value As Object, ByVal selectedEntry As Object) As Object

        Public Overrides Function GetEditStyle(ByVal context As System.ComponentModel.ITypeDescriptorContext) As UITypeEditorEditStyle
            Return UITypeEditorEditStyle.DropDown
        End Function

        Public Overrides Function EditValue(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal provider As IServiceProvider, ByVal value As Object) As Object
            Dim service As IWindowsFormsEditorService = Nothing
            If provider IsNot Nothing Then service = TryCast(provider.GetService(GetType(IWindowsFormsEditorService)), IWindowsFormsEditorService)
            If service Is Nothing Then Return value

            Dim currentEntry As Object = Nothing
            Dim items As Object() = Me.GetListItems(context, provider, value, currentEntry)
            Using list As New ListBox()
                list.BorderStyle = BorderStyle.None
                list.Items.AddRange(items)
                If currentEntry IsNot Nothing Then list.SelectedItem = currentEntry
                AddHandler list.Click, Sub(sender As Object, e As EventArgs) service.CloseDropDown()
                service.DropDownControl(list)
                If list.SelectedItem Is Nothing OrElse list.SelectedItem Is currentEntry Then Return value
                Return Me.ValidateEditItem(context, provider, value, list.SelectedItem)
            End Using
        End Function

    End Class

End Namespace
