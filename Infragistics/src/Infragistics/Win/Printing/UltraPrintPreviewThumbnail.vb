#Region "Imports"

Imports System.ComponentModel
Imports System.Drawing.Design

Imports Infragistics.Shared
Imports Infragistics.Win
Imports Infragistics.Win.Misc
Imports Infragistics.Win.UltraWinScrollBar

#End Region ' Imports

Namespace Infragistics.Win.Printing

#Region "UltraPrintPreviewThumbnail Class"

	''' <summary>
	''' Thumbnail strip that mirrors the pages of the linked PreviewControl. It has no pages of its
	''' own: PageCount and GetPreviewPage both read from the linked control, and with no link there
	''' are zero pages.
	''' </summary>
	<ToolboxBitmap(GetType(Infragistics.Win.Misc.ControlBase), "Printing.UltraPrintPreviewThumbnail.bmp"), _
	DefaultProperty("PreviewControl")> _
	Public Class UltraPrintPreviewThumbnail
		Inherits UltraPrintPreviewControlBase
		Implements IUltraLicensedComponent

#Region "Constants"

		''' <summary>
		''' Must stay equal to the initializer of _viewBoxDisplayStyle. The designer compares
		''' against this DefaultValue to decide whether the property is serialized.
		''' </summary>
		Private Const ViewBoxDisplayStyleDefault As ViewBoxDisplayStyle = Printing.ViewBoxDisplayStyle.AllVisiblePreviewPages

#End Region ' Constants

#Region "Member Variables"

		''' <summary>
		''' Only assign through the PreviewControl property, so that event handlers are always
		''' attached and detached in pairs.
		''' </summary>
		Private _previewControl As UltraPrintPreviewControl
		Private viewBoxAppearanceHolder As AppearanceHolder
		Private _keyActionMappings As PreviewThumbnailKeyActionMappingsCollection
		Private currentPreviewPageNumberAppearanceHolder As AppearanceHolder
		Private currentPreviewPageAppearanceHolder As AppearanceHolder

		' License related...
		Private license As Infragistics.Shared.UltraLicense = Nothing

		' Default properties
		Private _viewBoxDisplayStyle As ViewBoxDisplayStyle = Printing.ViewBoxDisplayStyle.AllVisiblePreviewPages
		''' <summary>
		''' Default is resolved at use time by ViewBoxDragModeResolved, from the Ctrl key state.
		''' </summary>
		Private _viewBoxDragMode As ViewBoxDragMode = Printing.ViewBoxDragMode.Default

#End Region ' Member Variables

#Region "Constructors"

		''' <summary>
		''' Constructor
		''' </summary>
		Public Sub New()
			' Validate the license.
			Me.license = Infragistics.Win.Misc.Utilities.ValidateLicense(GetType(UltraPrintPreviewThumbnail), Me)

			' DefaultAcceptsFocus is False in this class, so by default the thumbnail cannot be
			' selected and does not take focus.
			Me.SetStyle(ControlStyles.Selectable, Me.DefaultAcceptsFocus)
		End Sub

#End Region ' Constructors

#Region "Properties"

#Region "Public Properties"

#Region "PreviewControl"

		''' <summary>
		''' Gets/sets the UltraPrintPreviewControl for which the thumbnail view will provide a preview of the pages of the print job.
		''' </summary>
		<LocalizedDescription("LD_UltraPrintPreviewThumbnail_P_PreviewControl"), LocalizedCategory("LC_Data"), _
		DefaultValue(CStr(Nothing))> _
		Public Property PreviewControl() As UltraPrintPreviewControl
			Get
				Return Me._previewControl
			End Get
			Set(ByVal value As UltraPrintPreviewControl)
				' Assigning the same instance does nothing: no handler churn, no metrics reset and
				' no change notification.
				If value Is Me._previewControl Then
					Return
				End If

				' We also need to resubscribe to the various events we listen to.
				'
				If Me._previewControl IsNot Nothing Then
					' Detach from the old control before replacing it. Otherwise the old control
					' would keep invoking these handlers and keep this thumbnail referenced.
					RemoveHandler Me._previewControl.Disposed, AddressOf Me.OnPreviewControlDisposed
					RemoveHandler Me._previewControl.PreviewGenerated, AddressOf Me.OnPreviewGenerated
					RemoveHandler Me._previewControl.PreviewInvalidated, AddressOf Me.OnPreviewInvalidated
					RemoveHandler Me._previewControl.VisiblePreviewPagesChanged, AddressOf Me.OnVisiblePreviewPagesChanged
					RemoveHandler Me._previewControl.Paint, AddressOf Me.OnPreviewPaint
					RemoveHandler Me._previewControl.CurrentPageChanged, AddressOf Me.OnPreviewCurrentPageChanged
				End If

				Me._previewControl = value

				If Me._previewControl IsNot Nothing Then
					' Must mirror the RemoveHandler list above exactly, event for event.
					AddHandler Me._previewControl.Disposed, AddressOf Me.OnPreviewControlDisposed
					AddHandler Me._previewControl.PreviewGenerated, AddressOf Me.OnPreviewGenerated
					AddHandler Me._previewControl.PreviewInvalidated, AddressOf Me.OnPreviewInvalidated
					AddHandler Me._previewControl.VisiblePreviewPagesChanged, AddressOf Me.OnVisiblePreviewPagesChanged
					AddHandler Me._previewControl.Paint, AddressOf Me.OnPreviewPaint
					AddHandler Me._previewControl.CurrentPageChanged, AddressOf Me.OnPreviewCurrentPageChanged
				End If

				' Metrics are left alone while the control is initializing. The property is stored
				' and notified either way.
				If Not Me.IsInitializing Then
					' Old pages are always dropped first. Regeneration happens only when a new
					' control was linked, so clearing the link leaves zero pages.
					Me.Metrics.OnPreviewPagesReset()

					' Verifying and generating of the pages happens in OnPreviewGenerated,
					' so we have to do it here as well.
					' 
					If Nothing IsNot value Then
						Me.Metrics.OnPreviewPagesGenerated()
					End If
				End If

				Me.NotifyPropChange(UltraPrintPreviewControlPropertyIds.PreviewControl)
			End Set
		End Property

