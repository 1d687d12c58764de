Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing.Design
Imports System.Windows.Forms.Design

Imports Infragistics.Win.Misc

Namespace Infragistics.Win.Misc.Design

#Region "ResolveControlContainerDialog"

	''' <summary>
	''' A dialog box that appears when the layout manager is first dropped on the form or
	''' by selecting the resolve control container link in the control layout manager's smart tag.
	''' </summary>
	Public Class ResolveControlContainerDialog

		Private layoutManager As ControlLayoutManagerBase
		Private cachedDesignerHost As IDesignerHost
		Private currentContainerControl As System.Windows.Forms.Control

#Region "Construction"

		''' <summary>
		''' Creates an instance of the resolve control container dialog.
		''' </summary>
		''' <param name="layoutManager">The control layout manager whose container control needs to be resolved.</param>
		''' <param name="showSuppressDialogOption">If true the check box to suppress future dialogs is visible; otherwise it is hidden.</param>
		Friend Sub New(ByVal layoutManager As ControlLayoutManagerBase, ByVal showSuppressDialogOption As Boolean)
			Me.InitializeComponent()
			Me.layoutManager = layoutManager
			' Seeds the list selection with the manager's current container so it is highlighted
			' when the dialog opens.
			Me.currentContainerControl = layoutManager.ContainerControl
			Me.chDontShowDialogAgain.Visible = showSuppressDialogOption

			' Setting these properties to false makes it so that the creator of the dialog cannot assign it as the 
			' owner (since its handle won't be created in 2005 and trying to do so throws an exception). It can be used
			' with the IUIService though which will set MaximizeBox and MinimizeBox to the dialog but then reset it to
			' its original value after the dialog is closed so there is actually no observable difference for the user.
			Me.MaximizeBox = True
			Me.MinimizeBox = True
			Me.ControlBox = True
			Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
			Me.MaximizeBox = False
			Me.MinimizeBox = False

			Me.InitializeDialogStrings()
		End Sub

#End Region ' Construction

		Private Sub ResolveControlContainerDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs)
			' if the user has previously chosen recommended controls, list the containers that are 
			' valid per our definition of 'recommended'
			If Me.optRecommended.Checked Then
				Me.ListControls(False)
				' ListControls ends by reading the list selection back into
				' currentContainerControl, which gives Nothing when the manager's container is not
				' listed. This line restores the manager's value before any fallback selection.
				Me.currentContainerControl = Me.layoutManager.ContainerControl


				' Falling back to All Controls fires optAll_CheckedChanged, and the next If block
				' runs too, so an empty recommended list is retried with every control in the same
				' Load pass.
				If Me.lstControls.Items.Count = 0 Then
					Me.optAll.Checked = True
				Else
					If Me.lstControls.SelectedIndex < 0 Then
						' Selecting index 0 raises SelectedIndexChanged, so the first listed
						' control becomes the container.
						Me.lstControls.SelectedIndex = 0
					End If
				End If
			End If

			' if the user has previously chosen all controls, list all visible items, update 
			' the list selection state and containerProperty
			If Me.optAll.Checked Then
				Me.ListControls(True)
				Me.currentContainerControl = Me.layoutManager.ContainerControl
				If Me.lstControls.Items.Count = 0 Then
					' When no control qualifies at all, the dialog settles on None, which clears
					' the container and disables the list.
					Me.optNone.Checked = True
				ElseIf Me.lstControls.SelectedIndex < 0 Then
					Me.lstControls.SelectedIndex = 0
				End If
			ElseIf Me.optNone.Checked Then
				Me.lstControls.Items.Clear()
			End If

		End Sub

#Region "Radio Button Handlers"
		Private Sub optRecommended_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
			If Me.optRecommended.Checked Then
				Me.ListControls(False)
			End If
		End Sub

		Private Sub optAll_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
			If Me.optAll.Checked Then
				Me.ListControls(True)
			End If
		End Sub

		Private Sub optNone_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
			If Me.optNone.Checked Then

				Me.currentContainerControl = Nothing
				Me.lstControls.Enabled = False
			Else
				' Leaving None re-reads the container from whatever is still selected. The list
				' itself is re-enabled only when ListControls runs for the newly checked option.
				Me.UpdateContainerControlFromList()
			End If
		End Sub
#End Region ' Radio Button Handlers

#Region "List Box Population/Selection Methods"

		''' <summary>
		''' Lists the available container controls.
		''' </summary>
		''' <param name="includeAllControls">True if all controls should be found. False if only recommended ones should be.</param>
		Private Sub ListControls(ByVal includeAllControls As Boolean)
			Me.lstControls.Items.Clear()

			' start looking for controls from the root
			Dim root As Control = Me.GetDesignerHostRootControl()
			If Nothing IsNot root Then
				Me.AddControlsHelper(root, includeAllControls)
				Me.SelectCurrentControl()
				Me.UpdateContainerControlFromList()
			End If

			' The list is enabled even when no root was found, undoing the disable set by the None
			' option.
			Me.lstControls.Enabled = True
		End Sub

		''' <summary>
		''' Returns the name of the specified control.
		''' </summary>
		''' <param name="control">The control whose name needs to be returned.</param>
		''' <returns>Name of the control</returns>
		Private Function GetControlName(ByVal control As Control) As String
			If Nothing Is control Then
				Return Nothing
			End If

			' The site name is preferred because it is the name the reference service resolves. An
			' unsited control falls back to Control.Name.
			If Nothing IsNot control.Site Then
				Return control.Site.Name
			End If
			Return control.Name
		End Function

		''' <summary>
		''' Selects the current container control from the list.
		''' </summary>
		Private Sub SelectCurrentControl()
			' The list was just cleared and refilled, so a container that is Nothing or not listed
			' leaves nothing selected.
			Me.lstControls.SelectedItem = GetControlName(Me.currentContainerControl)
		End Sub

		''' <summary>
		''' Adds the specified control to the list.
		''' </summary>
		''' <param name="control"></param>
		Private Sub AddControlToList(ByVal control As Control)
			' Items hold names, not controls. UpdateContainerControlFromList turns the selected
			' name back into a control through IReferenceService.
			Me.lstControls.Items.Add(GetControlName(control))
		End Sub

#End Region ' List Box Population/Selection Methods

#Region "ContainerControl"

		''' <summary>
		''' The control whose children will be positioned and sized by the layout manager.
		''' </summary>
		Public ReadOnly Property ContainerControl() As Control
			Get
				Return Me.currentContainerControl
			End Get
		End Property

