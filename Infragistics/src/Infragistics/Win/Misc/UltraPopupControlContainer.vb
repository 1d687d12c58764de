Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports Infragistics.Shared
Imports Infragistics.Win
Imports System.Drawing
Imports System.Drawing.Design
Imports System.Windows.Forms

#If Not DotNet20 Then

Namespace Infragistics.Win.Misc
	''' <summary>
	''' UltraPopupControlContainer hosts a control that can be displayed and positioned anywhere on the screen.  The effect is somewhat like a pop-up menu.
	''' </summary>
	''' <remarks>
	''' <p class="body">
	''' The UltraPopupControlContainer class hosts a control that can be displayed and positioned anywhere on the screen.  The effect is somewhat like that of a pop-up menu.  The difference is in the UI developer imagination category..  Present larger and better pop-ups in your applications.  You can host any of your existing, or new, UserControls.
	''' </p>
	''' <p class="body">
	''' To use this component, set the PopupControl property to the UserControl you want hosted.  Call the Show method to display the pop-up.  A pop-up's position can be automatically determined by the invoking control's position, or you can pass an explicit point to the Show method.
	''' </p>
	''' <p class="body"><seealso cref="UltraPopupControlContainer"/>, <seealso cref="PopupInfo"/>, <seealso cref="PopupControlContainer.UltraPopupControlContainer"/></p>
	''' </remarks>
	<DefaultProperty("PopupControl"), ToolboxBitmap(GetType(UltraPopupControlContainer), "PopupControlContainer.UltraPopupControlContainer.bmp"), DesignerAttribute(GetType(Infragistics.Win.Misc.Design.UltraPopupControlContainerDesigner), GetType(IDesigner)), ToolboxItemFilterAttribute("System.Windows.Forms", System.ComponentModel.ToolboxItemFilterType.Allow), DefaultEvent("Opening")> _
	Public Class UltraPopupControlContainer
		Inherits Infragistics.Win.Misc.UltraComponentBase
		Implements IPopupItemProvider, IPopupItem, IUltraLicensedComponent

		#Region "Constructor"

		Public Sub New()
			Me.license = Utilities.ValidateLicense(GetType(UltraPopupControlContainer), Me)
		End Sub

		''' <summary>
		''' Me.New validates the license before the instance is added to the container.
		''' </summary>
		Public Sub New(ByVal container As System.ComponentModel.IContainer)
			Me.New()

			Me.componentContainer = container

			If Me.componentContainer IsNot Nothing Then
				Me.componentContainer.Add(Me)
			End If
		End Sub

		#End Region

		#Region "Private Vars"

		''' <summary>
		''' True from a successful Show until Close or close-up.
		''' </summary>
		Private displayed As Boolean
		Private popupOwner As Control
		Private popupControlValue As Control
		''' <summary>
		''' Set only when Show gets no owner, and cleared at close-up.
		''' </summary>
		Private nullOwnerForm As Form
		Private sourceControlValue As Control

		Private componentContainer As IContainer
		Private license As UltraLicense = Nothing

		#End Region

		#Region "Properties"

#Region "PopupControl"

		''' <summary>
		''' The popup window will host this control.
		''' </summary>
		''' <remarks>
		''' <p class="body">
		''' Use this property to specify the control you want to display in the pop-up window.  Note in a monitor configured mult-screen desktop, the pop-up window can be moved between each monitor even when the host control is located on one monitor.
		''' </p>
		''' <p class="body"><seealso cref="PopupControlContainer.UltraPopupControlContainer"/></p>
		''' </remarks>
		<LocalizedDescription("LD_UltraPopupControlContainer_P_PopupControl"), DefaultValue(CType(Nothing, String)), LocalizedCategory("LC_Appearance")> _
		Public Property PopupControl() As Control
			Get
				Return Me.popupControlValue
			End Get
			Set(ByVal Value As Control)
				' The same-value check comes first, so assigning the current control while shown
				' does not throw.
				If Value Is Me.popupControlValue Then
					Return
				End If

				' The hosted control cannot be swapped while the pop-up is shown.
				If Me.displayed Then
					Throw New InvalidOperationException(SR.GetString("LE__Exception_7"))
				End If

				Me.popupControlValue = Value

				' The new control is hidden as soon as it is assigned. Visible is set through its
				' PropertyDescriptor when one exists, so a sited control reports the change;
				' direct assignment is the fallback.
				Me.HideControl(Value)

				Me.NotifyPropChange(PopupControlContainerPropertyIds.PopupControl)

			End Set
		End Property