#End Region ' PreviewControl

#Region "ViewBoxAppearance"

		''' <summary>
		''' Returns or sets the appearance object used to color the view box.
		''' </summary>
		<LocalizedCategory("LC_Appearance"), _
		LocalizedDescription("LD_UltraPrintPreviewThumbnail_P_ViewBoxAppearance"), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Overloads Property ViewBoxAppearance() As AppearanceBase
			Get
				If Me.viewBoxAppearanceHolder Is Nothing Then
					' Create the holder
					Me.CreateAppearanceHolder(Me.viewBoxAppearanceHolder)
				End If
				Return Me.viewBoxAppearanceHolder.Appearance
			End Get
			Set(ByVal Value As AppearanceBase)
				Me.SetAppearanceHolder(Me.viewBoxAppearanceHolder, Value)
				' NotifyPropChange
				Me.NotifyPropChange(UltraPrintPreviewControlPropertyIds.ViewBoxAppearance)
			End Set
		End Property

		''' <summary>
		''' Returns true if the view box appearance holder has an Appearance
		''' </summary>
		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property HasViewBoxAppearance() As Boolean
			Get
				' Reads the field rather than ViewBoxAppearance, so asking does not create a
				' holder as a side effect.
				Return (Me.viewBoxAppearanceHolder IsNot Nothing) AndAlso Me.viewBoxAppearanceHolder.HasAppearance
			End Get
		End Property

		''' <summary>
		''' Returns true if the view box appearance holder indicates the Appearance object should be serialized
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Function ShouldSerializeViewBoxAppearance() As Boolean
			' Same lazy check: without a holder there is nothing to serialize.
			Return (Me.viewBoxAppearanceHolder IsNot Nothing) AndAlso Me.viewBoxAppearanceHolder.ShouldSerialize()
		End Function

		''' <summary>
		''' Resets the view box appearance holder's Appearance
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetViewBoxAppearance()
			' Only acts when an appearance exists, so resetting an unset appearance raises no
			' change notification.
			If Me.HasViewBoxAppearance Then
				Me.InvalidateElements()

				Me.viewBoxAppearanceHolder.Reset()

				' NotifyPropChange
				'
				Me.NotifyPropChange(UltraPrintPreviewControlPropertyIds.ViewBoxAppearance)
			End If
		End Sub

#End Region ' ViewBoxAppearance

#Region "CurrentState"

		''' <summary>
		''' A combination of the flags indicating what actions are relevant based on the current state of the control.
		''' </summary>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
		Public ReadOnly Property CurrentState() As UltraPrintPreviewThumbnailStates
			Get
				' Zero means no pages and no navigation. For example, when there are pages and
				' both HasPreviousPage and HasNextPage are true, the result is Pages Or
				' HasPreviousPage Or HasNextPage.
				Dim retValue As UltraPrintPreviewThumbnailStates = 0

				If Me.PageCount > 0 Then
					retValue = retValue Or UltraPrintPreviewThumbnailStates.Pages
				End If

				If Me.HasPreviousPage Then
					retValue = retValue Or UltraPrintPreviewThumbnailStates.HasPreviousPage
				End If

				If Me.HasNextPage Then
					retValue = retValue Or UltraPrintPreviewThumbnailStates.HasNextPage
				End If

				Return retValue
			End Get
		End Property

#End Region ' CurrentState

#Region "KeyActionMappings"

		''' <summary>
		''' Collection used to specify the keystrokes that get mapped to actions that the control should take. Each tuple of this collection has no more and no fewer than one action and one keystoke combination. Refer to the control state diagrams and the UltraPrintPreviewThumbnailStates and UltraPrintPreviewThumbnailAction enumerations for information on how the collection behaves and the available actions.
		''' </summary>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
		Public ReadOnly Property KeyActionMappings() As PreviewThumbnailKeyActionMappingsCollection
			Get
				' Created on first access. It is hidden from designer serialization, so the
				' mappings are never persisted with the form.
				If Me._keyActionMappings Is Nothing Then
					Me._keyActionMappings = New PreviewThumbnailKeyActionMappingsCollection()
				End If
				Return Me._keyActionMappings
			End Get
		End Property