#End Region ' ContainerControl

#Region "Designer Host/Root Control"

		''' <summary>
		''' Returns true if the specified control has children with designers.
		''' </summary>
		Friend Function DoesControlHaveChildrenWithDesigners(ByVal control As Control) As Boolean
			Dim host As IDesignerHost = Me.DesignerHost
			If Nothing Is host Then
				Return False
			End If

			For Each child As Control In control.Controls
				If Nothing IsNot host.GetDesigner(child) Then
					Return True
				End If
			Next child

			Return False
		End Function

		''' <summary>
		''' Returns the root of the control in the designer form or Nothing if you are not in design mode. 
		''' </summary>
		Friend Function GetDesignerHostRootControl() As Control
			Dim host As IDesignerHost = Me.DesignerHost
			If host Is Nothing Then
				Return Nothing
			End If

			Return TryCast(host.RootComponent, Control)
		End Function

		''' <summary>
		''' Recursively add all container controls (that are children of the root) to the listbox.
		''' </summary>
		''' <param name="control">Starting control</param>
		''' <param name="includeAllControls">True if all controls should be found. False if only recommended ones should be</param>
		Private Sub AddControlsHelper(ByVal control As Control, ByVal includeAllControls As Boolean)
			' add the control to the listbox if it is valid per the container's definition of 'recommended' or 'all'
			Dim isValidControl As Boolean = Me.layoutManager.IsValidControlContainer(control, Not includeAllControls)
			' Validity is decided by the layout manager. The second argument is True for the
			' recommended set and False for all controls, the same False the type converter
			' passes.
			If isValidControl Then
				Me.AddControlToList(control)
			End If

			' if this control does not have any children with designers then we are done
			' with it and the recursion can end
			If Not DoesControlHaveChildrenWithDesigners(control) Then
				Return
			End If

			' make a recursive call to add all of the valid containers with designers, (not limited to only
			' visible controls), within this control
			For Each child As Control In control.Controls
				AddControlsHelper(child, includeAllControls)
			Next child
		End Sub

#End Region ' Designer Host/Root Control

#Region "Container Control Assignment"

		''' <summary>
		''' Update the property value from the selected item in the list box
		''' </summary>
		Private Sub lstControls_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
			Me.UpdateContainerControlFromList()
		End Sub

		''' <summary>
		''' Update the property value from the selected item in the list box
		''' </summary>
		Private Sub UpdateContainerControlFromList()
			If Me.lstControls.SelectedIndex < 0 Then
				Me.currentContainerControl = Nothing
			Else
				Dim host As IDesignerHost = Me.DesignerHost
				If host IsNot Nothing Then
					Dim refService As IReferenceService = TryCast(host.GetService(GetType(IReferenceService)), IReferenceService)
					If refService IsNot Nothing Then
						' A name the reference service cannot resolve, or one that resolves to a
						' non-control, sets the container to Nothing. Without a designer host or
						' reference service the previous value is kept.
						Me.currentContainerControl = TryCast(refService.GetReference(Me.lstControls.SelectedItem.ToString()), Control)
					End If
				End If
			End If
		End Sub

#End Region ' Container Control Assignment

#Region "OK and Cancel Button Handlers"

		''' <summary>
		''' Caches the state of the suppress dialog option.
		''' </summary>
		Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
			' potentially change the state of the suppress future dialogs property
			If Me.chDontShowDialogAgain.Visible Then
				' The check box is visible only when the dialog was built with
				' showSuppressDialogOption True. The property editor passes False, so editing the
				' property never changes the stored setting.
				ControlLayoutManagerDesigner.SuppresControlContainerResolveDialog = Me.chDontShowDialogAgain.Checked
			End If

			' cmdOK's DialogResult is OK, so callers of ShowDialog see OK and then read
			' ContainerControl.
			Me.Close()
		End Sub


		''' <summary>
		''' Close Dialog
		''' </summary>
		Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
			Me.Close()
		End Sub

#End Region ' OK and Cancel Button Handlers


#Region "Private/Internal Properties"

		''' <summary>
		''' Returns the designer host for the associated layout manager.
		''' </summary>
		Private ReadOnly Property DesignerHost() As IDesignerHost
			Get
				' The host is cached only once found. While the layout manager has no Site,
				' Nothing is returned and the lookup is retried on the next call.
				If Nothing Is Me.cachedDesignerHost AndAlso Nothing IsNot Me.layoutManager.Site Then
					Me.cachedDesignerHost = TryCast(Me.layoutManager.Site.GetService(GetType(IDesignerHost)), IDesignerHost)
				End If

				Return Me.cachedDesignerHost
			End Get
		End Property

