Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Drawing.Printing

Namespace Infragistics.Win.Printing

#Region "UltraPrintPreviewControl Class"

	''' <summary>
	''' A control which provides visual preview of a document to be printed.
	''' </summary>
	<DefaultProperty("Document"), _
	System.Drawing.ToolboxBitmap(GetType(Infragistics.Win.Misc.ControlBase), "Printing.UltraPrintPreviewControl.bmp")> _
	Public Class UltraPrintPreviewControl

		Inherits UltraPrintPreviewControlBase
		Implements Infragistics.Shared.IUltraLicensedComponent

#Region "Private constants"

		' Property value defaults
		Private Const UseAntiAliasDefault As Boolean = False
		Private Const DisplayPreviewStatusDefault As Boolean = True
		Private Const AutoGeneratePreviewDefault As Boolean = True
		Private Const MaximumPreviewPagesDefault As Integer = 0
		Private Const MouseActionDefault As PreviewMouseAction = PreviewMouseAction.Hand

#End Region ' Private constants

#Region "Constructor"

		Public Sub New()

			' The license is validated once, when the control is created, and kept for the License
			' property.
			_license = Infragistics.Win.Misc.Utilities.ValidateLicense(GetType(UltraPrintPreviewControl), Me)

		End Sub


#End Region ' Constructor

#Region "Private members"

		Private _pageInfo As UltraPreviewPageInfoCollection

		Private _document As PrintDocument
		Private _keyActionMappings As PreviewControlKeyActionMappingsCollection
		''' <summary>
		''' This starts as True, so the first request for pages generates them.
		''' </summary>
		Private isPreviewDirty As Boolean = True

		Private _useAntiAlias As Boolean = UseAntiAliasDefault
		Private _displayPreviewStatus As Boolean = DisplayPreviewStatusDefault
		Private _autoGeneratePreview As Boolean = AutoGeneratePreviewDefault
		Private _maximumPreviewPages As Integer = MaximumPreviewPagesDefault
		Private _mouseAction As PreviewMouseAction = MouseActionDefault

		Private _license As Infragistics.Shared.UltraLicense = Nothing

		Private currentMouseAction As PreviewMouseAction = MouseActionDefault
		Private isPreviewGenerationPending As Boolean = False
		Private isIdleHooked As Boolean = False
		Private previewTimer As Timer = Nothing

		Private Shared ReadOnly EventPreviewGenerated As New Object
		Private Shared ReadOnly EventPreviewInvalidated As New Object
		Private Shared ReadOnly EventViewHistoryChanged As New Object
		Private Shared ReadOnly EventSnapshotCreated As New Object


		Private Delegate Sub GeneratePreviewCallback(ByVal synchronous As Boolean)


#End Region ' Private members

#Region "Public properties"

#Region "Document"


		''' <summary>
		''' Returns or sets the <see cref="System.Drawing.Printing.PrintDocument"/> associated with the control.
		''' </summary>
		''' <remarks>
		''' <p class="body">This property represents the active document. The currently displayed document in this control can be changed only via this property.</p>
		''' </remarks>
		<DefaultValue(CType(Nothing, String)), LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_UltraPrintPreviewControl_P_Document")> _
		Public Property Document() As System.Drawing.Printing.PrintDocument
			Get
				Return _document
			End Get
			Set(ByVal Value As PrintDocument)
				' Assigning the same document does nothing. Assigning a different document, or
				' Nothing, discards the cached pages.
				If Value Is _document Then
					Return
				End If

				Me._document = Value

				Me.InvalidatePreviewInfo()

				Me.NotifyPropChange(UltraPrintPreviewControlPropertyIds.Document)
			End Set
		End Property

#End Region ' Document


#Region "UseAntiAlias"

		''' <summary>
		''' Returns or sets the value indicating whether to use Anti-Alias when rendering the preview pages.
		''' </summary>
		<LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_UltraPrintPreviewControl_P_UseAntiAlias"), DefaultValue(UseAntiAliasDefault)> _
		Public Property UseAntiAlias() As Boolean
			Get
				Return _useAntiAlias
			End Get
			Set(ByVal Value As Boolean)
				If _useAntiAlias = Value Then
					Return
				End If

				Me._useAntiAlias = Value
				' Anti-aliasing is applied to the preview controller during generation, so the
				' pages must be rebuilt for the change to show.
				Me.InvalidatePreviewInfo()

				Me.NotifyPropChange(UltraPrintPreviewControlPropertyIds.UseAntiAlias)
			End Set
		End Property


#End Region ' UseAntiAlias

#Region "DisplayPreviewStatus"


		''' <summary>
		''' Returns or sets whether to display a preview status dialog while generating the preview pages.
		''' </summary>
		''' <remarks>
		''' <p class="body">This property, when set to <c>True</c>, prevents the user from having to wait for the preview to be generated in full before interacting with the UI. As such, it is strongly advised to leave this property set to <c>True</c>.</p>
		''' </remarks>
		<LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_UltraPrintPreviewControl_P_DisplayPreviewStatus"), DefaultValue(DisplayPreviewStatusDefault)> _
		Public Property DisplayPreviewStatus() As Boolean
			Get
				Return _displayPreviewStatus
			End Get
			Set(ByVal Value As Boolean)
				If _displayPreviewStatus = Value Then
					Return
				End If

				Me._displayPreviewStatus = Value

				' No need to re-generate the preview when this property is changed.
				' In any case, the re-generation is automatic once the generation has 
				' completed.
				Me.NotifyPropChange(UltraPrintPreviewControlPropertyIds.DisplayPreviewStatus)
			End Set
		End Property


#End Region ' DisplayPreviewStatus

#Region "AutoGeneratePreview"

		''' <summary>
		''' Returns or sets whether a print preview should be automatically generated or not.
		''' </summary>
		''' <remarks>
		''' <p class="body">
		''' The preview will be generated when this control instance is visible on the screen, has a non-zero size
		''' and when the preview is actually needed (when displaying the page area for instance). As such,
		''' there are situations in which the preview needs to be generated even though this property is set to <c>false</c> 
		''' (such as when the <see cref="PageCount"/> property is initially accessed). Please set 
		''' this property to <c>false</c> only in situations where the generation is not appropriate and to control it
		''' manually by using the <see cref="GeneratePreview"/> method.
		''' </p>
		''' <p class="body">
		''' Note that the preview pages are generated via the standard idle pattern using the <b>Application.Idle</b>
		''' event to prevent blocking the user interface from interaction. As such, the pre-generation of pages, when
		''' scrolling to a page which is not yet generated, can cause the pages to be drawn in small chunks as they 
		''' become available.
		''' </p>
		''' </remarks>
		<DefaultValue(AutoGeneratePreviewDefault), LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_UltraPrintPreviewControl_P_AutoGeneratePreview")> _
		Public Property AutoGeneratePreview() As Boolean
			Get
				Return _autoGeneratePreview
			End Get
			Set(ByVal Value As Boolean)
				If _autoGeneratePreview = Value Then
					Return
				End If

				Me._autoGeneratePreview = Value
				' Repainting gives the page area a chance to request the pages again now that
				' automatic generation is allowed.
				If _autoGeneratePreview AndAlso Me.IsHandleCreated Then
					Me.Invalidate()
				End If

				Me.NotifyPropChange(UltraPrintPreviewControlPropertyIds.AutoGeneratePreview)
			End Set
		End Property


