' Provides a grid-based drop-down component whose public events are stored in the component's
' Events list, each under its own shared key object. Every firing path checks the
' DropDownEventManager's CanFireEvent and raises and lowers its in-progress count around the
' handlers, so disabled events are skipped and InInitializeLayout, IsEventInProgress and
' FireCommonEvent can see which events are running. FireCommonEvent maps shared grid event ids to
' drop-down ids and sends them through FireEvent, which dispatches to the On methods. The
' constructor validates a license and, outside design mode, hides the control and makes it
' non-selectable. Property changes coming from DisplayLayout either dirty the grid element or only
' invalidate, and active-row changes invalidate both the old and the new row.
Namespace Infragistics.Win.UltraWinGrid
    <System.ComponentModel.DefaultProperty("DisplayLayout"), _
        System.Drawing.ToolboxBitmap(GetType(UltraDropDown)), System.ComponentModel.DesignerAttribute("Infragistics.Win.UltraWinGrid.Design.UltraGridDesigner, Infragistics.Win.UltraWinGrid.v5.2.Design, Version=5.2.20052.31, Culture=neutral, PublicKeyToken=7dd5c3163f2cd0cb"), _
        System.ComponentModel.DefaultEvent("InitializeLayout")> _
    Public Class UltraDropDown
        Inherits UltraDropDownBase
        Implements Infragistics.Shared.IUltraLicensedComponent

#Region "Events"

#Region "InitializeLayout"

		' Public event declaration for "InitializeLayout" event
		'
		<LocalizedDescription("LD_UltraDropDown_E_InitializeLayout")> _
		Public Shadows Custom Event InitializeLayout As InitializeLayoutEventHandler
			AddHandler(ByVal value As InitializeLayoutEventHandler)
				' Handlers are combined into the component's EventHandlerList under the shared
				' key, so every subscriber shares one delegate entry.
				Me.Events.AddHandler(EVENT_INTIALIZELAYOUT, value)
			End AddHandler
			RemoveHandler(ByVal value As InitializeLayoutEventHandler)
				Me.Events.RemoveHandler(EVENT_INTIALIZELAYOUT, value)
			End RemoveHandler
			RaiseEvent(ByVal sender As Object, ByVal e As InitializeLayoutEventArgs)
				' The lookup returns Nothing when there are no subscribers, and the null check
				' skips the call in that case.
				Dim handler As InitializeLayoutEventHandler = CType(Me.Events(EVENT_INTIALIZELAYOUT), InitializeLayoutEventHandler)
				If handler IsNot Nothing Then
					handler.Invoke(sender, e)
				End If
			End RaiseEvent
		End Event

		' private static object to hold event key in the pevent table
		'
		Private Shared ReadOnly EVENT_INTIALIZELAYOUT As Object = New Object

#End Region ' InitializeLayout

#Region "InitializeRow"

		' Public event declaration for "InitializeRow" event
		'
		<LocalizedDescription("LD_UltraDropDown_E_InitializeRow")> _
		Public Shadows Custom Event InitializeRow As InitializeRowEventHandler
			AddHandler(ByVal value As InitializeRowEventHandler)
				Me.Events.AddHandler(EVENT_INTIALIZEROW, value)
			End AddHandler
			RemoveHandler(ByVal value As InitializeRowEventHandler)
				Me.Events.RemoveHandler(EVENT_INTIALIZEROW, value)
			End RemoveHandler
			RaiseEvent(ByVal sender As Object, ByVal e As InitializeRowEventArgs)
				Dim handler As InitializeRowEventHandler = CType(Me.Events(EVENT_INTIALIZEROW), InitializeRowEventHandler)
				If handler IsNot Nothing Then
					handler.Invoke(sender, e)
				End If
			End RaiseEvent
		End Event

		' private static object to hold event key in the pevent table
		'
		Private Shared ReadOnly EVENT_INTIALIZEROW As Object = New Object

#End Region ' InitializeRow

