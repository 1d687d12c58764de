#Region "Imports"

Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Windows.Forms.Design
Imports System.Drawing.Design

#End Region ' Imports

Namespace Infragistics.Win.UltraWinTabControl.Design
#Region "SelectedTabUITypeEditor Class"

    ' We will provide a TypeEditor to handle this
    <System.Runtime.InteropServices.ComVisible(False)>
    Public Class SelectedTabUITypeEditor
        Inherits System.Drawing.Design.UITypeEditor


        '/ <summary>
        '/ Edits the given value and returns the new one.
        '/ </summary>
        '/ <param name="context">TypeDescriptorContext object.</param>
        '/ <param name="provider">IServiceProvider object.</param>
        '/ <param name="value">The value to be edited.</param>
        '/ <returns>The new value.</returns>
        Public Overrides Function EditValue(context As System.ComponentModel.ITypeDescriptorContext, provider As System.IServiceProvider, value As Object) As Object
            ' Without a context, an instance or a provider there is nothing to edit, so the value
            ' comes back unchanged.
            If context IsNot Nothing AndAlso context.Instance IsNot Nothing AndAlso provider IsNot Nothing Then
                ' try to get the edit service from the provider.
                Me.edSvc = DirectCast(provider.GetService(GetType(IWindowsFormsEditorService)), IWindowsFormsEditorService)

                ' if we can get an edit service then we want to edit something.
                If Me.edSvc IsNot Nothing Then
                    ' Save the context.
                    Me.context = context

                    Me.tabControl = TryCast(context.Instance, UltraTabControlBase)
                    ' Only tab controls are handled; any other instance leaves the value as it
                    ' was.
                    If Me.tabControl Is Nothing Then Return value

                    Dim lb As DropDownListBox = Me.CreateListBox()

                    ' Shrinks the list to fit its items, so a short tab list does not open a
                    ' padded drop-down; a longer list keeps the default height.
                    If lb.PreferredHeight < lb.Height Then
                        lb.Height = lb.PreferredHeight
                    End If

                    ' Blocks until CloseDropDown is called from OnListClick or the user dismisses
                    ' the drop-down; the list box is disposed only after that.
                    Me.edSvc.DropDownControl(lb)

                    lb.Dispose()
                End If
            End If
            ' The pick is written to the control inside OnListClick, so the value passed in is
            ' always the one returned.
            Return value
        End Function


        Public Overrides Function GetEditStyle(context As System.ComponentModel.ITypeDescriptorContext) As UITypeEditorEditStyle
            ' A bound tab control gets no drop-down button; its style is None, the same as any
            ' other instance.
            If context IsNot Nothing AndAlso TypeOf context.Instance Is UltraTabControlBase Then
                Dim tabControlBase As UltraTabControlBase = TryCast(context.Instance, UltraTabControlBase)

                ' If the object is not bound, then allow this TypeEditor to return an editor.
                If Not tabControlBase.IsBound Then
                    Return UITypeEditorEditStyle.DropDown
                End If
            End If

            Return UITypeEditorEditStyle.None
        End Function


        ' The edit service
        Private edSvc As IWindowsFormsEditorService = Nothing

        ' The Control we want to edit 
        Private tabControl As UltraTabControlBase = Nothing

        ' The context we are working with
        Private context As System.ComponentModel.ITypeDescriptorContext = Nothing

        Private Function CreateListBox() As DropDownListBox
            Dim listBox As DropDownListBox = Nothing

            ' Sized from the tab count; with no tabs this is an empty array and the list shows
            ' nothing.
            Dim allTabs(tabControl.Tabs.Count - 1) As UltraTab
            tabControl.Tabs.CopyTo(allTabs, 0)

            ' Try and get the current value from the tab control property 
            Dim selectedTab As UltraTab = TryCast(context.PropertyDescriptor.GetValue(tabControl), UltraTab)

            listBox = New DropDownListBox(allTabs, selectedTab, False)
            AddHandler listBox.Click, AddressOf OnListClick

            Return listBox
        End Function

        ' This is the click handler for the list box 
        Private Sub OnListClick(sender As Object, e As EventArgs)
            Dim listBox As DropDownListBox = TryCast(sender, DropDownListBox)

            If listBox IsNot Nothing AndAlso listBox.SelectedItem IsNot Nothing AndAlso Me.tabControl IsNot Nothing Then
                ' SelectedTab is set through the control's own property; any other property using
                ' this editor goes through its descriptor.
                If context IsNot Nothing AndAlso TypeOf context.Instance Is UltraTabControlBase AndAlso context.PropertyDescriptor.Name = "SelectedTab" Then
                    Me.tabControl.SelectedTab = TryCast(listBox.SelectedItem, UltraTab)
                Else
                    context.PropertyDescriptor.SetValue(Me.tabControl, listBox.SelectedItem)
                End If
            End If

            ' close the drop down
            If Me.edSvc IsNot Nothing Then
                ' Closing ends the blocking DropDownControl call in EditValue, even when nothing
                ' was selected.
                Me.edSvc.CloseDropDown()
            End If
        End Sub
    End Class

#End Region ' SelectedTabUITypeEditor Class
End Namespace