#End Region ' AutoGeneratePreview

#Region "MaximumPreviewPages"

		''' <summary>
		''' Returns or sets the limit on the number of pages to generate for preview.
		''' </summary>
		''' <remarks>
		''' <p class="body">Zero value indicates that there is no limit.</p>
		''' <p class="body">This property is considered when generating preview pages. This applies to automatic generation and manual generation (<see cref="GeneratePreview"/> method). It is better to specify this before preview is generated. The preview pages are cached and what-ever the first time generation. Change to this property value after preview is already generated will have no using until <see cref="GeneratePreview"/> is called with the <c>recreate</c> parameter set to <c>True</c>.</p>
		''' </remarks>
		<DefaultValue(MaximumPreviewPagesDefault), LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_UltraPrintPreviewControl_P_MaximumPreviewPages")> _
		Public Property MaximumPreviewPages() As Integer
			Get
				Return _maximumPreviewPages
			End Get
			Set(ByVal Value As Integer)
				If _maximumPreviewPages = Value Then
					Return
				End If

				' Zero is allowed and means no limit. Negative values are rejected.
				If Value < 0 Then
					Throw New ArgumentOutOfRangeException("value", Value, String.Format("The '{0}' property must be at least '{1}'.", "MaximumPreviewPages", 0))
				End If

				Me._maximumPreviewPages = Value

				' No need to re-generate the preview when this property is changed.
				' In any case, the re-generation is automatic once the generation has 
				' completed.
				Me.NotifyPropChange(UltraPrintPreviewControlPropertyIds.MaximumPreviewPages)
			End Set
		End Property


#End Region ' MaximumPreviewPages

#Region "MouseAction"

		''' <summary>
		''' Returns or sets the mouse action to apply to the mouse within the page area.
		''' </summary>
		''' <remarks>
		''' <p class="body">The default action is the <see cref="Printing.PreviewMouseAction.Hand"/>
		''' action which allows the user to scroll and manipulate contents of the page area using the mouse.</p>
		''' <p class="body">In order to default the property, please use the <see cref="ResetMouseAction"/> method.</p>
		''' </remarks>
		<DefaultValue(MouseActionDefault), LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_UltraPrintPreviewControl_P_MouseAction")> _
		Public Property MouseAction() As PreviewMouseAction
			Get
				Return _mouseAction
			End Get
			Set(ByVal Value As PreviewMouseAction)
				If _mouseAction = Value Then
					Return
				End If

				' Undefined enum values are rejected only after the equality check, so assigning
				' the current value never throws.
				Infragistics.Win.Misc.Utilities.VerifyIsValidEnum(GetType(PreviewMouseAction), Value)

				Me._mouseAction = Value
				' Any drag in progress under the old action is ended before the new action takes
				' effect.
				Me.TerminateCapture()

				If Me.IsHandleCreated Then
					Infragistics.Win.Misc.Utilities.ResetCursorPosition()
				End If

				' If the resolved action changed, this also raises a MouseAction notification, in
				' addition to the one below.
				Me.VerifyCurrentMouseAction()

				Me.NotifyPropChange(UltraPrintPreviewControlPropertyIds.MouseAction)
			End Set
		End Property


#End Region ' MouseAction

#Region "MouseActionResolved"

		''' <summary>
		''' Returns the resolved mouse action to apply to the mouse within the page area.
		''' </summary>
		''' <remarks>
		''' <p class="body">This property takes into consideration the <see cref="MouseAction"/>
		''' setting, the key states (Zoom Out when CTRL is pressed for instance) and other 
		''' parameters to resolve the actual mouse action that's in effect.</p>
		''' </remarks>
		''' <seealso cref="MouseAction"/>
		<Browsable(False), DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property MouseActionResolved() As PreviewMouseAction
			Get
				' Modifier keys count only while the control has focus. Without focus the
				' configured action is returned as is.
				If Not Me.Focused Then
					Return Me._mouseAction
				End If

				' With no pages there is nothing to act on. Reading PageCount can also schedule
				' generation.
				If Me.PageCount = 0 Then
					Return PreviewMouseAction.None
				End If

				' During a left-button drag in the page area, the action the drag started with
				' stays in effect, so pressing Shift or Ctrl mid-drag does not switch it.
				If System.Windows.Forms.Control.MouseButtons = MouseButtons.Left AndAlso Not Me.ControlUIElement Is Nothing AndAlso TypeOf Me.ControlUIElement.ElementWithMouseCapture Is PreviewPageAreaUIElement Then
					Return CType(Me.ControlUIElement.ElementWithMouseCapture, PreviewPageAreaUIElement).CurrentMouseAction
				End If

				Select Case Me._mouseAction
					Case PreviewMouseAction.ZoomIn
						' Shift is checked before Ctrl, so Shift+Ctrl swaps zoom in and zoom out
						' rather than choosing DynamicZoom.
						If (Control.ModifierKeys And Keys.Shift) <> 0 Then
							Return PreviewMouseAction.ZoomOut
						End If

						If (Control.ModifierKeys And Keys.Control) <> 0 Then
							Return PreviewMouseAction.DynamicZoom
						End If
					Case PreviewMouseAction.ZoomOut
						If (Control.ModifierKeys And Keys.Shift) <> 0 Then
							Return PreviewMouseAction.ZoomIn
						End If

						If (Control.ModifierKeys And Keys.Control) <> 0 Then
							Return PreviewMouseAction.DynamicZoom
						End If
				End Select

				Return Me._mouseAction


			End Get
		End Property


#End Region ' MouseActionResolved

#Region "CurrentState"


		''' <summary>
		''' Gets the current control state.
		''' </summary>
		''' <remarks>
		''' <p class="body">This state is used in checking for command enable/disable availability.</p>
		''' <p class="note"><b>Note:</b> No data is available until this property is accessed for the first time.</p>
		''' </remarks>
		''' <seealso cref="KeyActionMappings"/>
		<Browsable(False), DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property CurrentState() As UltraPrintPreviewControlStates
			Get
				' The state is a set of flags that KeyActionMappings checks to decide which
				' actions are allowed. Building it reads PageCount, which may schedule generation.
				Dim state As UltraPrintPreviewControlStates = 0

				If Me.PageCount > 0 Then
					state = state Or UltraPrintPreviewControlStates.Pages
				End If

				Select Case Me.MouseActionResolved
					Case PreviewMouseAction.None
						state = state Or UltraPrintPreviewControlStates.MouseActionNone
					Case PreviewMouseAction.Hand
						state = state Or UltraPrintPreviewControlStates.MouseActionHand
					Case PreviewMouseAction.DynamicZoom
						state = state Or UltraPrintPreviewControlStates.MouseActionDynamicZoom
					Case PreviewMouseAction.Snapshot
						state = state Or UltraPrintPreviewControlStates.MouseActionSnapshot
					Case PreviewMouseAction.ZoomIn
						state = state Or UltraPrintPreviewControlStates.MouseActionZoomIn
					Case PreviewMouseAction.ZoomOut
						state = state Or UltraPrintPreviewControlStates.MouseActionZoomOut
				End Select

				If Me.HasPreviousView Then
					state = state Or UltraPrintPreviewControlStates.HasPreviousView
				End If

				If Me.HasNextView Then
					state = state Or UltraPrintPreviewControlStates.HasNextView
				End If

				If Me.HasPreviousPage Then
					state = state Or UltraPrintPreviewControlStates.HasPreviousPage
				End If

				If Me.HasNextPage Then
					state = state Or UltraPrintPreviewControlStates.HasNextPage
				End If

				Return state
			End Get
		End Property