#Region "AfterDropDown"

		' Public event declaration for "AfterDropDown" event
		'
		<LocalizedDescription("LD_UltraDropDown_E_AfterDropDown")> _
		Public Custom Event AfterDropDown As DropDownEventHandler
			AddHandler(ByVal value As DropDownEventHandler)
				Me.Events.AddHandler(EVENT_AFTERDROPDOWN, value)
			End AddHandler
			RemoveHandler(ByVal value As DropDownEventHandler)
				Me.Events.RemoveHandler(EVENT_AFTERDROPDOWN, value)
			End RemoveHandler
			RaiseEvent(ByVal sender As Object, ByVal e As DropDownEventArgs)
				Dim handler As DropDownEventHandler = CType(Me.Events(EVENT_AFTERDROPDOWN), DropDownEventHandler)
				If handler IsNot Nothing Then
					handler.Invoke(sender, e)
				End If
			End RaiseEvent
		End Event

		' private static object to hold event key in the pevent table
		'
		Private Shared ReadOnly EVENT_AFTERDROPDOWN As Object = New Object

#End Region ' AfterDropDown

#Region "AfterCloseUp"

		' Public event declaration for "AfterCloseUp" event
		'
		<LocalizedDescription("LD_UltraDropDown_E_AfterCloseUp")> _
		Public Custom Event AfterCloseUp As DropDownEventHandler
			AddHandler(ByVal value As DropDownEventHandler)
				Me.Events.AddHandler(EVENT_AFTERCLOSEUP, value)
			End AddHandler
			RemoveHandler(ByVal value As DropDownEventHandler)
				Me.Events.RemoveHandler(EVENT_AFTERCLOSEUP, value)
			End RemoveHandler
			RaiseEvent(ByVal sender As Object, ByVal e As DropDownEventArgs)
				Dim handler As DropDownEventHandler = CType(Me.Events(EVENT_AFTERCLOSEUP), DropDownEventHandler)
				If handler IsNot Nothing Then
					handler.Invoke(sender, e)
				End If
			End RaiseEvent
		End Event

		' private static object to hold event key in the pevent table
		'
		Private Shared ReadOnly EVENT_AFTERCLOSEUP As Object = New Object

#End Region ' AfterCloseUp