#End Region ' KeyActionMappings

#Region "CurrentPreviewPageNumberAppearance"

		''' <summary>
		''' Gets or sets the subobject that defines the appearance of the page number of the page in view in PrintPreview.
		''' </summary>
		<LocalizedDescription("LD_UltraPrintPreviewThumbnail_P_CurrentPreviewPageNumberAppearance"), LocalizedCategory("LC_Appearance"), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Overloads Property CurrentPreviewPageNumberAppearance() As AppearanceBase
			Get
				If Me.currentPreviewPageNumberAppearanceHolder Is Nothing Then
					Me.CreateAppearanceHolder(Me.currentPreviewPageNumberAppearanceHolder)
				End If
				Return Me.currentPreviewPageNumberAppearanceHolder.Appearance
			End Get
			Set(ByVal Value As AppearanceBase)
				Me.SetAppearanceHolder(Me.currentPreviewPageNumberAppearanceHolder, Value)
				' NotifyPropChange
				Me.NotifyPropChange(UltraPrintPreviewControlPropertyIds.CurrentPreviewPageNumberAppearance)
			End Set
		End Property

		''' <summary>
		''' Returns true if the current preview page number appearance holder has an Appearance
		''' </summary>
		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property HasCurrentPreviewPageNumberAppearance() As Boolean
			Get
				Return (Me.currentPreviewPageNumberAppearanceHolder IsNot Nothing) AndAlso Me.currentPreviewPageNumberAppearanceHolder.HasAppearance
			End Get
		End Property

		''' <summary>
		''' Returns true if the current preview page number appearance holder indicates the Appearance object should be serialized
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Function ShouldSerializeCurrentPreviewPageNumberAppearance() As Boolean
			Return (Me.currentPreviewPageNumberAppearanceHolder IsNot Nothing) AndAlso Me.currentPreviewPageNumberAppearanceHolder.ShouldSerialize()
		End Function

		''' <summary>
		''' Resets the current preview page number appearance holder's Appearance
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetCurrentPreviewPageNumberAppearance()
			If Me.HasCurrentPreviewPageNumberAppearance Then
				Me.InvalidateElements()
				Me.currentPreviewPageNumberAppearanceHolder.Reset()
				' NotifyPropChange
				Me.NotifyPropChange(UltraPrintPreviewControlPropertyIds.CurrentPreviewPageNumberAppearance)
			End If
		End Sub

#End Region ' CurrentPreviewPageNumberAppearance

#Region "CurrentPreviewPageAppearance"

		''' <summary>
		''' Gets or sets the subobject that defines the appearance of the current page appearance.
		''' </summary>
		<LocalizedDescription("LD_UltraPrintPreviewThumbnail_P_CurrentPreviewPageAppearance"), LocalizedCategory("LC_Appearance"), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Overloads Property CurrentPreviewPageAppearance() As AppearanceBase
			Get
				If Me.currentPreviewPageAppearanceHolder Is Nothing Then
					Me.CreateAppearanceHolder(Me.currentPreviewPageAppearanceHolder)
				End If
				Return Me.currentPreviewPageAppearanceHolder.Appearance
			End Get
			Set(ByVal Value As AppearanceBase)
				Me.SetAppearanceHolder(Me.currentPreviewPageAppearanceHolder, Value)
				' NotifyPropChange
				Me.NotifyPropChange(UltraPrintPreviewControlPropertyIds.CurrentPreviewPageAppearance)
			End Set
		End Property

		''' <summary>
		''' Returns true if the current preview page appearance holder has an Appearance
		''' </summary>
		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property HasCurrentPreviewPageAppearance() As Boolean
			Get
				Return (Me.currentPreviewPageAppearanceHolder IsNot Nothing) AndAlso Me.currentPreviewPageAppearanceHolder.HasAppearance
			End Get
		End Property

		''' <summary>
		''' Returns true if the current preview page appearance holder indicates the Appearance object should be serialized
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Function ShouldSerializeCurrentPreviewPageAppearance() As Boolean
			Return (Me.currentPreviewPageAppearanceHolder IsNot Nothing) AndAlso Me.currentPreviewPageAppearanceHolder.ShouldSerialize()
		End Function

		''' <summary>
		''' Resets the current preview page appearance holder's Appearance
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetCurrentPreviewPageAppearance()
			If Me.HasCurrentPreviewPageAppearance Then
				Me.InvalidateElements()
				Me.currentPreviewPageAppearanceHolder.Reset()
				' NotifyPropChange
				Me.NotifyPropChange(UltraPrintPreviewControlPropertyIds.CurrentPreviewPageAppearance)
			End If
		End Sub