#End Region ' CurrentState

#Region "KeyActionMappings"


		''' <summary>
		''' Returns the collection of key to action mappings.
		''' </summary>
		''' <remarks>
		''' <p class="body">The key mappings can be used to map a keystroke to a particular <see cref="UltraPrintPreviewControlAction"/> or a custom action derived from
		''' the <see cref="PreviewControlKeyAction"/> base class.</p>
		''' </remarks>
		<Browsable(False), DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property KeyActionMappings() As PreviewControlKeyActionMappingsCollection
			Get
				' The collection is created on first access, so this never returns Nothing.
				If Me._keyActionMappings Is Nothing Then
					Me._keyActionMappings = New PreviewControlKeyActionMappingsCollection
				End If

				Return Me._keyActionMappings
			End Get
		End Property


#End Region ' KeyActionMappings

#Region "HasPreviousView"

		''' <summary>
		''' Returns whether there is a previous view to go back to.
		''' </summary>
		<Browsable(False), DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property HasPreviousView() As Boolean
			Get
				Return Me.Metrics.CanGoToPreviousView
			End Get
		End Property

#End Region ' HasPreviousView

#Region "HasNextView"

		''' <summary>
		''' Returns whether there is a next view to go forward to.
		''' </summary>
		<Browsable(False), DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property HasNextView() As Boolean
			Get
				Return Me.Metrics.CanGoToNextView
			End Get
		End Property

#End Region ' HasNextView

#End Region ' Public properties

#Region "Public methods"

#Region "GeneratePreview"

		''' <summary>
		''' Generates the preview pages for the active document.
		''' </summary>
		''' <param name="recreate"> Indicates whether to recreate the preview pages if they already exist.</param>
		Public Sub GeneratePreview(ByVal recreate As [Boolean])

			' Unlike Print, which returns silently when no document is set, this throws.
			If _document Is Nothing Then
				Throw New InvalidOperationException(SR.GetString("LE_DocumentNotSet"))
			End If

			' Check if recreate has been requested first to avoid invalidating
			' the preview pages.
			If recreate Then
				' Without recreate, up-to-date pages are kept, because GeneratePreviewHelper
				' returns when the preview is not dirty.
				Me.InvalidatePreviewInfo()
			End If

			' Generation runs synchronously, even when AutoGeneratePreview is False.
			Me.GeneratePreviewHelper(True)
		End Sub

#End Region ' GeneratePreview

#Region "InvalidatePreview"

		''' <summary>
		''' Invalidates the current preview pages if they were generated.
		''' </summary>
		''' <remarks>
		''' <p class="body">This method invalidates the preview pages and fires the <see cref="PreviewInvalidated"/> event.</p>
		''' </remarks>
		Public Sub InvalidatePreview()
			Me.InvalidatePreviewInfo()
		End Sub

#End Region ' InvalidatePreview

#Region "PerformAction"

		''' <summary>
		''' Performs the specified <see cref="UltraPrintPreviewControlAction"/>.
		''' </summary>
		''' <param name="actionCode">A <see cref="UltraPrintPreviewControlAction"/> value.</param>
		''' <returns><b>True</b> if the action was successful; <b>False</b> otherwise.</returns>
		Public Overloads Function PerformAction(ByVal actionCode As UltraPrintPreviewControlAction) As Boolean
			' First check the key action mappings and see if the specified 
			' action can be performed. We call a virtual function (as opposed
			' to just checking the property that contains the action) for 
			' look and feel extensibility.
			'
			If Me.KeyActionMappings.IsActionAllowed(actionCode, Me.CurrentState) = False Then
				' Actions that the mappings do not allow in the current state are refused before
				' anything changes.
				Return False
			End If

			' Save the scroll values before performing the action
			'
			Dim scrollValueVertical As Integer = Me.Metrics.VerticalScrollInfo.Value
			Dim scrollValueHorizontal As Integer = Me.Metrics.HorizontalScrollInfo.Value

			Select Case actionCode
				Case UltraPrintPreviewControlAction.ScrollUp
					Me.Metrics.VerticalScrollInfo.PerformAction(Infragistics.Win.UltraWinScrollBar.ScrollBarAction.SmallDecrement)
					Return scrollValueVertical <> Me.Metrics.VerticalScrollInfo.Value
				Case UltraPrintPreviewControlAction.ScrollDown
					Me.Metrics.VerticalScrollInfo.PerformAction(Infragistics.Win.UltraWinScrollBar.ScrollBarAction.SmallIncrement)
					Return scrollValueVertical <> Me.Metrics.VerticalScrollInfo.Value
				Case UltraPrintPreviewControlAction.ScrollPageUp
					Me.Metrics.VerticalScrollInfo.PerformAction(Infragistics.Win.UltraWinScrollBar.ScrollBarAction.LargeDecrement)
					Return scrollValueVertical <> Me.Metrics.VerticalScrollInfo.Value
				Case UltraPrintPreviewControlAction.ScrollPageDown
					Me.Metrics.VerticalScrollInfo.PerformAction(Infragistics.Win.UltraWinScrollBar.ScrollBarAction.LargeIncrement)
					Return scrollValueVertical <> Me.Metrics.VerticalScrollInfo.Value
				Case UltraPrintPreviewControlAction.ScrollToTop
					Me.Metrics.VerticalScrollInfo.PerformAction(Infragistics.Win.UltraWinScrollBar.ScrollBarAction.First)
					Return scrollValueVertical <> Me.Metrics.VerticalScrollInfo.Value
				Case UltraPrintPreviewControlAction.ScrollToBottom
					Me.Metrics.VerticalScrollInfo.PerformAction(Infragistics.Win.UltraWinScrollBar.ScrollBarAction.Last)
					Return scrollValueVertical <> Me.Metrics.VerticalScrollInfo.Value
				Case UltraPrintPreviewControlAction.ScrollLeft
					Me.Metrics.HorizontalScrollInfo.PerformAction(Infragistics.Win.UltraWinScrollBar.ScrollBarAction.SmallDecrement)
					Return scrollValueHorizontal <> Me.Metrics.HorizontalScrollInfo.Value
				Case UltraPrintPreviewControlAction.ScrollRight
					Me.Metrics.HorizontalScrollInfo.PerformAction(Infragistics.Win.UltraWinScrollBar.ScrollBarAction.SmallIncrement)
					Return scrollValueHorizontal <> Me.Metrics.HorizontalScrollInfo.Value
				Case UltraPrintPreviewControlAction.ScrollPageLeft
					Me.Metrics.HorizontalScrollInfo.PerformAction(Infragistics.Win.UltraWinScrollBar.ScrollBarAction.LargeDecrement)
					Return scrollValueHorizontal <> Me.Metrics.HorizontalScrollInfo.Value
				Case UltraPrintPreviewControlAction.ScrollPageRight
					Me.Metrics.HorizontalScrollInfo.PerformAction(Infragistics.Win.UltraWinScrollBar.ScrollBarAction.LargeIncrement)
					Return scrollValueHorizontal <> Me.Metrics.HorizontalScrollInfo.Value
				Case UltraPrintPreviewControlAction.ScrollToLeft
					Me.Metrics.HorizontalScrollInfo.PerformAction(Infragistics.Win.UltraWinScrollBar.ScrollBarAction.First)
					Return scrollValueHorizontal <> Me.Metrics.HorizontalScrollInfo.Value
				Case UltraPrintPreviewControlAction.ScrollToRight
					Me.Metrics.HorizontalScrollInfo.PerformAction(Infragistics.Win.UltraWinScrollBar.ScrollBarAction.Last)
					Return scrollValueHorizontal <> Me.Metrics.HorizontalScrollInfo.Value
				Case UltraPrintPreviewControlAction.ZoomOut, UltraPrintPreviewControlAction.ZoomIn
					Return Me.ChangeZoomUsingIncrements(actionCode = UltraPrintPreviewControlAction.ZoomOut)
				' View history and page jumps report True without checking whether anything moved.
				Case UltraPrintPreviewControlAction.PreviousView
					Me.Metrics.GoToPreviousView()
					Return True
				Case UltraPrintPreviewControlAction.NextView
					Me.Metrics.GoToNextView()
					Return True
				Case UltraPrintPreviewControlAction.ClearViewHistory
					Me.Metrics.ResetViewHistory(True)
					Return True
				Case UltraPrintPreviewControlAction.ScrollToFirstPage
					Me.CurrentPage = 1
					Return True
				Case UltraPrintPreviewControlAction.ScrollToLastPage
					Me.CurrentPage = Me.PageCount
					Return True
				Case UltraPrintPreviewControlAction.ScrollToPreviousPage
					Return Me.Metrics.ScrollToPreviousPage()
				Case UltraPrintPreviewControlAction.ScrollToNextPage
					Return Me.Metrics.ScrollToNextPage()
			End Select

			Return False
		End Function