#Region "BeforeDropDown"

		' Public event declaration for "BeforeDropDown" event
		'
		<LocalizedDescription("LD_UltraDropDown_E_BeforeDropDown")> _
		Public Custom Event BeforeDropDown As System.ComponentModel.CancelEventHandler
			AddHandler(ByVal value As System.ComponentModel.CancelEventHandler)
				Me.Events.AddHandler(EVENT_BEFOREDROPDOWN, value)
			End AddHandler
			RemoveHandler(ByVal value As System.ComponentModel.CancelEventHandler)
				Me.Events.RemoveHandler(EVENT_BEFOREDROPDOWN, value)
			End RemoveHandler
			RaiseEvent(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
				Dim handler As System.ComponentModel.CancelEventHandler = CType(Me.Events(EVENT_BEFOREDROPDOWN), System.ComponentModel.CancelEventHandler)
				If handler IsNot Nothing Then
					handler.Invoke(sender, e)
				End If
			End RaiseEvent
		End Event

		' private static object to hold event key in the pevent table
		'
		Private Shared ReadOnly EVENT_BEFOREDROPDOWN As Object = New Object

#End Region ' BeforeDropDown

#Region "RowSelected"

		' Public event declaration for "RowSelected" event
		'
		<LocalizedDescription("LD_UltraDropDown_E_RowSelected")> _
		Public Custom Event RowSelected As RowSelectedEventHandler
			AddHandler(ByVal value As RowSelectedEventHandler)
				Me.Events.AddHandler(EVENT_ROWSELECTED, value)
			End AddHandler
			RemoveHandler(ByVal value As RowSelectedEventHandler)
				Me.Events.RemoveHandler(EVENT_ROWSELECTED, value)
			End RemoveHandler
			RaiseEvent(ByVal sender As Object, ByVal e As RowSelectedEventArgs)
				Dim handler As RowSelectedEventHandler = CType(Me.Events(EVENT_ROWSELECTED), RowSelectedEventHandler)
				If handler IsNot Nothing Then
					handler.Invoke(sender, e)
				End If
			End RaiseEvent
		End Event

		' private static object to hold event key in the pevent table
		'
		Private Shared ReadOnly EVENT_ROWSELECTED As Object = New Object

#End Region ' RowSelected

#End Region 'Events

#Region "Member Variables"

		''' <summary>
		''' Holds the license returned by validation in the constructor, and is released in Dispose.
		''' </summary>
		Private license As Infragistics.Shared.UltraLicense = Nothing
		''' <summary>
		''' Created lazily by the EventManager property on first access.
		''' </summary>
		Private _eventManager As DropDownEventManager = Nothing

#End Region ' Member Variables

#Region "Constructors"

		Public Sub New()

			' The constructor will attempt bind to a Infragistics license. The 
			' Validate call is designed to fail if we are not in design mode 
			' unless a runtime license is present.
			'
			Try
				' TryCast yields Nothing if the validated license is not an UltraLicense; a
				' LicenseException from Validate is not caught here and leaves the constructor.
				Me.license = TryCast(System.ComponentModel.LicenseManager.Validate(GetType(UltraDropDown), Me), Infragistics.Shared.UltraLicense)
            Catch ex As System.IO.FileNotFoundException
                ' ignore the error if we are not in design mode - this assembly
				' is referenced in case statements and will get loaded when the compiler
				' first encounters it, which can happen before licensetest.dll is loaded.
			End Try

			' At runtime the drop-down is hidden and cannot take focus; in design mode it stays
			' visible so it can be worked with on the design surface.
			If Not Me.DesignMode Then
				MyBase.Visible = False
				MyBase.SetStyle(System.Windows.Forms.ControlStyles.Selectable, False)
			End If

		End Sub

#End Region ' Constructors

#Region "Dispose"

		Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If (disposing) Then
                ' The license is disposed only on an explicit dispose, and the field is cleared so
                ' it is not disposed twice.
                If Not Me.license Is Nothing Then
                    Me.license.Dispose()

                    Me.license = Nothing
                End If
            End If

			' The base dispose runs for both explicit and finalizer paths.
			MyBase.Dispose(disposing)
		End Sub

#End Region

#Region "About"

		<LocalizedDescription("LD_UltraDropDown_P_About"), _
				System.ComponentModel.DesignOnly(True), _
				LocalizedCategory("LC_Design"), _
				System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never), _
				System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), _
				System.ComponentModel.ParenthesizePropertyName(True), _
				System.ComponentModel.Editor(GetType(Infragistics.Shared.AboutDialogEditor), GetType(System.Drawing.Design.UITypeEditor))> _
		Public Overloads ReadOnly Property About() As Object
			Get
				' The value is always Nothing; the property exists only so the designer can attach
				' its About dialog editor.
				Return Nothing
			End Get
		End Property

#End Region ' About

#Region "License Holder"

		''' <summary>
		''' Declared Private, so the license is reachable only through the IUltraLicensedComponent
		''' interface.
		''' </summary>
		Private ReadOnly Property ComponentLicense() As Infragistics.Shared.UltraLicense Implements Infragistics.Shared.IUltraLicensedComponent.License
			Get
				Return Me.license
			End Get
		End Property

#End Region ' License Holder

#Region "OnResize"

		Protected Overrides Sub OnResize(ByVal eventArgs As System.EventArgs)
			MyBase.OnResize(eventArgs)

			' UIElement is not set is we are in the constructor
			'
            If MyBase.Created Then
                ' A resize invalidates the element tree, the column scroll metrics and the visible
                ' rows, so all three are recalculated for the new size.
                Me.DisplayLayout.DirtyGridElement()
                Me.DisplayLayout.ColScrollRegions.DirtyMetrics()
                Me.DisplayLayout.RowScrollRegions.DirtyAllVisibleRows()
            End If
        End Sub

#End Region

#Region "OnPaint"

		Protected Overrides Sub OnPaint(ByVal pe As System.Windows.Forms.PaintEventArgs)
			' The block runs on the first paint only, because the flag is reset before anything
			' else happens.
			If Me.FirstDraw Then
				Me.ResetFirstDrawFlag()

				' Since our Height and Width are fixed, we do not want to resizing
				' of the element to dirty the element tree. By forcing the scroll
				' region metrics to be set we will get rid of resizing events and
				' will get good scrollbar information when we are first shown.
				'
				Me.DisplayLayout.GetColScrollRegions(True).DirtyMetrics()

			End If

			' The base paint runs on every call, including the first one after the metrics are
			' dirtied.
			MyBase.OnPaint(pe)

		End Sub