#End Region

		#End Region

		#Region "Methods"


#Region "Private Methods"

		''' <summary>
		''' Close-up callback passed to DropDownManager.DropDown. State and the table entry are
		''' cleared before Closed is raised, so Closed handlers see IsDisplayed False and
		''' FromControl no longer returns this instance.
		''' </summary>
		Private Sub OnDropDownManagerCloseUp(ByVal sender As Object, ByVal e As EventArgs)
			Me.displayed = False
			Me.popupOwner = Nothing
			UltraPopupControlContainer.RemoveFromDropDownList(Me, Me.popupControlValue)

			' Set only when Show created a hidden owner form.
			If Me.nullOwnerForm IsNot Nothing Then
				' Close is skipped on a form already being torn down. The field is cleared either
				' way.
				If Me.nullOwnerForm.Disposing = False AndAlso _
					Me.nullOwnerForm.IsDisposed = False Then
					Me.nullOwnerForm.Close()
				End If

				Me.nullOwnerForm = Nothing
			End If

			Me.OnClosed(EventArgs.Empty)
		End Sub

#End Region

#Region "Show(...)"

		''' <summary>
		''' Shows the pop-up window with the current mouse position as the anchor location.
		''' </summary>
		''' <remarks>
		''' <p class="body"><seealso cref="PopupControlContainer.UltraPopupControlContainer.Show()"/></p>
		''' </remarks>
		Public Sub Show()
			' Control.MousePosition is in screen coordinates.
			Me.Show(Control.MousePosition)
		End Sub

		''' <summary>
		''' Shows the pop-up window with a client coordinates point location as the anchor location.
		''' </summary>
		''' <param name="location">The client coordinate device point in which to anchor the pop-up window.</param>
		''' <remarks>
		''' <p class="body"><seealso cref="PopupControlContainer.UltraPopupControlContainer.Show(Point)"/></p>
		''' </remarks>
		Public Sub Show(ByVal location As Point)
			' A Nothing owner makes Show(PopupInfo) create a hidden owner form.
			Me.Show(Nothing, location)
		End Sub

		''' <summary>
		''' Shows the pop-up window with an owner control and the current mouse position as the anchor location.
		''' </summary>
		''' <param name="owner">Determines the host ui window for this pop-up.</param>
		''' <remarks>
		''' <p class="body"><seealso cref="PopupControlContainer.UltraPopupControlContainer.Show(Control)"/></p>
		''' </remarks>
		Public Sub Show(ByVal owner As Control)

			Me.Show(owner, Control.MousePosition)

		End Sub

		''' <summary>
		''' Shows the pop-up window with an owner control and a client location as the anchor location.
		''' </summary>
		''' <param name="owner">Determines the host ui window for this pop-up.</param>
		''' <param name="location">The client coordinate device point in which to anchor the pop-up window.</param>
		''' <remarks>
		''' <p class="body"><seealso cref="PopupControlContainer.UltraPopupControlContainer.Show(Control, Point)"/></p>
		''' </remarks>
		Public Sub Show(ByVal owner As Control, ByVal location As Point)
			Dim info As New PopupInfo(owner)
			info.PreferredLocation = location
			' The owner also becomes SourceControl.
			info.SourceControl = owner
			Me.Show(info)
		End Sub

#End Region

		Private Sub HideControl(ByVal control As Control)
			If Not control Is Nothing Then

				Dim propetyDescriptorCollection As PropertyDescriptorCollection = TypeDescriptor.GetProperties(control)
				Dim visibleProperty As PropertyDescriptor = If(propetyDescriptorCollection Is Nothing, Nothing, propetyDescriptorCollection("Visible"))

				If visibleProperty IsNot Nothing Then
					visibleProperty.SetValue(control, False)
				Else
					control.Visible = False
				End If
			End If
		End Sub

		Private Shared Sub AddToDropDownList(ByVal popup As UltraPopupControlContainer, ByVal droppedDownControl As Control)
			' Keyed by the hosted control. Hashtable.Add throws if the key is already present, so
			' the entry must be removed at close-up before that control is shown again.
			DropDownList.Add(droppedDownControl, popup)
		End Sub

		Private Shared Sub RemoveFromDropDownList(ByVal popup As UltraPopupControlContainer, ByVal droppedDownControl As Control)
			DropDownList.Remove(droppedDownControl)
		End Sub

		''' <summary>
		''' One table shared by all instances, created on first use with initial capacity 4.
		''' </summary>
		Private Shared ReadOnly Property DropDownList() As Hashtable
			Get
				If UltraPopupControlContainer.dropDownTable Is Nothing Then
					UltraPopupControlContainer.dropDownTable = New Hashtable(4)
				End If

				Return UltraPopupControlContainer.dropDownTable
			End Get
		End Property

		''' <summary>
		''' Returns the shown container whose hosted control is the given control or contains it at
		''' any depth. Returns Nothing when no pop-up is shown or none matches.
		''' </summary>
		Public Shared Function FromControl(ByVal control As Control) As UltraPopupControlContainer

			' Reads the field directly so a lookup never creates the table.
			If dropDownTable Is Nothing OrElse DropDownList.Count <= 0 Then
				Return Nothing
			End If

			Dim keyCollection As ICollection = dropDownTable.Keys

			For Each ctrl As Control In keyCollection
				If control Is ctrl OrElse IsChildControl(ctrl, control) Then
					Return TryCast(DropDownList.Item(ctrl), UltraPopupControlContainer)
				End If
			Next

			Return Nothing
		End Function

		''' <summary>
		''' Depth-first search through Controls. A control with no children yields False.
		''' </summary>
		Private Shared Function IsChildControl(ByVal control As Control, ByVal childControl As Control) As Boolean
			For i As Integer = 0 To control.Controls.Count - 1
				Dim ctrl As Control = control.Controls(i)

				If childControl Is ctrl Then
					Return True
				End If

				If IsChildControl(ctrl, childControl) Then
					Return True
				End If
			Next

			Return False
		End Function

#Region "Events"

		''' <summary>
		''' Shared keys into the Events list, one per event, so each instance stores only the events
		''' that have handlers.
		''' </summary>
		Private Shared ReadOnly EventOpening As New Object()
		''' <summary>
		''' Occurs right before displaying the pop-up window.
		''' </summary>
		''' <remarks>
		''' <p class="body">
		''' The Opening event is fired when the pop-up window is about to display.  This event is cancelable too.
		''' </p>
		''' <p class="body"><seealso cref="PopupControlContainer.UltraPopupControlContainer"/></p>
		''' </remarks>
		<LocalizedCategory("LC_Action"), LocalizedDescription("LD_UltraPopupControlContainer_E_Opening")> _
		Public Custom Event Opening As CancelEventHandler
			AddHandler(ByVal value As CancelEventHandler)
				Me.Events.AddHandler(EventOpening, value)
			End AddHandler
			RemoveHandler(ByVal value As CancelEventHandler)
				Me.Events.RemoveHandler(EventOpening, value)
			End RemoveHandler
			RaiseEvent(ByVal sender As Object, ByVal e As CancelEventArgs)
				Dim handler As CancelEventHandler = CType(Me.Events(EventOpening), CancelEventHandler)
				If handler IsNot Nothing Then
					handler(sender, e)
				End If
			End RaiseEvent
		End Event

		Private Shared ReadOnly EventOpened As New Object()
		''' <summary>
		''' Occurs after the pop-up window is displayed.
		''' </summary>
		<LocalizedCategory("LC_Action"), LocalizedDescription("LD_UltraPopupControlContainer_E_Opened")> _
		Public Custom Event Opened As EventHandler
			AddHandler(ByVal value As EventHandler)
				Me.Events.AddHandler(EventOpened, value)
			End AddHandler
			RemoveHandler(ByVal value As EventHandler)
				Me.Events.RemoveHandler(EventOpened, value)
			End RemoveHandler
			RaiseEvent(ByVal sender As Object, ByVal e As EventArgs)
				Dim handler As EventHandler = CType(Me.Events(EventOpened), EventHandler)
				If handler IsNot Nothing Then
					handler(sender, e)
				End If
			End RaiseEvent
		End Event


		Private Shared dropDownTable As Hashtable = Nothing

		''' <summary>
		''' Handlers receive this instance as sender.
		''' </summary>
		Protected Overridable Sub OnOpening(ByVal e As CancelEventArgs)
			Dim handler As CancelEventHandler = CType(Me.Events(EventOpening), CancelEventHandler)
			If handler IsNot Nothing Then
				handler(Me, e)
			End If

		End Sub

		Protected Overridable Sub OnOpened(ByVal e As EventArgs)
			Dim handler As EventHandler = CType(Me.Events(EventOpened), EventHandler)
			If handler IsNot Nothing Then
				handler(Me, e)
			End If
		End Sub

		Protected Overridable Sub OnClosed(ByVal e As EventArgs)
			Dim handler As EventHandler = CType(Me.Events(EventClosed), EventHandler)
			If handler IsNot Nothing Then
				handler(Me, e)
			End If
		End Sub