#End Region ' PerformAction

#Region "Print"

		''' <summary>
		''' Sends the contents of the print document to the printer.
		''' </summary>
		''' <param name="showStatusDialog">Determines whether or not to display the standard print status dialog box.</param>
		Public Overloads Sub Print(ByVal showStatusDialog As Boolean)

			' With no document this returns without printing and without raising an error.
			Dim targetDocument As PrintDocument = Me.Document
			If targetDocument Is Nothing Then
				Return
			End If

			Dim originalController As PrintController = targetDocument.PrintController

			If showStatusDialog Then
				targetDocument.PrintController = New UltraStatusPrintController(New StandardPrintController, SR.GetString("UltraStatusPrintDialog_PrintingTitle"))
				' The status dialog is centred on the top-level window, or Point.Empty when that
				' window cannot be obtained.
				CType(targetDocument.PrintController, UltraStatusPrintController).DialogCenter = Me.CalculateStatusDialogCenter()
			Else
				' StandardPrintController sends the pages to the printer without showing any
				' status UI.
				targetDocument.PrintController = New StandardPrintController
			End If

			Try
				targetDocument.Print()
			Finally
				' The controller that was set before this call is put back, so preview generation and
				' later prints keep their own controller.
				targetDocument.PrintController = originalController
			End Try
		End Sub

#End Region ' Print

#End Region ' Public methods

#Region "Internal methods"