#End Region ' CurrentPreviewPageAppearance

#Region "ViewBoxDisplayStyle"

		''' <summary>
		''' Gets or sets a value indicating what how many print preview pages are represented in the view box.
		''' </summary>
		<LocalizedDescription("LD_UltraPrintPreviewThumbnail_P_ViewBoxDisplayStyle")> _
		<LocalizedCategory("LC_Appearance")> _
		<DefaultValue(ViewBoxDisplayStyleDefault)> _
		Public Property ViewBoxDisplayStyle() As ViewBoxDisplayStyle
			Get
				Return Me._viewBoxDisplayStyle
			End Get
			Set(ByVal value As ViewBoxDisplayStyle)
				' Checked before validation, so re-assigning the current value never throws.
				If value = Me._viewBoxDisplayStyle Then
					Return
				End If

				' Validated before assignment, so an invalid value leaves the field unchanged.
				Infragistics.Win.Misc.Utilities.VerifyIsValidEnum(GetType(ViewBoxDisplayStyle), CInt(value))

				Me._viewBoxDisplayStyle = value

				Me.NotifyPropChange(UltraPrintPreviewControlPropertyIds.ViewBoxDisplayStyle)
			End Set
		End Property

#End Region ' ViewBoxDisplayStyle

#Region "ViewBoxDragMode"

		''' <summary>
		''' Specifies the logic the UltraPrintPreviewThumbnail control will use when the user drags the view box around the page area.
		''' </summary>
		<LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_UltraPrintPreviewThumbnail_P_ViewBoxDragMode"), DefaultValue(Printing.ViewBoxDragMode.Default)> _
		Public Property ViewBoxDragMode() As ViewBoxDragMode
			Get
				Return Me._viewBoxDragMode
			End Get
			Set(ByVal value As ViewBoxDragMode)
				If value = Me._viewBoxDragMode Then
					Return
				End If

				' Validated before assignment, so an invalid value leaves the field unchanged.
				Infragistics.Win.Misc.Utilities.VerifyIsValidEnum(GetType(ViewBoxDragMode), CInt(value))

				Me._viewBoxDragMode = value

				Me.NotifyPropChange(UltraPrintPreviewControlPropertyIds.ViewBoxDragMode)
			End Set
		End Property

		''' <summary>
		''' Returns ViewBoxDragMode if it's not set to Default, otherwise returns RestrictWithinPage or Free based on if Ctrl key is pressed or not respectively.
		''' </summary>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
		Public ReadOnly Property ViewBoxDragModeResolved() As ViewBoxDragMode
			Get
				' An explicit mode always wins. For Default the Ctrl key is sampled on every read,
				' so the result can change during a drag as Ctrl is pressed or released.
				If Me._viewBoxDragMode <> Printing.ViewBoxDragMode.Default Then
					Return Me._viewBoxDragMode
				End If
				If (Control.ModifierKeys And System.Windows.Forms.Keys.Control) <> 0 Then
					Return Printing.ViewBoxDragMode.RestrictWithinPage
				End If
				Return Printing.ViewBoxDragMode.Free
			End Get
		End Property

#End Region ' ViewBoxDragMode

#End Region ' Public Properties

#End Region ' Properties

#Region "Methods"

#Region "Public Methods"

		''' <summary>
		''' Returns False when the action is not allowed in CurrentState, when the action is
		''' unknown, or when a scroll action moved nothing. For example, ScrollUp while already at
		''' the top returns False.
		''' </summary>
		Public Function PerformAction(ByVal actionCode As UltraPrintPreviewThumbnailAction) As Boolean
			' Make sure the action is allowed and the key is mapped to the given action.
			' If not return false right away.
			'
			If Not Me.KeyActionMappings.IsActionAllowed(actionCode, Me.CurrentState) Then
				Return False
			End If

			' Both positions are captured before acting, so each scroll case can report whether
			' its own scrollbar actually moved.
			Dim vScrollPrevValue As Integer = Me.Metrics.VerticalScrollInfo.Value
			Dim hScrollPrevValue As Integer = Me.Metrics.HorizontalScrollInfo.Value

			Dim retValue As Boolean

			Select Case actionCode
				Case UltraPrintPreviewThumbnailAction.ScrollUp
					Me.Metrics.VerticalScrollInfo.PerformAction(Infragistics.Win.UltraWinScrollBar.ScrollBarAction.SmallDecrement)
					retValue = vScrollPrevValue <> Me.Metrics.VerticalScrollInfo.Value

				Case UltraPrintPreviewThumbnailAction.ScrollDown
					Me.Metrics.VerticalScrollInfo.PerformAction(Infragistics.Win.UltraWinScrollBar.ScrollBarAction.SmallIncrement)
					retValue = vScrollPrevValue <> Me.Metrics.VerticalScrollInfo.Value

				Case UltraPrintPreviewThumbnailAction.ScrollPageUp
					Me.Metrics.VerticalScrollInfo.PerformAction(Infragistics.Win.UltraWinScrollBar.ScrollBarAction.LargeDecrement)
					retValue = vScrollPrevValue <> Me.Metrics.VerticalScrollInfo.Value

				Case UltraPrintPreviewThumbnailAction.ScrollPageDown
					Me.Metrics.VerticalScrollInfo.PerformAction(Infragistics.Win.UltraWinScrollBar.ScrollBarAction.LargeIncrement)
					retValue = vScrollPrevValue <> Me.Metrics.VerticalScrollInfo.Value

				Case UltraPrintPreviewThumbnailAction.ScrollToTop
					Me.Metrics.VerticalScrollInfo.PerformAction(Infragistics.Win.UltraWinScrollBar.ScrollBarAction.First)
					retValue = vScrollPrevValue <> Me.Metrics.VerticalScrollInfo.Value

				Case UltraPrintPreviewThumbnailAction.ScrollToBottom
					Me.Metrics.VerticalScrollInfo.PerformAction(Infragistics.Win.UltraWinScrollBar.ScrollBarAction.Last)
					retValue = vScrollPrevValue <> Me.Metrics.VerticalScrollInfo.Value

				Case UltraPrintPreviewThumbnailAction.ScrollLeft
					Me.Metrics.HorizontalScrollInfo.PerformAction(Infragistics.Win.UltraWinScrollBar.ScrollBarAction.SmallDecrement)
					retValue = hScrollPrevValue <> Me.Metrics.HorizontalScrollInfo.Value

				Case UltraPrintPreviewThumbnailAction.ScrollRight
					Me.Metrics.HorizontalScrollInfo.PerformAction(Infragistics.Win.UltraWinScrollBar.ScrollBarAction.SmallIncrement)
					retValue = hScrollPrevValue <> Me.Metrics.HorizontalScrollInfo.Value

				Case UltraPrintPreviewThumbnailAction.ScrollPageLeft
					Me.Metrics.HorizontalScrollInfo.PerformAction(Infragistics.Win.UltraWinScrollBar.ScrollBarAction.LargeDecrement)
					retValue = hScrollPrevValue <> Me.Metrics.HorizontalScrollInfo.Value

				Case UltraPrintPreviewThumbnailAction.ScrollPageRight
					Me.Metrics.HorizontalScrollInfo.PerformAction(Infragistics.Win.UltraWinScrollBar.ScrollBarAction.LargeIncrement)
					retValue = hScrollPrevValue <> Me.Metrics.HorizontalScrollInfo.Value

				Case UltraPrintPreviewThumbnailAction.ScrollToLeft
					Me.Metrics.HorizontalScrollInfo.PerformAction(Infragistics.Win.UltraWinScrollBar.ScrollBarAction.First)
					retValue = hScrollPrevValue <> Me.Metrics.HorizontalScrollInfo.Value

				Case UltraPrintPreviewThumbnailAction.ScrollToRight
					Me.Metrics.HorizontalScrollInfo.PerformAction(Infragistics.Win.UltraWinScrollBar.ScrollBarAction.Last)
					retValue = hScrollPrevValue <> Me.Metrics.HorizontalScrollInfo.Value

				' Page jumps report True even when that page was already current. CurrentPage is
				' one-based.
				Case UltraPrintPreviewThumbnailAction.ScrollToFirstPage
					Me.CurrentPage = 1
					retValue = True

				Case UltraPrintPreviewThumbnailAction.ScrollToLastPage
					Me.CurrentPage = Me.PageCount
					retValue = True

				Case UltraPrintPreviewThumbnailAction.ScrollToPreviousPage
					retValue = Me.Metrics.ScrollToPreviousPage()

				Case UltraPrintPreviewThumbnailAction.ScrollToNextPage
					retValue = Me.Metrics.ScrollToNextPage()

				Case UltraPrintPreviewThumbnailAction.ZoomOut, UltraPrintPreviewThumbnailAction.ZoomIn
					' One branch serves both zoom actions; True means zoom out.
					retValue = Me.ChangeZoomUsingIncrements(actionCode = UltraPrintPreviewThumbnailAction.ZoomOut)

				Case Else
					retValue = False
			End Select

			Return retValue
		End Function

