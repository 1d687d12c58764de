' Lets a designer pick an OptionSet for a property from a drop-down list of the toolbars manager's
' option sets. EditValue finds the StateButtonTool being edited, either directly or through a
' CustomizeToolSurrogate, and builds an OptionSetTypeEditorForm with the current set's key. It
' then hosts that form in the editor service's drop-down. When the form closes,
' OnEditorFormClosing copies its selected key into a field and closes the drop-down. EditValue
' then looks that key up in the manager's OptionSets. If no row was chosen, the original value is
' returned.
#Region "Imports"

Imports System
Imports System.Drawing
Imports System.Drawing.Design
Imports System.ComponentModel
Imports System.Drawing.Text
Imports System.Windows.Forms
Imports System.Windows.Forms.Design

#End Region

Namespace Infragistics.Win.UltraWinToolbars.Design

#Region "namespace Infragistics.Win.UltraWinToolbars.Design"


    Public NotInheritable Class OptionSetTypeEditor
        Inherits UITypeEditor

#Region "Private Var's"

        ''' <summary>
        ''' These three fields are shared between EditValue and OnEditorFormClosing for the length
        ''' of one edit, and EditValue sets them again on each call.
        ''' </summary>
        Private edSvc As IWindowsFormsEditorService = Nothing
        Private selectedOptionSet As String = String.Empty
        Private editorForm As OptionSetTypeEditorForm = Nothing

#End Region

#Region "public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context)"

        ''' <summary>
        ''' DropDown makes the property grid show an arrow button and host the editor control below
        ''' the property rather than in a modal dialog.
        ''' </summary>
        Public Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As UITypeEditorEditStyle
            Return UITypeEditorEditStyle.DropDown
        End Function

#End Region

#Region "public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)"

        Public Overrides Function EditValue(ByVal context As ITypeDescriptorContext, ByVal provider As IServiceProvider, ByVal value As Object) As Object

            ' Without an instance, a provider or the editor service, the value comes back
            ' unchanged.
            If context IsNot Nothing AndAlso context.Instance IsNot Nothing AndAlso provider IsNot Nothing Then

                edSvc = CType(provider.GetService(GetType(IWindowsFormsEditorService)), IWindowsFormsEditorService)

                If edSvc IsNot Nothing Then

                    Dim tool As StateButtonTool = Nothing

                    Dim ctxtInstance As Object = context.Instance

                    If TypeOf ctxtInstance Is StateButtonTool Then

                        tool = TryCast(ctxtInstance, StateButtonTool)

                    ElseIf TypeOf ctxtInstance Is CustomizeToolSurrogate Then

                        ' If the surrogate wraps some other kind of tool, TryCast yields Nothing
                        ' and the original value is returned below.
                        tool = TryCast(CType(ctxtInstance, CustomizeToolSurrogate).Tool, StateButtonTool)

                    End If
                    ' Any other kind of instance gets the original value back.
                    If tool Is Nothing Then Return value


                    Dim current As OptionSet = TryCast(value, OptionSet)

                    ' A value that is not an OptionSet passes an empty key, so no row is
                    ' preselected.
                    Me.editorForm = New OptionSetTypeEditorForm(tool.ToolbarsManager, If(current Is Nothing, String.Empty, current.Key))
                    ' A Form must have TopLevel set to False before it can be hosted as a child
                    ' control inside the drop-down.
                    Me.editorForm.TopLevel = False
                    Me.editorForm.Visible = True

                    AddHandler Me.editorForm.Closing, AddressOf Me.OnEditorFormClosing
                    ' This is reset so that a selection from an earlier edit cannot carry over
                    ' into this one.
                    Me.selectedOptionSet = String.Empty
                    ' DropDownControl blocks until CloseDropDown is called, and the form's Closing
                    ' handler is what calls it after recording the selection.
                    edSvc.DropDownControl(Me.editorForm)
                    RemoveHandler Me.editorForm.Closing, AddressOf Me.OnEditorFormClosing
                    Me.editorForm.Dispose()

                    ' An empty key means no row was selected, so the incoming value is kept;
                    ' otherwise the key is resolved through the manager's OptionSets indexer.
                    If Me.selectedOptionSet <> String.Empty Then
                        value = tool.ToolbarsManager.OptionSets(Me.selectedOptionSet)
                    End If


                End If

            End If

            Return value
        End Function

#End Region ' EditValue

#Region "Private Methods"

        ''' <summary>
        ''' This runs when the form's Close is called. It reads the selection while the form still
        ''' exists, because EditValue disposes the form once DropDownControl returns.
        ''' </summary>
        Private Sub OnEditorFormClosing(ByVal sender As Object, ByVal e As CancelEventArgs)
            If Not Me.edSvc Is Nothing Then

                Me.selectedOptionSet = Me.editorForm.SelectedOptionSet
                Me.edSvc.CloseDropDown()
            End If
        End Sub


#End Region ' Private Methods


    End Class

#End Region '	OptionSetTypeEditor
End Namespace