#Region "ResolvePageAreaAppearance"

		''' <summary>
		''' Only the cursor is supplied here, and only when a cursor was found. When
		''' GetPageAreaCursor returns Nothing, the flag stays requested so the base class can still
		''' resolve a cursor.
		''' </summary>
		Friend Overrides Sub ResolvePageAreaAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
			If Infragistics.Win.Misc.Utilities.ShouldSetAppearanceProperty(appearance, requestedProps, AppearancePropFlags.Cursor) Then
				appearance.Cursor = Me.GetPageAreaCursor()
				If appearance.Cursor IsNot Nothing Then
					requestedProps = requestedProps And Not AppearancePropFlags.Cursor
				End If
			End If

			MyBase.ResolvePageAreaAppearance(appearance, requestedProps)
		End Sub

#End Region ' ResolvePageAreaAppearance

#Region "CanPerformMouseAction"

		''' <summary>
		''' None and DynamicZoom fall through to True. Hand is possible only when the visible area
		''' can scroll in at least one direction.
		''' </summary>
		Friend Function CanPerformMouseAction(ByVal action As PreviewMouseAction) As Boolean
			Select Case Me.MouseActionResolved
				Case PreviewMouseAction.None

				Case PreviewMouseAction.Hand
					Dim visibleRange As ScrollRange = Me.Metrics.CalculateVisibleAreaScrollRange()
					Return visibleRange.MaximumHorizontalValue > 0 OrElse visibleRange.MaximumVerticalValue > 0

				Case PreviewMouseAction.Snapshot
					Return Infragistics.Win.Misc.Utilities.IsClipboardUsagePossible

				Case PreviewMouseAction.DynamicZoom

				Case PreviewMouseAction.ZoomOut
					' This compares the zoom currently shown against the limits, not the zoom
					' setting.
					Return Me.Metrics.VisibleZoom > Me.MinimumZoomResolved

				Case PreviewMouseAction.ZoomIn
					Return Me.Metrics.VisibleZoom < Me.MaximumZoomResolved

			End Select

			Return True
		End Function

#End Region ' CanPerformMouseAction

#Region "ResolveRulerAppearance"

		Friend Sub ResolveRulerAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)

			' Each default is applied only where the appearance chain has not already set that
			' property, and the flag is then cleared so later stages leave it alone.
			If Infragistics.Win.Misc.Utilities.ShouldSetAppearanceProperty(appearance, requestedProps, AppearancePropFlags.BackColor) Then
				appearance.BackColor = Color.White
				requestedProps = requestedProps And Not AppearancePropFlags.BackColor
			End If

			If Infragistics.Win.Misc.Utilities.ShouldSetAppearanceProperty(appearance, requestedProps, AppearancePropFlags.ForeColor) Then
				appearance.ForeColor = Color.Black
				requestedProps = requestedProps And Not AppearancePropFlags.ForeColor
			End If

			If Infragistics.Win.Misc.Utilities.ShouldSetAppearanceProperty(appearance, requestedProps, AppearancePropFlags.FontSize) Then
				' The ruler text is 7 points unless an appearance sets a size.
				appearance.FontData.SizeInPoints = 7.0!
				requestedProps = requestedProps And Not AppearancePropFlags.FontSize
			End If

		End Sub

#End Region ' ResolveRulerAppearance

#Region "ResolveRulerAreaAppearance"

		Friend Sub ResolveRulerAreaAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)

			If Infragistics.Win.Misc.Utilities.ShouldSetAppearanceProperty(appearance, requestedProps, AppearancePropFlags.BackColor) Then
				appearance.BackColor = SystemColors.Control
				requestedProps = requestedProps And Not AppearancePropFlags.BackColor
			End If

			If Infragistics.Win.Misc.Utilities.ShouldSetAppearanceProperty(appearance, requestedProps, AppearancePropFlags.BorderColor3DBase) Then
				appearance.BorderColor3DBase = SystemColors.Control
				requestedProps = requestedProps And Not AppearancePropFlags.BorderColor3DBase
			End If

		End Sub

#End Region ' ResolveRulerAreaAppearance

#End Region ' Internal methods

#Region "Private methods"

#Region "CalculateStatusDialogCenter"

		Private Function CalculateStatusDialogCenter() As Point
			Dim topLevel As Control = Me.GetTopLevelControlHelper()

			If topLevel Is Nothing Then
				Return Point.Empty
			End If

			' This gives the centre in the parent's coordinates, using integer halves. For
			' example, Left 100 and Width 801 give 100 + 400 = 500.
			Return New Point(topLevel.Left + topLevel.Width \ 2, topLevel.Top + topLevel.Height \ 2)
		End Function

#End Region ' CalculateStatusDialogCenter

#Region "InvalidatePreviewInfo"

		Private Sub InvalidatePreviewInfo()
			' While initializing, nothing is discarded. OnEndInit calls this once initialization
			' ends, so changes made during initialization cause a single regeneration.
			If Me.IsInitializing Then
				Return
			End If

			If Me._pageInfo IsNot Nothing Then
				' The cached pages are disposed before the reference is dropped, because the next
				' generation replaces the collection.
				Me._pageInfo.Dispose()
				Me._pageInfo = Nothing
			End If

			isPreviewDirty = True

			' Metrics are reset before PreviewInvalidated is raised, so handlers see the reset
			' state.
			Me.Metrics.OnPreviewPagesReset()

			Me.OnPreviewInvalidated(System.EventArgs.Empty)
		End Sub

#End Region ' InvalidatePreviewInfo

#Region "GetTopLevelControlHelper"

		Private Function GetTopLevelControlHelper() As Control
			Try
				' Under partial trust, reading TopLevelControl can throw SecurityException. The
				' assert lets it succeed where allowed, and the catch makes the caller fall back
				' to Point.Empty.
				Dim permission As New System.Security.Permissions.UIPermission(System.Security.Permissions.UIPermissionWindow.AllWindows)
				permission.Assert()

				Return Me.TopLevelControl

			Catch e As System.Security.SecurityException
			End Try

			Return Nothing
		End Function

#End Region ' GetTopLevelControlHelper

#Region "Delayed preview generation methods"

#Region "StartDelayedPrint"

		''' <summary>
		''' The pending flag keeps repeated requests from hooking Idle again or restarting the
		''' timer. Generation starts from whichever comes first: the next Application.Idle or the
		''' 1000 ms timer tick, which starts it within about a second even if Idle is not raised.
		''' </summary>
		Private Sub StartDelayedPrint()

			If Me.isPreviewGenerationPending Then
				Return
			End If

			Me.isPreviewGenerationPending = True

			Me.HookAppIdle()
			Me.StartPreviewTimer()

		End Sub

#End Region ' StartDelayedPrint

#Region "StopDelayedPrint"

		Private Sub StopDelayedPrint()

			Me.isPreviewGenerationPending = False

			Me.UnhookAppIdle()
			Me.StopPreviewTimer()

		End Sub

#End Region ' StopDelayedPrint

#Region "HookAppIdle"

		Private Sub HookAppIdle()
			' Adding the handler twice would make each Idle call OnApplicationIdle twice.
			If Me.isIdleHooked Then
				Return
			End If


			' Application.Idle is a static event and keeps a reference to this control while it is
			' hooked. A control that is being disposed is therefore never hooked.
			If Me.IsDisposed OrElse Me.Disposing Then
				Return
			End If

			AddHandler Application.Idle, AddressOf OnApplicationIdle
			Me.isIdleHooked = True
		End Sub

#End Region ' HookAppIdle

#Region "UnhookAppIdle"

		Private Sub UnhookAppIdle()
			' Removing a handler that was never added does nothing, so this is called without
			' checking isIdleHooked.
			RemoveHandler Application.Idle, AddressOf OnApplicationIdle
			Me.isIdleHooked = False
		End Sub

#End Region ' UnhookAppIdle

#Region "StartPreviewTimer"

		Private Sub StartPreviewTimer()
			' StopPreviewTimer disposes the current timer and clears the field, so every start
			' creates a fresh timer with its own Tick handler.
			Me.StopPreviewTimer()

			If Me.IsDisposed OrElse Me.Disposing Then
				Return
			End If

			If Me.previewTimer Is Nothing Then
				Me.previewTimer = Utilities.CreateTimer()

				AddHandler Me.previewTimer.Tick, AddressOf OnPreviewTimerTick
				Me.previewTimer.Interval = 1000
			End If

			Me.previewTimer.Start()
		End Sub

#End Region ' StartPreviewTimer

#Region "StopPreviewTimer"

		Private Sub StopPreviewTimer()
			Dim localPreviewTimer As Timer = Me.previewTimer

			If localPreviewTimer Is Nothing Then
				Return
			End If

			' The field is cleared before the timer is stopped and disposed, so nothing reaches a
			' timer that is being torn down through the field.
			Me.previewTimer = Nothing

			RemoveHandler localPreviewTimer.Tick, AddressOf OnPreviewTimerTick

			localPreviewTimer.Stop()
			localPreviewTimer.Dispose()

		End Sub

#End Region ' StopPreviewTimer

#Region "OnApplicationIdle"

		Private Sub OnApplicationIdle(ByVal sender As System.Object, ByVal e As System.EventArgs)
			' The pending state is read before StopDelayedPrint, because that call clears it.
			' StopDelayedPrint also unhooks Idle and disposes the timer, so the other trigger
			' cannot run generation a second time.
			Dim isPending As Boolean = Me.isPreviewGenerationPending
			Me.StopDelayedPrint()

			If isPending Then
				Me.GeneratePreviewHelper(True)
			End If
		End Sub

#End Region ' OnApplicationIdle

#Region "OnPreviewTimerTick"

		Private Sub OnPreviewTimerTick(ByVal sender As System.Object, ByVal e As System.EventArgs)
			' Same order as OnApplicationIdle: capture the pending state, cancel both triggers,
			' then generate synchronously.
			Dim isPending As Boolean = Me.isPreviewGenerationPending
			Me.StopDelayedPrint()

			If isPending Then
				Me.GeneratePreviewHelper(True)
			End If
		End Sub

#End Region ' OnPreviewTimerTick

#End Region ' Delayed preview generation methods