#End Region ' Public Methods

#Region "Private Methods"

		''' <summary>
		''' Clearing the property detaches every handler and resets the metrics, so no pages of the
		''' disposed control remain in view.
		''' </summary>
		Private Sub OnPreviewControlDisposed(ByVal sender As Object, ByVal e As EventArgs)
			' Remove the control.
			Me.PreviewControl = Nothing
		End Sub

		Private Sub OnPreviewGenerated(ByVal sender As Object, ByVal e As EventArgs)
			Me.Metrics.OnPreviewPagesGenerated()
		End Sub

		Private Sub OnPreviewInvalidated(ByVal sender As Object, ByVal e As EventArgs)
			Me.Metrics.OnPreviewPagesReset()
		End Sub

		Private Sub OnPreviewPaint(ByVal sender As Object, ByVal e As PaintEventArgs)
			' Repaints this control synchronously whenever the linked preview paints, keeping the
			' view box in step. This is skipped with no handle, when hidden, or during a batched
			' update.
			If Me.IsHandleCreated AndAlso Me.Visible AndAlso Not Me.IsUpdating Then
				Me.Update()
			End If
		End Sub

		Private Sub OnVisiblePreviewPagesChanged(ByVal sender As Object, ByVal e As EventArgs)
			' Changes reported while the metrics are being verified are skipped. Only changes from
			' outside that pass dirty the child elements.
			If Me.Metrics.IsVerifyingMetrics Then
				Return
			End If

			Me.DirtyChildElements(True)
		End Sub