#End Region

		#End Region

		#Region "Design Time related code"

#Region "About property (Win Forms deginer)"

		<LocalizedDescription("LD_UltraPopupControlContainer_P_About"), LocalizedCategory("LC_Design"), EditorAttribute(GetType(AboutDialogEditor), GetType(UITypeEditor)), ParenthesizePropertyName(True), MergableProperty(False), DesignOnly(True), EditorBrowsableAttribute(EditorBrowsableState.Never), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property About() As Object
			Get
				Return Nothing
			End Get
		End Property

#End Region

		#End Region

#Region "IPopupItemProvider "

#Region "IPopupItemProvider GetPopupItem"
		''' <summary>
		''' Every key maps to this instance.
		''' </summary>
		Private Function GetPopupItem(ByVal key As String) As IPopupItem Implements IPopupItemProvider.GetPopupItem
			Return Me
		End Function
#End Region

#Region "IPopupItemProvider GetPopupList"
		Private Function GetPopupList() As String() Implements IPopupItemProvider.GetPopupList
			Dim popupKey As String = Nothing
			If Not Me.popupControlValue Is Nothing Then
				' The designer name from Site wins over Control.Name. The key is Nothing when
				' there is no PopupControl.
				If Not Me.popupControlValue.Site Is Nothing Then
					popupKey = Me.popupControlValue.Site.Name
				Else
					popupKey = Me.popupControlValue.Name
				End If
			End If

			' Always a single-element array, whose element may be Nothing.
			Dim keys As String() = New String(0) {}
			keys(0) = popupKey

			Return keys
		End Function
#End Region

#Region "IPopupItemProvider VerifyPopupItemKey"
		Private Function VerifyPopupItemKey(ByVal key As String) As String Implements IPopupItemProvider.VerifyPopupItemKey
			Dim popupKey As String = Nothing
			If Not Me.popupControlValue Is Nothing Then
				If Not Me.popupControlValue.Site Is Nothing Then
					popupKey = Me.popupControlValue.Site.Name
				Else
					popupKey = Me.popupControlValue.Name
				End If
			End If

			Return popupKey
		End Function
#End Region

#End Region ' IPopupItemProvider 

#Region " IPopupItem "

#Region "IPopupItem Close"
		''' <summary>
		''' Closes the pop-up window
		''' </summary>
		''' <remarks>
		''' <p class="body"><seealso cref="PopupControlContainer.UltraPopupControlContainer"/></p>
		''' </remarks>
		Public Overridable Sub Close() Implements IPopupItem.Close
			' No-op when not shown.
			If Me.IsDisplayed = False Then
				Return
			End If

			' Cleared before CloseDropDown. Releasing the owner, removing the table entry and
			' raising Closed are left to OnDropDownManagerCloseUp.
			Me.displayed = False

			DropDownManager.CloseDropDown(Me.popupOwner)

		End Sub
#End Region

#Region "IPopupItem Show"
		''' <summary>
		''' Shows the pop-up window with the specified PopupInfo instance.
		''' </summary>
		''' <remarks>
		''' <p class="body"><seealso cref="PopupControlContainer.UltraPopupControlContainer"/></p>
		''' </remarks>
		Public Overridable Sub Show(ByVal info As PopupInfo) Implements IPopupItem.Show

			' Showing while already shown closes the current pop-up first.
			If Me.IsDisplayed Then
				Me.Close()
			End If

			Dim cancel As New CancelEventArgs()
			' Opening fires before the info and PopupControl checks, so its handlers run even when
			' nothing will be shown.
			Me.OnOpening(cancel)

			If cancel.Cancel Then
				Return
			End If

			' With no info or no PopupControl, return without showing and without raising Opened.
			If info Is Nothing OrElse Me.popupControlValue Is Nothing Then
				Return
			End If

			Dim owner As Control = info.Owner

			If owner Is Nothing Then


				' With no owner, a form is placed off-screen at (-10000, -10000), kept out of the
				' taskbar, made topmost and activated so the drop-down has an owner window. It is
				' closed in OnDropDownManagerCloseUp, or below when the drop-down does not open.
				Dim nullOwnerForm As New Form()
				owner = nullOwnerForm
				Me.nullOwnerForm = nullOwnerForm

				nullOwnerForm.ShowInTaskbar = False
				nullOwnerForm.StartPosition = System.Windows.Forms.FormStartPosition.Manual
				nullOwnerForm.Location = New Point(-10000, -10000)
				nullOwnerForm.TopMost = True
				nullOwnerForm.Show()
				nullOwnerForm.Activate()

			End If

			Me.popupOwner = owner

			Dim handler As EventHandler = New EventHandler(AddressOf Me.OnDropDownManagerCloseUp)
			Dim size As Size = Me.popupControlValue.Size
			Dim position As DropDownPosition = info.Position
			' SourceControl is set on every Show that gets this far, and it is not cleared at
			' close-up.
			Me.sourceControlValue = info.SourceControl

			' The pop-up takes the hosted control's current Size.
			DropDownManager.DropDown(Me.popupOwner, Me.popupControlValue, Nothing, handler, info.ExclusionRect, size, info.PreferredLocation, info.AlignRight, True, True, True, position, True)
			' Displayed reflects whether DropDownManager actually opened the drop-down. When it
			' did not, no table entry is added and Opened is not raised.
			Me.displayed = DropDownManager.IsDroppedDown(Me.popupOwner)

			If Me.displayed Then
				UltraPopupControlContainer.AddToDropDownList(Me, Me.popupControlValue)

				Me.OnOpened(EventArgs.Empty)
			ElseIf Me.nullOwnerForm IsNot Nothing Then
				Me.nullOwnerForm.Close()
				Me.nullOwnerForm = Nothing
				Me.popupOwner = Nothing
			End If

		End Sub
#End Region

#Region "IPopupItem Closed"
		Private Shared ReadOnly EventClosed As New Object()
		''' <summary>
		''' Occurs after the pop-up window is closed.
		''' </summary>
		''' <remarks>
		''' <p class="body"><seealso cref="PopupControlContainer.UltraPopupControlContainer"/></p>
		''' </remarks>
		<LocalizedCategory("LC_Action"), LocalizedDescription("LD_UltraPopupControlContainer_E_Closed")> _
		Public Custom Event Closed As EventHandler Implements IPopupItem.Closed
			AddHandler(ByVal value As EventHandler)
				Me.Events.AddHandler(EventClosed, value)
			End AddHandler
			RemoveHandler(ByVal value As EventHandler)
				Me.Events.RemoveHandler(EventClosed, value)
			End RemoveHandler
			RaiseEvent(ByVal sender As Object, ByVal e As EventArgs)
				Dim handler As EventHandler = CType(Me.Events(EventClosed), EventHandler)
				If handler IsNot Nothing Then
					handler(sender, e)
				End If
			End RaiseEvent
		End Event
#End Region

#Region "IPopupItem IsDisplayed"
		''' <summary>
		''' Gets a value indicating whether the pop-up window is visible.
		''' </summary>
		''' <remarks>
		''' <p class="body"><seealso cref="PopupControlContainer.UltraPopupControlContainer"/></p>
		''' </remarks>
		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property IsDisplayed() As Boolean
			Get
				Return Me.displayed
			End Get
		End Property

		Private ReadOnly Property IPopupItem_IsDisplayed() As Boolean Implements IPopupItem.IsDisplayed
			Get
				Return Me.IsDisplayed
			End Get
		End Property
#End Region

#Region "SourceControl"
		''' <summary>
		''' Gets the SourceControl (Owner) that invoked the popup window.
		''' </summary>
		''' <remarks>
		''' <p class="body"><seealso cref="PopupControlContainer.UltraPopupControlContainer"/></p>
		''' </remarks>

		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property SourceControl() As Control
			Get
				Return Me.sourceControlValue
			End Get
		End Property

		Private ReadOnly Property IPopupItem_SourceControl() As Control Implements IPopupItem.SourceControl
			Get
				Return Me.sourceControlValue
			End Get
		End Property
#End Region

#End Region ' IPopupItem

		#Region "Infragistics.Shared.IUltraLicensedComponent Interface"

		Private ReadOnly Property IUltraLicensedComponent_License() As UltraLicense Implements IUltraLicensedComponent.License
			Get
				Return Me.license
			End Get
		End Property

		#End Region

	End Class

End Namespace

Namespace Infragistics.Win.Misc.Design

	#Region "UltraPopupControlContainerDesigner"

	''' <summary>
	''' Designer that clears PopupControl when the hosted component is removed from the design
	''' surface, so the container keeps no reference to the deleted control.
	''' </summary>
	Public Class UltraPopupControlContainerDesigner
		Inherits UltraComponentDesigner


		#Region "Constructor"
		Public Sub New()
		End Sub

		#End Region

		#Region "Base Class Overrides"

		Public Overrides Sub Initialize(ByVal component As System.ComponentModel.IComponent)
			MyBase.Initialize(component)

			Me.HookComponentChangeService()
		End Sub

		Protected Overrides Sub Dispose(ByVal disposing As Boolean)
			If disposing Then
				' Detach from the component change service so it no longer holds this designer.
				Me.UnhookComponentChangeService()
			End If
			MyBase.Dispose(disposing)
		End Sub

		#End Region

		#Region "Component Change"

		Private Sub HookComponentChangeService()
			Dim CCS As IComponentChangeService = TryCast(Me.GetService(GetType(IComponentChangeService)), IComponentChangeService)

			If CCS IsNot Nothing Then
				AddHandler CCS.ComponentRemoving, AddressOf Me.OnComponentRemoving
			End If
		End Sub

		Private Sub UnhookComponentChangeService()
			Dim CCS As IComponentChangeService = TryCast(Me.GetService(GetType(IComponentChangeService)), IComponentChangeService)

			If CCS IsNot Nothing Then
				RemoveHandler CCS.ComponentRemoving, AddressOf Me.OnComponentRemoving
			End If
		End Sub

		Private Sub OnComponentRemoving(ByVal sender As Object, ByVal e As ComponentEventArgs)
			Dim PCC As UltraPopupControlContainer = TryCast(MyBase.Component, UltraPopupControlContainer)

			If PCC.PopupControl Is e.Component Then
				' Cleared through the PropertyDescriptor when available so the designer records
				' the change; direct assignment is the fallback.
				Dim props As PropertyDescriptorCollection = TypeDescriptor.GetProperties(PCC)
				Dim prop As PropertyDescriptor = If(props Is Nothing, Nothing, props("PopupControl"))

				If prop IsNot Nothing Then
					prop.SetValue(PCC, Nothing)
				Else
					PCC.PopupControl = Nothing
				End If
			End If
		End Sub

		#End Region

	End Class

	#End Region

End Namespace

#End If