#Region "GeneratePreviewHelper"

		Private Sub GeneratePreviewHelper(ByVal synchronous As Boolean)

			If Me.isPreviewDirty = False Then
				Return
			End If

			' The flag is cleared before any other check so that calls made while this one runs,
			' such as PageInfo being read while the document prints, return at the top instead of
			' starting a second generation. On the paths that return with no document, while
			' initializing, or while disposing, the flag stays cleared. Nothing regenerates until
			' InvalidatePreviewInfo sets it again, for example from the Document setter or
			' OnEndInit.
			Me.isPreviewDirty = False

			If Me.IsDisposed OrElse Me.Disposing Then
				Return
			End If

			If Me._document Is Nothing OrElse Me.IsInitializing Then
				Me._pageInfo = Nothing
				Me.StopDelayedPrint()
				Return
			End If

			' On the asynchronous path the flag is set back so the later run still sees the work
			' as pending. Without a window handle nothing is scheduled here, and OnHandleCreated
			' picks the request up once the handle exists.
			If Not synchronous Then
				Me.isPreviewDirty = True

				If Me.IsHandleCreated Then
					Me.StartDelayedPrint()
				End If

				Return
			End If

			' Generation runs now, so any idle or timer request still queued is cancelled.
			' Otherwise the same pages would be requested again a moment later.
			Me.StopDelayedPrint()

			' The document's own controller is swapped for the preview controller for the length
			' of one Print call, and the preview pages are read off that controller afterwards.
			' Print drives the whole page loop before returning, so the pages exist by the time
			' the next lines read them.
			Dim localPrintDocument As PrintDocument = Me._document
			Dim originalPrintController As PrintController = localPrintDocument.PrintController

			Dim previewController As New UltraPrintPreviewController
			previewController.UseAntiAlias = Me._useAntiAlias
			' Zero means no limit. The value is read only here, so a change to MaximumPreviewPages
			' affects only the next generation.
			previewController.MaximumPageNumber = Me.MaximumPreviewPages

			If Me._displayPreviewStatus Then
				' The status controller wraps the preview controller, so pages still reach
				' previewController and the status dialog is shown on top of it.
				Dim statusPrintController As New UltraStatusPrintController(previewController)
				statusPrintController.DialogCenter = Me.CalculateStatusDialogCenter

				localPrintDocument.PrintController = statusPrintController

			Else
				localPrintDocument.PrintController = previewController

			End If

			Try
				localPrintDocument.Print()
			Finally
				localPrintDocument.PrintController = originalPrintController
			End Try

			Me._pageInfo = previewController.PreviewPages
			' The ruler units follow the resolution the preview controller rendered at, so rulers
			' and pages line up.
			Me.Metrics.RulerInfo.RulerUnitDpi = previewController.Dpi

			' Putting the original controller back means a later Print call goes through the
			' document's own controller rather than into the preview.
			localPrintDocument.PrintController = originalPrintController

			' The page-level notification runs before the public PreviewGenerated event, so
			' handlers of that event see the new pages already applied.
			Me.OnPreviewPagesGenerated()
			Me.OnPreviewGenerated(System.EventArgs.Empty)

		End Sub

#End Region ' GeneratePreviewHelper

#Region "GetPageAreaCursor"

		Private Function GetPageAreaCursor() As Cursor
			' Returning Nothing leaves the cursor to the rest of the appearance resolution, as
			' ResolvePageAreaAppearance does not clear the flag.
			If Not Me.Enabled Then
				Return Nothing
			End If

			If Me.PageCount = 0 Then
				Return Nothing
			End If

			Select Case Me.MouseActionResolved
				Case PreviewMouseAction.None

				Case PreviewMouseAction.Hand
					' The closed hand is shown only while the page area holds the mouse capture
					' with the left button down, which is during a drag.
					If System.Windows.Forms.Control.MouseButtons = MouseButtons.Left AndAlso TypeOf Me.ControlUIElement.ElementWithMouseCapture Is PreviewPageAreaUIElement Then
						Return GetCursor(CursorType.HandClosed)
					End If

					Return GetCursor(CursorType.HandOpen)
				Case PreviewMouseAction.Snapshot
					If Infragistics.Win.Misc.Utilities.IsClipboardUsagePossible Then
						Return GetCursor(CursorType.SnapShot)
					End If

					Return Nothing

				Case PreviewMouseAction.DynamicZoom
					Return GetCursor(CursorType.DynamicZoom)

				Case PreviewMouseAction.ZoomOut
					' This compares the zoom setting for exact equality with the limit to show the
					' not-allowed cursor.
					If Me.Settings.Zoom = Me.MinimumZoomResolved Then
						Return GetCursor(CursorType.ZoomNotAllowed)
					End If

					Return GetCursor(CursorType.ZoomOut)

				Case PreviewMouseAction.ZoomIn
					If Me.Settings.Zoom = Me.MaximumZoomResolved Then
						Return GetCursor(CursorType.ZoomNotAllowed)
					End If

					Return GetCursor(CursorType.ZoomIn)

			End Select
			Return Nothing
		End Function

#End Region ' GetPageAreaCursor

#Region "VerifyCurrentMouseAction"

		Private Sub VerifyCurrentMouseAction()
			' During initialization the action is copied without being resolved, because resolving
			' would read focus and PageCount, and PageCount can schedule generation.
			If Me.IsInitializing Then
				Me.currentMouseAction = Me._mouseAction
				Return
			End If

			Dim resolvedAction As PreviewMouseAction = Me.MouseActionResolved

			' The last resolved action is kept so that a notification is sent only when it
			' actually changes.
			If Me.currentMouseAction <> resolvedAction Then
				Me.currentMouseAction = resolvedAction

				' The resolved mouse action changes with the modifier keys like Shift or Ctrl,
				' not with the mouse action itself, therefore the property change notification
				' is sent for MouseAction and not MouseActionResolved.
				'
				Me.NotifyPropChange(UltraPrintPreviewControlPropertyIds.MouseAction)
			End If
		End Sub

#End Region ' VerifyCurrentMouseAction

#End Region ' Private methods

#Region "Events"

#Region "PreviewGenerated"


		''' <summary>
		''' Occurs when the preview pages have been generated.
		''' </summary>
		''' <remarks>
		''' <p class="body">The <see cref="PreviewInvalidated"/> event is not fired when the pages are generated.</p>
		''' </remarks>
		<LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_UltraPrintPreviewControl_E_PreviewGenerated")> _
		Public Custom Event PreviewGenerated As EventHandler
			AddHandler(ByVal value As EventHandler)
				Me.Events.AddHandler(EventPreviewGenerated, value)
			End AddHandler
			RemoveHandler(ByVal value As EventHandler)
				Me.Events.RemoveHandler(EventPreviewGenerated, value)
			End RemoveHandler
			RaiseEvent(ByVal sender As Object, ByVal e As EventArgs)
				Dim handler As EventHandler = CType(Me.Events(EventPreviewGenerated), EventHandler)
				If handler IsNot Nothing Then
					handler.Invoke(sender, e)
				End If
			End RaiseEvent
		End Event


#End Region ' PreviewGenerated