#Region "Appearance Related"

		' These methods are used to create new AppearanceHolders and set them
		' on existing AppearanceHolders. The reason that AppearanceHolders exist
		' at all is to avoid loading the Appearance code unless it is necessary
		' (i.e. unless an Appareance is actually set). That's why we attach the
		' PropChange Notification handler here, when the holder is created.
		' Doing it here ensures that it will be called only if the Appearance exists and
		' is modified.
		'
		Private Sub CreateAppearanceHolder(ByRef appearanceHolder As AppearanceHolder)
			' ByRef writes the new holder back into the caller's field. The change handler is
			' attached exactly once, when the holder is created.
			If appearanceHolder Is Nothing Then
				appearanceHolder = New AppearanceHolder()
				AddHandler appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
			End If
		End Sub

		Private Sub SetAppearanceHolder(ByRef appearanceHolder As AppearanceHolder, ByVal value As AppearanceBase)
			' Assigning the object already held is skipped, so no redundant change is raised.
			If appearanceHolder Is Nothing OrElse Not appearanceHolder.HasAppearance OrElse value IsNot appearanceHolder.Appearance Then
				' Only reset the Appearance if it is not already using the same Appearance object
				' Make sure the holder already exists or create it for a set
				If appearanceHolder Is Nothing Then
					Me.CreateAppearanceHolder(appearanceHolder)
				End If

				appearanceHolder.Appearance = value
			End If
		End Sub

		Private Sub DisposeAppearanceHolder(ByRef appearanceHolder As AppearanceHolder)
			If appearanceHolder IsNot Nothing Then
				' The handler is removed before Reset, so anything Reset reports no longer reaches
				' this control. The caller's field is then cleared through ByRef.
				RemoveHandler appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler

				appearanceHolder.Reset()
				appearanceHolder = Nothing
			End If
		End Sub