#End Region

#Region "ControlUIElement"

		Protected Overrides ReadOnly Property ControlUIElement() As ControlUIElementBase
			Get
				' Returns Nothing when there is no layout, so callers must expect a missing
				' element.
				If Not Me.DisplayLayout Is Nothing Then
					Return Me.DisplayLayout.UIElement
				End If
				Return Nothing
			End Get
		End Property

#End Region ' ControlUIElement

#Region "GetCurrentState"

		Protected Friend Overrides Function GetCurrentState() As Long
			' With state 0, no key mappings and PerformKeyAction returning False, the drop-down
			' handles no key actions of its own.
			Return 0L
		End Function

#End Region ' GetCurrentState

#Region "GetKeyActionMappings"

		Protected Friend Overrides Function GetKeyActionMappings() As KeyActionMappingsBase
			Return Nothing
		End Function

#End Region ' GetKeyActionMappings

#Region "InInitializeLayout"

		Protected Friend Overrides ReadOnly Property InInitializeLayout() As Boolean
			Get
				' Reports True while an InitializeLayout handler is running, because
				' FireInitializeLayout raises this count around the call.
				Return Me.EventManager.InProgress(DropDownEventIds.InitializeLayout)
			End Get
		End Property

#End Region ' InInitializeLayout

#Region "IsEventInProgress"

		Protected Friend Overrides Function IsEventInProgress(ByVal eventId As System.Enum) As Boolean
			' The caller must pass a DropDownEventIds value; it is converted before the manager is
			' asked.
			Dim dropDownEventId As DropDownEventIds = CType(eventId, DropDownEventIds)
			Return Me.EventManager.InProgress(dropDownEventId)
		End Function

#End Region ' IsEventInProgress

#Region "OnBasePropChanged"

		Protected Overrides Sub OnBasePropChanged(ByVal propChange As Infragistics.Shared.PropChangeInfo)
			Try
				' Only changes raised by this control's own DisplayLayout are handled here; every
				' change still reaches the base in the Finally block.
				If propChange.Source Is Me.DisplayLayout Then
					' A font change anywhere in the chain clears the caption height cache,
					' refreshes font metrics and dirties the grid, then returns early without
					' reaching the Select.
					If Not propChange.FindPropId(AppearancePropIds.FontData) Is Nothing Then
						Me.DisplayLayout.ClearCachedCaptionHeight()
						Me.DisplayLayout.OnBaseFontChanged()
						Me.DisplayLayout.DirtyGridElement()
						Return
					End If

					Select Case CType(propChange.PropId, PropertyIds)
						Case PropertyIds.Appearance, PropertyIds.CaptionAppearance
							Dim dirtyGrid As Boolean = True
							' When the change has no nested trigger, the caption height and font
							' data are refreshed just as for a font change.
							If propChange.Trigger Is Nothing Then
								Me.DisplayLayout.ClearCachedCaptionHeight()
								Me.DisplayLayout.OnBaseFontChanged()
							End If
							' A change that involves only AlphaLevel repaints with Invalidate
							' instead of rebuilding elements; for example, changing the
							' appearance's alpha level alone ends at Invalidate.
							If Not propChange.FindPropId(AppearancePropIds.AlphaLevel) Is Nothing Then
								dirtyGrid = False
							End If
							If dirtyGrid Then
								Me.DisplayLayout.DirtyGridElement(False)
							Else
								Me.Invalidate()
							End If

						Case PropertyIds.AlphaBlendEnabled, PropertyIds.RowConnectorColor, PropertyIds.RowConnectorStyle
							Dim dirtyGrid As Boolean = True
							If Not propChange.FindPropId(AppearancePropIds.AlphaLevel) Is Nothing Then
								dirtyGrid = False
							End If
							If dirtyGrid Then
								Me.DisplayLayout.DirtyGridElement(False)
							Else
								Me.Invalidate()
							End If

						Case PropertyIds.Caption
							Me.DisplayLayout.DirtyGridElement()

						Case PropertyIds.BorderStyle
							Me.DisplayLayout.DirtyGridElement()

						Case PropertyIds.ColScrollRegions, PropertyIds.RowScrollRegions
							' Hiding, scrollbar changes and removal of a scroll region change the
							' layout and need the grid element dirtied; any other change to a
							' scroll region only repaints.
							If Not propChange.FindPropId(PropertyIds.Hidden) Is Nothing OrElse _
								Not propChange.FindPropId(PropertyIds.Scrollbar) Is Nothing OrElse _
								Not propChange.FindPropId(PropertyIds.Remove) Is Nothing Then
								Me.DisplayLayout.DirtyGridElement()
							Else
								Me.Invalidate()
							End If

						Case PropertyIds.Scrollbars
							' Only the children of the layout's UI element are dirtied, so they
							' are positioned again on the next pass.
							Me.DisplayLayout.UIElement.DirtyChildElements()
					End Select
				End If
			Finally
				' Because it sits in Finally, the base sees every change, including after the
				' early Return above or an exception.
				MyBase.OnBasePropChanged(propChange)
			End Try
		End Sub