#Region "PreviewInvalidated"

		''' <summary>
		''' Occurs when the preview pages have been invalidated.
		''' </summary>
		Friend Custom Event PreviewInvalidated As EventHandler
			AddHandler(ByVal value As EventHandler)
				Me.Events.AddHandler(EventPreviewInvalidated, value)
			End AddHandler
			RemoveHandler(ByVal value As EventHandler)
				Me.Events.RemoveHandler(EventPreviewInvalidated, value)
			End RemoveHandler
			RaiseEvent(ByVal sender As Object, ByVal e As EventArgs)
				Dim handler As EventHandler = CType(Me.Events(EventPreviewInvalidated), EventHandler)
				If handler IsNot Nothing Then
					handler.Invoke(sender, e)
				End If
			End RaiseEvent
		End Event

#End Region ' PreviewInvalidated

#Region "ViewHistoryChanged"


		''' <summary>
		''' Occurs when the history of view changes is updated.
		''' </summary>
		<LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_UltraPrintPreviewControl_E_ViewHistoryChanged")> _
		Public Custom Event ViewHistoryChanged As EventHandler
			AddHandler(ByVal value As EventHandler)
				Me.Events.AddHandler(EventViewHistoryChanged, value)
			End AddHandler
			RemoveHandler(ByVal value As EventHandler)
				Me.Events.RemoveHandler(EventViewHistoryChanged, value)
			End RemoveHandler
			RaiseEvent(ByVal sender As Object, ByVal e As EventArgs)
				Dim handler As EventHandler = CType(Me.Events(EventViewHistoryChanged), EventHandler)
				If handler IsNot Nothing Then
					handler.Invoke(sender, e)
				End If
			End RaiseEvent
		End Event


#End Region ' ViewHistoryChanged

#Region "SnapshotCreated"

		''' <summary>
		''' Occurs when the user has created a snapshot.
		''' </summary>
		''' <remarks>
		''' <p class="body">This event occurs after the user clicks on the page area with the <see cref="PreviewMouseAction.Snapshot"/> click action mode. The image is not automatically copied to the clipboard and it is the responsibility of this event to do so. The <see cref="Misc.Utilities.CopyImageToClipboard"/> method can be used for this purpose. For more custom image manipulation, please use other methods in the <see cref="Misc.Utilities"/> class.</p>
		''' </remarks>
		<LocalizedDescription("LD_UltraPrintPreviewControl_E_SnapshotCreated"), LocalizedCategory("LC_Behavior")> _
		Public Custom Event SnapshotCreated As EventHandler
			AddHandler(ByVal value As EventHandler)
				Me.Events.AddHandler(EventSnapshotCreated, value)
			End AddHandler
			RemoveHandler(ByVal value As EventHandler)
				Me.Events.RemoveHandler(EventSnapshotCreated, value)
			End RemoveHandler
			RaiseEvent(ByVal sender As Object, ByVal e As EventArgs)
				Dim handler As EventHandler = CType(Me.Events(EventSnapshotCreated), EventHandler)
				If handler IsNot Nothing Then
					handler.Invoke(sender, e)
				End If
			End RaiseEvent
		End Event


#End Region ' SnapshotCreated

#Region "Firing Events"

#Region "OnPreviewGenerated"

		Protected Overridable Sub OnPreviewGenerated(ByVal e As EventArgs)
			RaiseEvent PreviewGenerated(Me, e)
		End Sub

#End Region ' OnPreviewGenerated