#End Region ' Private/Internal Properties

#Region "Dialog String Initializations"

		Private Sub InitializeDialogStrings()
			' dialog title
			Me.Text = SR.GetString("LayoutManagerResolveContainerDlgTitle")

			Me.lblMain.Text = SR.GetString("LayoutManagerResolveContainerDlgDescription")

			' set the resource strings for the labels
			Me.optRecommended.Text = SR.GetString("LayoutManagerResolveContainerDlgRecommended")
			Me.optNone.Text = SR.GetString("LayoutManagerResolveContainerDlgNone")
			Me.optAll.Text = SR.GetString("LayoutManagerResolveContainerDlgAllControls")
			Me.chDontShowDialogAgain.Text = SR.GetString("LayoutManagerResolveContainerDlgDoNotShow")
			Me.cmdCancel.Text = SR.GetString("LayoutManagerResolveContainerDlgCancel")
			Me.cmdOK.Text = SR.GetString("LayoutManagerResolveContainerDlgOk")
		End Sub

#End Region ' Dialog String Initializations

	End Class

#End Region ' ResolveControlContainerDialog

#Region "Layout Control Container Type Converter"

	''' <summary>
	''' A type converter for the ControlConatiner property that allows only valid controls to be assigned
	''' for the control layout manager.
	''' </summary>
	Public Class LayoutControlContainerTypeConverter
		Inherits ReferenceConverter
		Public Sub New()
			MyBase.New(GetType(Control))
		End Sub

		''' <summary>
		''' Indicates whether a set of recognized values can be retrieved by the GetStandardValues method.
		''' </summary>
		''' <param name="context">An ITypeDescriptorContext that provides a format context.</param>
		''' <returns>false always.</returns>
		Public Overloads Overrides Function GetStandardValuesSupported(ByVal context As ITypeDescriptorContext) As Boolean
			' With no standard values, the property grid offers no drop-down list of controls.
			Return False
		End Function

		''' <summary>
		''' Returns whether the specified value may be assigned as the container control.
		''' </summary>
		''' <param name="context">An ITypeDescriptorContext that specifies the context for filtering the list.</param>
		Protected Overloads Overrides Function IsValueAllowed(ByVal context As ITypeDescriptorContext, ByVal value As Object) As Boolean
			Dim layoutManager As ControlLayoutManagerBase = TryCast(context.Instance, ControlLayoutManagerBase)
			If layoutManager Is Nothing Then
				Return False
			End If

			' Nothing is allowed so the container can be cleared.
			If value Is Nothing Then
				Return True
			End If

			' Non-control values are rejected. Controls are checked with False, the same test as
			' the dialog's All Controls mode.
			Dim control As Control = TryCast(value, Control)
			If control Is Nothing Then
				Return False
			End If

			' return true if the control is a valid control container
			Return layoutManager.IsValidControlContainer(control, False)
		End Function

	End Class

#End Region ' Layout Control Container Type Converter

#Region "Layout Control Container Type Editor"

	''' <summary>
	''' Type editor for editing Control Container property
	''' </summary>
	Public Class LayoutControlContainerTypeEditor
		Inherits UITypeEditor
		Public Sub New()
		End Sub

		''' <summary>
		''' Returns Modal edit style
		''' </summary>
		''' <param name="context"></param>
		''' <returns></returns>
		Public Overloads Overrides Function GetEditStyle(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.Drawing.Design.UITypeEditorEditStyle
			Return UITypeEditorEditStyle.Modal
		End Function


		''' <summary>
		''' Shows ResolveContainerControlDialog during editing
		''' </summary>
		''' <param name="context"></param>
		''' <param name="provider"></param>
		''' <param name="value"></param>
		''' <returns></returns>
		Public Overloads Overrides Function EditValue(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal provider As System.IServiceProvider, ByVal value As Object) As Object
			' Without a layout manager instance, a provider or the editor service, the incoming
			' value is returned unchanged.
			If Nothing IsNot context AndAlso TypeOf context.Instance Is ControlLayoutManagerBase AndAlso provider IsNot Nothing Then
				Dim editorService As IWindowsFormsEditorService = DirectCast(provider.GetService(GetType(IWindowsFormsEditorService)), IWindowsFormsEditorService)

				If editorService IsNot Nothing Then
					Dim container As ControlLayoutManagerBase = TryCast(context.Instance, ControlLayoutManagerBase)
					' False hides the suppress check box, because this path is an explicit edit
					' rather than the prompt shown on drop.
					Using dialog As ResolveControlContainerDialog = New ResolveControlContainerDialog(container, False)

					' execute the dialog
					If editorService.ShowDialog(dialog) = System.Windows.Forms.DialogResult.OK Then
						' This may be Nothing when None was chosen. Cancel returns the original
						' value instead.
						Return dialog.ContainerControl
					End If
					End Using
				End If
			End If

			Return value
		End Function
	End Class

#End Region ' Layout Control Container Type Editor

End Namespace