#End Region ' OnBasePropChanged

#Region "PerformKeyAction"

		Protected Friend Overrides Function PerformKeyAction(ByVal actionCode As System.Enum, ByVal shiftKeyDown As Boolean, ByVal ctlKeyDown As Boolean) As Boolean
			Return False
		End Function

#End Region ' PerformKeyAction

#Region "EventManager"

		<System.ComponentModel.Browsable(False), _
			System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property EventManager() As DropDownEventManager
			Get
				' The manager is created on first use and reused for the life of the control.
				If Me._eventManager Is Nothing Then
					Me._eventManager = New DropDownEventManager(Me)
				End If
				Return Me._eventManager
			End Get
		End Property

#End Region ' EventManager

#Region "FireEvent"

		Friend Sub FireEvent(ByVal id As DropDownEventIds, ByVal e As System.EventArgs)
			' Events the manager disallows are dropped before anything else happens, so their
			' in-progress count never changes.
			If Not Me.EventManager.CanFireEvent(id) Then
				Return
			End If

			' Values outside the enum are ignored; defined ids that have no Case below, such as
			' InitializeLayout, only raise and lower the counter.
			If Not System.Enum.IsDefined(GetType(DropDownEventIds), id) Then
				Return
			End If

			' The count is raised before dispatch and lowered in Finally, so InProgress(id) is
			' True while handlers run and the count stays balanced even if a handler throws.
			Me.EventManager.IncrementInProgress(id)

			Try
				Select Case id
					Case DropDownEventIds.BeforeDropDown
						' TryCast passes Nothing to the On method when the arguments are not of
						' the expected type.
						Me.OnBeforeDropDown(TryCast(e, CancelableDropDownEventArgs))
					Case DropDownEventIds.AfterDropDown
						Me.OnAfterDropDown(TryCast(e, DropDownEventArgs))
					Case DropDownEventIds.AfterCloseUp
						Me.OnAfterCloseUp(TryCast(e, DropDownEventArgs))
					Case DropDownEventIds.RowSelected
						Me.OnRowSelected(TryCast(e, RowSelectedEventArgs))
					Case DropDownEventIds.FilterRow
						Me.OnFilterRow(TryCast(e, FilterRowEventArgs))
					Case DropDownEventIds.AfterSortChange
						Me.OnAfterSortChange(TryCast(e, BandEventArgs))
					Case DropDownEventIds.BeforeSortChange
						Me.OnBeforeSortChange(TryCast(e, BeforeSortChangeEventArgs))
					Case DropDownEventIds.AfterColPosChanged
						Me.OnAfterColPosChanged(TryCast(e, AfterColPosChangedEventArgs))
					Case DropDownEventIds.BeforeColPosChanged
						Me.OnBeforeColPosChanged(TryCast(e, BeforeColPosChangedEventArgs))
					Case DropDownEventIds.BeforeRowFilterDropDown
						Me.OnBeforeRowFilterDropDown(TryCast(e, BeforeRowFilterDropDownEventArgs))
					Case DropDownEventIds.BeforeRowFilterChanged
						Me.OnBeforeRowFilterChanged(TryCast(e, BeforeRowFilterChangedEventArgs))
					Case DropDownEventIds.AfterRowFilterChanged
						Me.OnAfterRowFilterChanged(TryCast(e, AfterRowFilterChangedEventArgs))
					Case DropDownEventIds.BeforeCustomRowFilterDialog
						Me.OnBeforeCustomRowFilterDialog(TryCast(e, BeforeCustomRowFilterDialogEventArgs))
					Case DropDownEventIds.BeforeRowFilterDropDownPopulate
						Me.OnBeforeRowFilterDropDownPopulate(TryCast(e, BeforeRowFilterDropDownPopulateEventArgs))
					Case DropDownEventIds.FilterCellValueChanged
						Me.OnFilterCellValueChanged(TryCast(e, FilterCellValueChangedEventArgs))
					Case DropDownEventIds.InitializeRowsCollection
						Me.OnInitializeRowsCollection(TryCast(e, InitializeRowsCollectionEventArgs))
				End Select
			Finally
				Me.EventManager.DecrementInProgress(id)
			End Try
		End Sub