#Region "OnPreviewInvalidated"

		''' <summary>
		''' PreviewInvalidated is Friend, so it can be handled only within this assembly.
		''' </summary>
		Friend Sub OnPreviewInvalidated(ByVal e As EventArgs)
			RaiseEvent PreviewInvalidated(Me, e)
		End Sub

#End Region ' OnPreviewInvalidated

#Region "OnViewHistoryChanged"

		Protected Friend Overridable Sub OnViewHistoryChanged(ByVal e As EventArgs)
			RaiseEvent ViewHistoryChanged(Me, e)
		End Sub

#End Region ' OnViewHistoryChanged

#Region "OnSnapshotCreated"

		Protected Friend Overridable Sub OnSnapshotCreated(ByVal e As EventArgs)
			RaiseEvent SnapshotCreated(Me, e)
		End Sub

#End Region ' OnSnapshotCreated

#End Region ' Firing Events

#End Region ' Events

#Region "Base class overrides"

#Region "PageInfo"

		Private ReadOnly Property PageInfo() As UltraPreviewPageInfoCollection
			Get
				' With AutoGeneratePreview on, reading the pages only schedules asynchronous
				' generation. Until it runs, this returns Nothing or the previous pages, and
				' PageCount reports 0. With it off, the last generated pages are returned
				' unchanged.
				If Me.IsInitializing Then
				End If

				If Me.AutoGeneratePreview Then
					Me.GeneratePreviewHelper(False)
				End If

				Return Me._pageInfo
			End Get
		End Property

#End Region ' PageInfo

#Region "PageCount"

		<Browsable(False), DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
		Public Overrides ReadOnly Property PageCount() As Integer
			Get
				' Each read of PageInfo may schedule generation. Because of that, PageCount,
				' MouseActionResolved, CurrentState and the cursor logic can all trigger it.
				If Me.PageInfo Is Nothing Then
					Return 0
				End If

				Return Me.PageInfo.Count
			End Get
		End Property

#End Region ' PageCount

#End Region ' Base class overrides

#Region "Protected methods"

#Region "Base class overrides"

#Region "OnEndInit"

		Protected Overrides Sub OnEndInit()
			Me.InvalidatePreviewInfo()

			MyBase.OnEndInit()
		End Sub

#End Region ' OnEndInit

#Region "GetPreviewPage"

		Protected Friend Overrides Function GetPreviewPage(ByVal pageIndex As Integer) As UltraPreviewPageInfo

			If Not Me.PageInfo Is Nothing Then
				Return Me.PageInfo.Item(pageIndex)
			End If

			Return Nothing
		End Function

#End Region ' GetPreviewPage

#Region "DefaultZoomIncrements"

		''' <summary>
		''' The list is in ascending order from 0.0833 to 16. MinimumZoom and MaximumZoom, 0.05 and
		''' 75, lie outside that range.
		''' </summary>
		Protected Friend Overrides ReadOnly Property DefaultZoomIncrements() As Double()
			Get
				' These values are the same as Acrobat 6.0, since it's clearly the most 
				' popular product users have used that's similar to this, and they offer
				' a good balance between small increments at small zoom levels and large
				' increments at large zoom levels.
				Return New Double() {0.0833, 0.12, 0.25, 0.3333, 0.5, 0.6667, 0.75, 1.0, 1.25, 1.5, 2.0, 3.0, 4.0, 6.0, 8.0, 12.0, 16.0}
			End Get
		End Property

#End Region ' DefaultZoomIncrements

#Region "MinimumZoom"

		Protected Friend Overrides ReadOnly Property MinimumZoom() As Double
			Get
				Return 0.05
			End Get
		End Property

#End Region ' MinimumZoom

#Region "MaximumZoom"

		Protected Friend Overrides ReadOnly Property MaximumZoom() As Double
			Get
				Return 75.0
			End Get
		End Property

#End Region ' MaximumZoom

#Region "DefaultZoom"

		Protected Friend Overrides ReadOnly Property DefaultZoom() As Double
			Get
				Return 1
			End Get
		End Property

#End Region ' DefaultZoom

#Region "DefaultZoomMode"

		Protected Friend Overrides ReadOnly Property DefaultZoomMode() As ZoomMode
			Get
				Return ZoomMode.Standard
			End Get
		End Property

#End Region ' DefaultZoomMode

#Region "DefaultAcceptsFocus"

		Protected Friend Overrides ReadOnly Property DefaultAcceptsFocus() As Boolean
			Get
				Return True
			End Get
		End Property

#End Region ' DefaultAcceptsFocus

#Region "DefaultPageNumberDisplayStyle"

		Protected Friend Overrides ReadOnly Property DefaultPageNumberDisplayStyle() As PageNumberDisplayStyle
			Get
				Return PageNumberDisplayStyle.None
			End Get
		End Property

#End Region ' DefaultPageNumberDisplayStyle

#End Region ' Base class overrides

#Region "IsPointDesignTimeActive"

		Protected Overrides Function IsPointDesignTimeActive(ByVal pt As Point) As Boolean
			Select Case Me.MouseActionResolved
				Case PreviewMouseAction.DynamicZoom, PreviewMouseAction.ZoomOut, PreviewMouseAction.ZoomIn
					Dim element As UIElement = Me.ControlUIElement.ElementFromPoint(pt)
					If Not element Is Nothing AndAlso Not element.GetAncestor(GetType(PreviewPageAreaUIElement)) Is Nothing Then
						Return True
					End If
			End Select

			Return MyBase.IsPointDesignTimeActive(pt)
		End Function

#End Region ' IsPointDesignTimeActive

#Region "Dispose"

		Protected Overrides Sub Dispose(ByVal disposing As Boolean)
			If disposing Then
				' Application.Idle is static, so the control is unhooked here and the timer
				' disposed. Otherwise both could still call into a disposed control.
				Me.StopDelayedPrint()

				' Clearing the document discards and disposes the cached pages through
				' InvalidatePreviewInfo and raises PreviewInvalidated.
				Me.Document = Nothing
			End If

			MyBase.Dispose(disposing)
		End Sub

#End Region ' Dispose

#Region "OnHandleCreated"

		Protected Overrides Sub OnHandleCreated(ByVal e As System.EventArgs)
			MyBase.OnHandleCreated(e)

			' This picks up generation that was requested before a handle existed, since
			' GeneratePreviewHelper only schedules asynchronous work once the handle is created.
			If Me.isPreviewDirty AndAlso Me._autoGeneratePreview Then
				Me.StartDelayedPrint()
			End If
		End Sub


#End Region ' OnHandleCreated

#Region "OnLostFocus"

		Protected Overrides Sub OnLostFocus(ByVal e As System.EventArgs)
			' Losing focus makes MouseActionResolved ignore the modifier keys, so the current
			' action is re-checked.
			Me.VerifyCurrentMouseAction()

			MyBase.OnLostFocus(e)
		End Sub

#End Region ' OnLostFocus

#Region "OnKeyDown"


		Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
			MyBase.OnKeyDown(e)

			If Not e.Handled Then
				' When Ctrl or Shift alone is pressed, KeyData includes the modifier itself, for
				' example Control or ControlKey. The matching key up carries only ControlKey or
				' ShiftKey.
				If e.KeyData = (Keys.Control Or Keys.ControlKey) OrElse e.KeyData = (Keys.Shift Or Keys.ShiftKey) Then
					Select Case Me._mouseAction
						Case PreviewMouseAction.ZoomOut, PreviewMouseAction.ZoomIn
							' The cursor position is reset so the cursor for the swapped zoom
							' action shows at once, without waiting for a mouse move.
							Infragistics.Win.Misc.Utilities.ResetCursorPosition()
							Me.VerifyCurrentMouseAction()
						Case Else
							Return
					End Select
				End If
			End If
		End Sub


#End Region ' OnKeyDown

#Region "OnKeyUp"

		Protected Overrides Sub OnKeyUp(ByVal e As System.Windows.Forms.KeyEventArgs)
			MyBase.OnKeyUp(e)

			If Not e.Handled Then
				If e.KeyData = Keys.ControlKey OrElse e.KeyData = Keys.ShiftKey Then
					Select Case Me._mouseAction
						Case PreviewMouseAction.ZoomOut, PreviewMouseAction.ZoomIn
							Infragistics.Win.Misc.Utilities.ResetCursorPosition()
							Me.VerifyCurrentMouseAction()
						Case Else
							Return
					End Select
				End If
			End If
		End Sub

#End Region ' OnKeyUp

#Region "IsInputKey"

		Protected Overrides Function IsInputKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
			' Ctrl and Shift are claimed as input keys only in the zoom modes, where they change
			' the resolved action.
			If keyData = Keys.ControlKey OrElse keyData = Keys.ShiftKey Then
				Return (Me._mouseAction = PreviewMouseAction.DynamicZoom) OrElse (Me._mouseAction = PreviewMouseAction.ZoomIn) OrElse (Me._mouseAction = PreviewMouseAction.ZoomOut)
			End If

			' Keys mapped for the current state are treated as input keys, so they reach OnKeyDown
			' instead of being used for dialog navigation.
			If Me.KeyActionMappings.IsKeyMapped(keyData, CType(Me.CurrentState, Integer)) Then
				Return True
			End If

			Return MyBase.IsInputKey(keyData)
		End Function

#End Region ' IsInputKey

#End Region ' Protected methods

#Region "Base class overrides"

#Region "PageAreaMessage"

		Protected Friend Overrides ReadOnly Property PageAreaMessage() As String
			Get
				' The hint about a missing document is shown only in the designer.
				If Me.DesignMode AndAlso Me.Document Is Nothing Then
					Return SR.GetString(SR.PrintPreview_Document_NotSet)
				End If

				Return MyBase.PageAreaMessage
			End Get
		End Property

#End Region ' PageAreaMessage

#End Region ' Base class overrides

#Region "About"


		''' <summary>
		''' Has no functionality.
		''' </summary>
		''' <remarks>
		''' <p class="note"><b>Note :</b> This property is here to display About box in the Properties window. This property is not for the programmer's use. </p>
		''' </remarks>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
		EditorBrowsable(EditorBrowsableState.Never), _
		ParenthesizePropertyName(True), _
		Editor(GetType(Infragistics.Shared.AboutDialogEditor), GetType(System.Drawing.Design.UITypeEditor)), _
		LocalizedCategory("LC_Design"), _
		LocalizedDescription("LD_UltraPrintPreviewControl_P_About"), _
		MergableProperty(False), _
		DesignOnly(True)> _
		Public ReadOnly Property About() As Object
			Get
				Return Nothing
			End Get
		End Property


#End Region ' About

#Region "IUltraLicensedComponent.License Implementation"

		Private ReadOnly Property License() As Infragistics.Shared.UltraLicense Implements Infragistics.Shared.IUltraLicensedComponent.License
			Get
				Return Me._license
			End Get
		End Property

#End Region ' IUltraLicensedComponent.License Implementation

	End Class


#End Region ' UltraPrintPreviewControl Class

End Namespace