#End Region ' Appearance Related

		Private Sub OnPreviewCurrentPageChanged(ByVal sender As Object, ByVal e As EventArgs)
			Me.EnsureCurrentPreviewPageIsInView()
		End Sub

		Friend Sub EnsureCurrentPreviewPageIsInView()
			' With no linked control or no pages there is nothing to bring into view.
			If Me.PreviewControl Is Nothing OrElse Me.PageCount = 0 Then
				Return
			End If

			' Don't scroll while the view box is being dragged.
			If Me.ControlUIElement IsNot Nothing AndAlso TypeOf Me.ControlUIElement.ElementWithMouseCapture Is PreviewPageViewBoxUIElement Then
				Return
			End If

			' Since the current page is one-based, decrement it by one to get the zero-based page index.
			' 
			Dim pageIndex As Integer = Me.PreviewControl.CurrentPage
			' For example, CurrentPage 1 becomes index 0.
			Me.Metrics.EnsurePageIsInView(pageIndex - 1)
		End Sub

		''' <summary>
		''' The user's view box appearance is merged first. Only the properties still requested
		''' afterwards get the defaults of a transparent back color and a red border.
		''' </summary>
		Friend Sub ResolveViewBoxAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
			If Me.HasViewBoxAppearance Then
				' Merge the viewboxs appearance into the requestedProps
				'
				Me.ViewBoxAppearance.MergeData(appearance, requestedProps)
			End If

			If Infragistics.Win.Misc.Utilities.ShouldSetAppearanceProperty(appearance, requestedProps, AppearancePropFlags.BackColor) Then
				appearance.BackColor = Color.Transparent
				requestedProps = requestedProps And Not AppearancePropFlags.BackColor
			End If

			If Infragistics.Win.Misc.Utilities.ShouldSetAppearanceProperty(appearance, requestedProps, AppearancePropFlags.BorderColor) Then
				appearance.BorderColor = Color.Red
				requestedProps = requestedProps And Not AppearancePropFlags.BorderColor
			End If
		End Sub

		Friend Overrides Sub ResolvePageAppearance(ByVal page As UltraPreviewPageInfo, ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
			' Earlier merges take precedence. The thumbnail's own current-page appearance
			' therefore wins over the appearance for the page viewed in the linked preview, and
			' both win over the base defaults.
			If page IsNot Nothing AndAlso page.PageNumber = Me.CurrentPage AndAlso Me.Settings.HasCurrentPageAppearance Then
				Me.Settings.CurrentPageAppearance.MergeData(appearance, requestedProps)
			End If

			' The page being viewed in the linked preview can differ from the thumbnail's own
			' CurrentPage.
			If page IsNot Nothing AndAlso Me._previewControl IsNot Nothing _
			 AndAlso page.PageNumber = Me._previewControl.CurrentPage AndAlso Me.HasCurrentPreviewPageAppearance Then
				Me.CurrentPreviewPageAppearance.MergeData(appearance, requestedProps)
			End If

			MyBase.ResolvePageAppearance(page, appearance, requestedProps)
		End Sub

		Friend Overrides Sub ResolvePageNumberAppearance(ByVal pageNumber As Integer, ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
			' Both flags can be true when the thumbnail and the linked preview are on the same
			' page.
			Me.ResolvePageNumberAppearance(pageNumber = Me.CurrentPage, Me._previewControl IsNot Nothing AndAlso pageNumber = Me._previewControl.CurrentPage, appearance, requestedProps)
		End Sub

		Friend Overloads Sub ResolvePageNumberAppearance(ByVal currentThumbnailPage As Boolean, ByVal currentPrintPreviewPage As Boolean, ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
			If currentThumbnailPage AndAlso Me.Settings.HasCurrentPageNumberAppearance Then
				Me.Settings.CurrentPageNumberAppearance.MergeData(appearance, requestedProps)
			End If

			' The Highlight defaults apply only to the page viewed in the linked preview. They are
			' set after user appearances but before Settings.PageNumberAppearance, so the general
			' page-number appearance cannot override them.
			If currentPrintPreviewPage Then
				If Me.HasCurrentPreviewPageNumberAppearance Then
					Me.CurrentPreviewPageNumberAppearance.MergeData(appearance, requestedProps)
				End If

				' Current page number appearance default props.
				' 
				If Infragistics.Win.Misc.Utilities.ShouldSetAppearanceProperty(appearance, requestedProps, AppearancePropFlags.BackColor) Then
					appearance.BackColor = SystemColors.Highlight
					requestedProps = requestedProps And Not AppearancePropFlags.BackColor
				End If
				If Infragistics.Win.Misc.Utilities.ShouldSetAppearanceProperty(appearance, requestedProps, AppearancePropFlags.ForeColor) Then
					appearance.ForeColor = SystemColors.HighlightText
					requestedProps = requestedProps And Not AppearancePropFlags.ForeColor
				End If
			End If

			If Me.Settings.HasPageNumberAppearance Then
				Me.Settings.PageNumberAppearance.MergeData(appearance, requestedProps)
			End If

			Me.ResolveDefaultPageNumberAppearance(appearance, requestedProps)
		End Sub

		''' <summary>
		''' Clearing PreviewControl detaches the handlers from the linked control, which may outlive
		''' this one, before the holders are released.
		''' </summary>
		Protected Overrides Sub Dispose(ByVal disposing As Boolean)
			If disposing Then
				' Remove the control.
				Me.PreviewControl = Nothing

				Me.DisposeAppearanceHolder(Me.viewBoxAppearanceHolder)
				Me.DisposeAppearanceHolder(Me.currentPreviewPageAppearanceHolder)
				Me.DisposeAppearanceHolder(Me.currentPreviewPageNumberAppearanceHolder)
			End If

			MyBase.Dispose(disposing)
		End Sub

#End Region ' Private Methods

#End Region ' Methods

#Region "UltraPrintPreviewControlBase Implementation"

#Region "Properties"

#Region "Public Properties"

		''' <summary>
		''' Returns the number of pages in the print job.
		''' </summary>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
		Public Overrides ReadOnly Property PageCount() As Integer
			Get
				' An unlinked thumbnail reports zero pages, which leaves CurrentState empty.
				If Me.PreviewControl Is Nothing Then
					Return 0
				End If

				Return Me.PreviewControl.PageCount
			End Get
		End Property

#End Region ' Public Properties

#Region "Internal Properties"

		''' <summary>
		''' The zoom range is 0.02 to 0.75. DefaultZoomIncrements starts and ends at exactly these
		''' limits, so keep them in sync.
		''' </summary>
		Protected Friend Overrides ReadOnly Property MinimumZoom() As Double
			Get
				Return 0.02
			End Get
		End Property

		Protected Friend Overrides ReadOnly Property MaximumZoom() As Double
			Get
				Return 0.75
			End Get
		End Property

		Protected Friend Overrides ReadOnly Property DefaultZoom() As Double
			Get
				' The default of 0.1 falls between the increments 0.0833 and 0.12.
				Return 0.1
			End Get
		End Property

		Protected Friend Overrides ReadOnly Property DefaultZoomMode() As ZoomMode
			Get
				Return ZoomMode.AutoFlow
			End Get
		End Property

		Protected Friend Overrides ReadOnly Property DefaultAcceptsFocus() As Boolean
			Get
				' Read by the constructor to turn off ControlStyles.Selectable.
				Return False
			End Get
		End Property

		Protected Friend Overrides ReadOnly Property DefaultPageNumberDisplayStyle() As PageNumberDisplayStyle
			Get
				Return PageNumberDisplayStyle.LeftOfRow
			End Get
		End Property

		Protected Friend Overrides ReadOnly Property PageAreaMessage() As String
			Get
				' This message is shown only in the designer, and only while no preview control is
				' linked.
				If Me.DesignMode AndAlso Me.PreviewControl Is Nothing Then
					Return SR.GetString("PrintPreview_PreviewControl_NotSet")
				End If

				Return MyBase.PageAreaMessage
			End Get
		End Property

#End Region ' Internal Properties

#End Region ' Properties

#Region "Methods"

		''' <summary>
		''' Returns Nothing when unlinked. Otherwise the request is passed unchanged to the linked
		''' control.
		''' </summary>
		Protected Friend Overrides Function GetPreviewPage(ByVal pageIndex As Integer) As UltraPreviewPageInfo
			If Me.PreviewControl Is Nothing Then
				Return Nothing
			End If

			Return Me.PreviewControl.GetPreviewPage(pageIndex)
		End Function

#End Region ' Methods

#End Region ' UltraPrintPreviewControlBase Implementation

#Region "Overrides"

		Protected Overrides Sub OnSubObjectPropChanged(ByVal propChangeInfo As PropChangeInfo)
			' The source of the change is matched against each holder's root appearance to choose
			' the property id. Changes from unmatched sources go to the base class.
			If Me.HasViewBoxAppearance AndAlso Me.viewBoxAppearanceHolder.RootAppearance Is propChangeInfo.Source Then
				Me.InvalidateElements()

				Me.NotifyPropChange(UltraPrintPreviewControlPropertyIds.ViewBoxAppearance, propChangeInfo)
			ElseIf Me.HasCurrentPreviewPageAppearance AndAlso Me.currentPreviewPageAppearanceHolder.RootAppearance Is propChangeInfo.Source Then
				Me.InvalidateElements()

				Me.NotifyPropChange(UltraPrintPreviewControlPropertyIds.CurrentPreviewPageAppearance, propChangeInfo)
			ElseIf Me.HasCurrentPreviewPageNumberAppearance AndAlso Me.currentPreviewPageNumberAppearanceHolder.RootAppearance Is propChangeInfo.Source Then
				Me.InvalidateElements()
				Me.NotifyPropChange(UltraPrintPreviewControlPropertyIds.CurrentPreviewPageNumberAppearance, propChangeInfo)
			Else
				MyBase.OnSubObjectPropChanged(propChangeInfo)
			End If
		End Sub

		Protected Overrides Function IsInputKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
			' Return true for any keys that are mapped irrespective of whether the current state allows
			' it or not.
			'
			If Me.KeyActionMappings.IsKeyMapped(keyData, CInt(Me.CurrentState)) Then
				Return True
			End If

			Return MyBase.IsInputKey(keyData)
		End Function

		Protected Friend Overrides ReadOnly Property DefaultZoomIncrements() As Double()
			Get
				' A new array is built on each call, so callers cannot alter the defaults. Values
				' ascend from MinimumZoom to MaximumZoom.
				Return New Double() {0.02R, 0.04R, 0.06R, 0.0833R, 0.12R, 0.25R, 0.3333R, 0.5R, 0.6667R, 0.75R}
			End Get
		End Property

#End Region ' Overrides

#Region "Design Time Properties"

#Region "About (IUltraLicensedComponent Implementation)"

		<ParenthesizePropertyName(True), Editor(GetType(Infragistics.Shared.AboutDialogEditor), GetType(UITypeEditor))> _
		<LocalizedDescription("LD_UltraPrintPreviewThumbnail_P_About"), LocalizedCategory("LC_Design")> _
		<EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		<DesignOnly(True)> _
		<MergableProperty(False)> _
		Public ReadOnly Property About() As Object
			Get
				' Exists only to host the About dialog editor in the property grid; it carries no
				' value.
				Return Nothing
			End Get
		End Property

#Region "Interface Members"

		''' <summary>
		''' Implemented privately, so the license validated in the constructor is reachable only
		''' through the interface.
		''' </summary>
		Private ReadOnly Property LicenseInfo() As Infragistics.Shared.UltraLicense Implements Infragistics.Shared.IUltraLicensedComponent.License
			Get
				Return Me.license
			End Get
		End Property

#End Region ' Interface Members

#End Region ' About (IUltraLicensedComponent Implementation)

#End Region ' Design Time Properties

	End Class

#End Region ' UltraPrintPreviewThumbnail Class

End Namespace