#End Region ' FireEvent

#Region "FireCommonEvent"

		Friend Overrides Function FireCommonEvent(ByVal id As CommonEventIds, ByVal e As System.EventArgs, ByVal checkInProgress As Boolean) As Boolean
			Dim dropDownEventId As DropDownEventIds

			' Only the ids listed here have drop-down counterparts; any other common id returns
			' False without firing.
			Select Case id
				Case CommonEventIds.AfterSortChange
					dropDownEventId = DropDownEventIds.AfterSortChange
				Case CommonEventIds.BeforeSortChange
					dropDownEventId = DropDownEventIds.BeforeSortChange
				Case CommonEventIds.FilterRow
					dropDownEventId = DropDownEventIds.FilterRow
				Case CommonEventIds.BeforeColPosChanged
					dropDownEventId = DropDownEventIds.BeforeColPosChanged
				Case CommonEventIds.AfterColPosChanged
					dropDownEventId = DropDownEventIds.AfterColPosChanged
				Case CommonEventIds.BeforeRowFilterDropDown
					dropDownEventId = DropDownEventIds.BeforeRowFilterDropDown
				Case CommonEventIds.AfterRowFilterChanged
					dropDownEventId = DropDownEventIds.AfterRowFilterChanged
				Case CommonEventIds.BeforeRowFilterChanged
					dropDownEventId = DropDownEventIds.BeforeRowFilterChanged
				Case CommonEventIds.BeforeCustomRowFilterDialog
					dropDownEventId = DropDownEventIds.BeforeCustomRowFilterDialog
				Case CommonEventIds.BeforeRowFilterDropDownPopulate
					dropDownEventId = DropDownEventIds.BeforeRowFilterDropDownPopulate
				Case CommonEventIds.FilterCellValueChanged
					dropDownEventId = DropDownEventIds.FilterCellValueChanged
				Case CommonEventIds.InitializeRowsCollection
					dropDownEventId = DropDownEventIds.InitializeRowsCollection
				Case Else
					Return False
			End Select

			' With checkInProgress set, an event is not fired again while it is already running;
			' for example, a FilterRow that fires FilterRow again returns False instead of
			' recursing.
			If checkInProgress AndAlso Me.EventManager.InProgress(dropDownEventId) Then
				Return False
			End If

			Me.FireEvent(dropDownEventId, e)
			' True means the event was passed to FireEvent, even if FireEvent then skipped it
			' because the manager disallowed it.
			Return True
		End Function

#End Region ' FireCommonEvent

#Region "Fire Methods"

		Protected Friend Overrides Sub FireInitializeLayout(ByVal e As InitializeLayoutEventArgs)
			' The base class's InitializeLayout handling runs first, then this control's own
			' subscribers.
			MyBase.FireInitializeLayout(e)

			Dim handler As InitializeLayoutEventHandler = CType(Me.Events(EVENT_INTIALIZELAYOUT), InitializeLayoutEventHandler)
			If Not handler Is Nothing Then
				' The manager is consulted only when someone has subscribed, and the event is
				' skipped when the manager disallows it.
				If Not Me.EventManager.CanFireEvent(DropDownEventIds.InitializeLayout) Then
					Return
				End If

				Me.EventManager.IncrementInProgress(DropDownEventIds.InitializeLayout)
				Try
					handler.Invoke(Me, e)
				Finally
					Me.EventManager.DecrementInProgress(DropDownEventIds.InitializeLayout)
				End Try
			End If
		End Sub

		Protected Overrides Sub FireAfterCloseUp()
			Dim handler As DropDownEventHandler = CType(Me.Events(EVENT_AFTERCLOSEUP), DropDownEventHandler)
			If Not handler Is Nothing Then
				' The handler check avoids building arguments when nobody listens; the arguments
				' carry the owner's control, or Nothing when there is no owner.
				Me.FireEvent(DropDownEventIds.AfterCloseUp, New DropDownEventArgs(If(Me.Owner IsNot Nothing, Me.Owner.Control, Nothing)))
			End If
		End Sub

		Protected Overrides Sub FireAfterDropDown()
			Dim handler As DropDownEventHandler = CType(Me.Events(EVENT_AFTERDROPDOWN), DropDownEventHandler)
			If Not handler Is Nothing Then
				Me.FireEvent(DropDownEventIds.AfterDropDown, New DropDownEventArgs(If(Me.Owner IsNot Nothing, Me.Owner.Control, Nothing)))
			End If
		End Sub

		Protected Overrides Function FireBeforeDropDown() As Boolean
			Dim handler As System.ComponentModel.CancelEventHandler = CType(Me.Events(EVENT_BEFOREDROPDOWN), System.ComponentModel.CancelEventHandler)
			If Not handler Is Nothing Then
				Dim args As CancelableDropDownEventArgs = New CancelableDropDownEventArgs(If(Me.Owner IsNot Nothing, Me.Owner.Control, Nothing))
				' Handlers change Cancel on the shared args object, which is read back after
				' FireEvent returns.
				Me.FireEvent(DropDownEventIds.BeforeDropDown, args)
				' Returns the Cancel value the handlers left; with no subscriber, or when the
				' event is suppressed, the result is False or the args' initial value.
				Return args.Cancel
			End If
			Return False
		End Function

		Protected Overrides Sub FireRowSelected(ByVal e As RowSelectedEventArgs)
			Dim handler As RowSelectedEventHandler = CType(Me.Events(EVENT_ROWSELECTED), RowSelectedEventHandler)
			If Not handler Is Nothing Then
				' The caller's arguments are passed through unchanged, so its handlers see the
				' same object the caller holds.
				Me.FireEvent(DropDownEventIds.RowSelected, e)
			End If
		End Sub

#End Region ' Fire Methods

#Region "On Methods"

		Protected Overridable Sub OnAfterDropDown(ByVal e As DropDownEventArgs)
			Dim handler As DropDownEventHandler = CType(Me.Events(EVENT_AFTERDROPDOWN), DropDownEventHandler)
			If Not handler Is Nothing Then
				' Handlers always receive this drop-down as sender, not the sender that was passed
				' to FireEvent.
				handler.Invoke(Me, e)
			End If
		End Sub

		Protected Overridable Sub OnAfterCloseUp(ByVal e As DropDownEventArgs)
			Dim handler As DropDownEventHandler = CType(Me.Events(EVENT_AFTERCLOSEUP), DropDownEventHandler)
			If Not handler Is Nothing Then
				handler.Invoke(Me, e)
			End If
		End Sub

		Protected Overridable Sub OnBeforeDropDown(ByVal e As CancelableDropDownEventArgs)
			Dim handler As System.ComponentModel.CancelEventHandler = CType(Me.Events(EVENT_BEFOREDROPDOWN), System.ComponentModel.CancelEventHandler)
			If Not handler Is Nothing Then
				' The cancelable arguments go to a CancelEventHandler, so a Cancel set in a
				' handler reaches FireBeforeDropDown.
				handler.Invoke(Me, e)
			End If
		End Sub

		Protected Overridable Sub OnRowSelected(ByVal e As RowSelectedEventArgs)
			Dim handler As RowSelectedEventHandler = CType(Me.Events(EVENT_ROWSELECTED), RowSelectedEventHandler)
			If Not handler Is Nothing Then
				handler.Invoke(Me, e)
			End If
		End Sub

		Protected Overrides Sub OnMouseEnterElement(ByVal e As UIElementEventArgs)
			If Not Me.EventManager.CanFireEvent(DropDownEventIds.MouseEnterElement) Then
				Return
			End If

			' The counter is lowered in the Catch before rethrowing and again after a normal
			' return, so exactly one decrement follows each increment.
			Me.EventManager.IncrementInProgress(DropDownEventIds.MouseEnterElement)
			Try
				MyBase.OnMouseEnterElement(e)
			Catch
				Me.EventManager.DecrementInProgress(DropDownEventIds.MouseEnterElement)
				Throw
			End Try
			Me.EventManager.DecrementInProgress(DropDownEventIds.MouseEnterElement)
		End Sub

		Protected Overrides Sub OnMouseLeaveElement(ByVal e As UIElementEventArgs)
			If Not Me.EventManager.CanFireEvent(DropDownEventIds.MouseLeaveElement) Then
				Return
			End If

			' Uses the same increment, guarded call and single decrement as the mouse-enter
			' handler, under its own event id.
			Me.EventManager.IncrementInProgress(DropDownEventIds.MouseLeaveElement)
			Try
				MyBase.OnMouseLeaveElement(e)
			Catch
				Me.EventManager.DecrementInProgress(DropDownEventIds.MouseLeaveElement)
				Throw
			End Try
			Me.EventManager.DecrementInProgress(DropDownEventIds.MouseLeaveElement)
		End Sub

		''' <summary>
		''' Unlike FireInitializeLayout, the base implementation is not called; only this control's
		''' subscribers run.
		''' </summary>
		Protected Friend Overrides Sub FireInitializeRow(ByVal e As InitializeRowEventArgs)
			Dim handler As InitializeRowEventHandler = CType(Me.Events(EVENT_INTIALIZEROW), InitializeRowEventHandler)
			If Not handler Is Nothing Then
				If Not Me.EventManager.CanFireEvent(DropDownEventIds.InitializeRow) Then
					Return
				End If

				' The counter stays raised while the handler runs and is lowered on both the
				' normal and the exception path.
				Me.EventManager.IncrementInProgress(DropDownEventIds.InitializeRow)
				Try
					handler.Invoke(Me, e)
				Catch
					Me.EventManager.DecrementInProgress(DropDownEventIds.InitializeRow)
					Throw
				End Try
				Me.EventManager.DecrementInProgress(DropDownEventIds.InitializeRow)
			End If
		End Sub

#End Region ' On Methods

#Region "Active Row"

		Protected Friend Overrides Function OnActiveRowChange(ByVal newActiveRow As UltraGridRow, ByVal scrollIntoView As Boolean) As Boolean
			' The previous row is captured and invalidated before the field changes, so its active
			' look is repainted away.
			Dim oldActiveRow As UltraGridRow = Me.currentActiveRow
			If Not oldActiveRow Is Nothing Then
				oldActiveRow.InvalidateItemAllRegions()
			End If

			Me.currentActiveRow = newActiveRow

			If Not Me.currentActiveRow Is Nothing Then
				' The new row is invalidated after it becomes active, so it repaints with the
				' active look; a Nothing row skips this step.
				Me.currentActiveRow.InvalidateItemAllRegions()
			End If

			' Always returns True, so no active-row change is refused here.
			Return True
		End Function

		Protected Friend Overrides Function OnActiveRowCleared(ByVal update As Boolean) As Boolean
			' The row is repainted before the field is cleared so its active look is removed; the
			' result is always True.
			If Not Me.currentActiveRow Is Nothing Then
				Me.currentActiveRow.InvalidateItemAllRegions()
			End If

			Me.currentActiveRow = Nothing
			Return True
		End Function

#End Region ' Active Row

	End Class
End Namespace
