' Holds the display and behavior settings of a print preview control and exposes them as
' designer-visible properties. Each setter ignores an unchanged value, checks the new one, stores
' it and raises a change notification tagged with a property id, so listeners can tell which
' setting changed. Five appearance holders and one scroll bar look are created lazily on first
' read and hooked to the sub-object change handler. OnSubObjectPropChanged then turns their
' changes into notifications for the property that owns them. Defaults for zoom, zoom mode, focus
' and page number style come from the owning control and the rest from constants, and
' ShouldSerialize and Reset compare against or restore both sets.
#Region " Imports "

Imports System.ComponentModel
Imports Infragistics.Win.UltraWinScrollBar
Imports Infragistics.Win
Imports Infragistics.Shared

#End Region

Namespace Infragistics.Win.Printing

#Region " PreviewSettings Class "

''' <summary>
''' Owned by one preview control, whose reference is kept for defaults, zoom clamping and
''' invalidation. The ExpandableObjectConverter lets a property grid expand an instance into its
''' individual settings.
''' </summary>
<TypeConverter(GetType(ExpandableObjectConverter))> _
Public Class PreviewSettings
    Inherits Infragistics.Shared.SubObjectBase
    ''' <summary>
    ''' The owning control must not be Nothing: it is dereferenced here, and later members such as
    ''' the ShouldSerialize and Reset methods call it without checking. Seeding the four fields from
    ''' the control's defaults makes their ShouldSerialize methods return False for a freshly built
    ''' instance.
    ''' </summary>
    Friend Sub New(ByVal previewControl As UltraPrintPreviewControlBase)
        Me.control = previewControl
        Me._zoom = previewControl.DefaultZoom
        Me._zoomMode = previewControl.DefaultZoomMode
        Me._acceptsFocus = previewControl.DefaultAcceptsFocus
        Me._pageNumberDisplayStyle = previewControl.DefaultPageNumberDisplayStyle
    End Sub

#Region " Constants "

    ''' <summary>
    ''' Zero is both the default and the smallest value the Columns and Rows setters accept.
    ''' ShouldSerialize and Reset use these same constants, so changing one shifts the default, the
    ''' lower bound and the serialization test together.
    ''' </summary>
    Private Const ColumnCountDefault As Integer = 0
    Private Const RowCountDefault As Integer = 0
    Private Const MousePanningDefault As MousePanning = Infragistics.Win.MousePanning.Default

#End Region

#Region " Members "

    ''' <summary>
    ''' Each holder stays Nothing until its appearance property is first read or assigned. The
    ''' HasXxx properties test for Nothing so they can answer without forcing a holder into
    ''' existence.
    ''' </summary>
    Private appearanceHolder As AppearanceHolder
    Private pageAppearanceHolder As AppearanceHolder
    Private pageNumberAppearanceHolder As AppearanceHolder
    Private currentPageAppearanceHolder As AppearanceHolder
    Private currentPageNumberAppearanceHolder As AppearanceHolder
    Private _borderStyle As UIElementBorderStyle = UIElementBorderStyle.Default
    Private _columns As Integer = ColumnCountDefault
    Private _rows As Integer = RowCountDefault
    Private _mousePanning As MousePanning = MousePanningDefault
    Private _showVerticalScrollBar As ScrollBarDisplayStyle = ScrollBarDisplayStyle.Automatic
    Private _showHorizontalScrollBar As ScrollBarDisplayStyle = ScrollBarDisplayStyle.Automatic
    Private _scrollMode As ScrollMode = Infragistics.Win.UltraWinScrollBar.ScrollMode.Default
    Private _scrollTipStyle As ScrollTipStyle = Infragistics.Win.UltraWinScrollBar.ScrollTipStyle.Default
    ''' <summary>
    ''' These four have no initializer because the constructor copies them from the owning control's
    ''' defaults.
    ''' </summary>
    Private _pageNumberDisplayStyle As PageNumberDisplayStyle
    Private _scrollBarLook As ScrollBarLook
    Private _zoomMode As ZoomMode
    Private _zoom As Double
    Private _acceptsFocus As Boolean
    ''' <summary>
    ''' Owning control, set once in the constructor and never replaced.
    ''' </summary>
    Private control As UltraPrintPreviewControlBase
#End Region

#Region " ZoomMode "

    <LocalizedDescription("LD_PreviewSettings_P_ZoomMode"), LocalizedCategory("LC_Behavior")> _
    Public Property ZoomMode() As ZoomMode
        Get
            Return Me._zoomMode
        End Get
        Set(ByVal value As ZoomMode)
            ' The equality test runs before validation, so reassigning the current mode returns
            ' without validating or raising a notification.
            If Me._zoomMode = value Then
                Return
            End If

            ' Validation runs before the field is written, so if it throws, the old mode stays and
            ' no notification is raised.
            Infragistics.Win.Misc.Utilities.VerifyIsValidEnum(GetType(ZoomMode), value)

            Me._zoomMode = value
            Me.NotifyPropChange(UltraPrintPreviewControlPropertyIds.ZoomMode)
        End Set
    End Property

    ''' <summary>
    ''' Compares against the control's default rather than a constant, so the designer writes
    ''' ZoomMode only when it differs from what the control would supply anyway.
    ''' </summary>
    Protected Overridable Function ShouldSerializeZoomMode() As Boolean
        Return Me._zoomMode <> Me.control.DefaultZoomMode
    End Function

    ''' <summary>
    ''' This goes through the setter, so a ZoomMode notification is raised when the value changes,
    ''' as with ResetZoom, ResetAcceptsFocus and ResetPageNumberDisplayStyle.
    ''' </summary>
    Public Overridable Sub ResetZoomMode()
        Me.ZoomMode = Me.control.DefaultZoomMode
    End Sub

#End Region ' ZoomMode

#Region " Zoom "

    <LocalizedDescription("LD_PreviewSettings_P_Zoom"), LocalizedCategory("LC_Appearance")> _
    Public Property Zoom() As Double
        Get
            ' The stored value goes through the control's clamp on every read, so callers never
            ' see a zoom outside its range. This includes the unclamped default copied in the
            ' constructor.
            Return Me.control.EnsureZoomIsInRange(Me._zoom)
        End Get
        Set(ByVal value As Double)

            ' Equality is tested on the raw incoming value before any clamping, so only an exact
            ' repeat of the stored value is skipped.
            If Me._zoom = value Then
                Return
            End If

            Me._zoom = value

            ' Clamp only when an owner is present; after a set with an owner, the field itself
            ' holds an in-range value.
            If Not (Me.control Is Nothing) Then
                Me._zoom = Me.control.EnsureZoomIsInRange(Me._zoom)
            End If

            Me.NotifyPropChange(UltraPrintPreviewControlPropertyIds.Zoom)

        End Set
    End Property

    ''' <summary>
    ''' Reads through the clamping getter, so the comparison is between the in-range zoom and the
    ''' control's raw default.
    ''' </summary>
    Protected Overridable Function ShouldSerializeZoom() As Boolean
        Return Me.Zoom <> Me.control.DefaultZoom
    End Function

    Public Overridable Sub ResetZoom()
        ' Because the setter is used, the default is clamped like any other assigned value.
        Me.Zoom = Me.control.DefaultZoom
    End Sub

#End Region

#Region " Columns "

    <DefaultValue(ColumnCountDefault), LocalizedCategory("LC_Layout"), LocalizedDescription("LD_PreviewSettings_P_Columns")> _
    Public Property Columns() As Integer
        Get
            Return Me._columns
        End Get
        Set(ByVal value As Integer)
            ' Equality check first, so assigning the current count neither validates nor notifies.
            If Me._columns = value Then
                Return
            End If

            ' Negative counts are rejected before the field changes. For example, -1 throws
            ' ArgumentOutOfRangeException with the message "The 'Columns' property must be at
            ' least '0'." and the old count stays.
            If value < ColumnCountDefault Then
                Throw New System.ArgumentOutOfRangeException("value", value, String.Format("The '{0}' property must be at least '{1}'.", New Object() {"Columns", ColumnCountDefault}))
            End If

            Me._columns = value
            Me.NotifyPropChange(UltraPrintPreviewControlPropertyIds.Columns)
        End Set
    End Property

#End Region ' Columns

#Region " Rows "

    <DefaultValue(RowCountDefault), LocalizedCategory("LC_Layout"), LocalizedDescription("LD_PreviewSettings_P_Rows")> _
    Public Property Rows() As Integer
        Get
            Return Me._rows
        End Get
        Set(ByVal value As Integer)
            ' Same rules as Columns: an unchanged value is ignored and zero is the lowest accepted
            ' count.
            If Me._rows = value Then
                Return
            End If

            If value < RowCountDefault Then
                ' For example, -3 throws with the message "The 'Rows' property must be at least
                ' '0'." and leaves the old count in place.
                Throw New System.ArgumentOutOfRangeException("value", value, String.Format("The '{0}' property must be at least '{1}'.", New Object() {"Rows", RowCountDefault}))
            End If

            Me._rows = value
            Me.NotifyPropChange(UltraPrintPreviewControlPropertyIds.Rows)
        End Set
    End Property

#End Region ' Rows

#Region " PageNumberDisplayStyle "

    <LocalizedDescription("LD_PreviewSettings_P_PageNumberDisplayStyle"), LocalizedCategory("LC_Appearance")> _
    Public Property PageNumberDisplayStyle() As PageNumberDisplayStyle
        Get
            Return Me._pageNumberDisplayStyle
        End Get
        Set(ByVal value As PageNumberDisplayStyle)
            If Me._pageNumberDisplayStyle = value Then
                Return
            End If

            ' Like the other enum setters, an invalid value is rejected before the field is
            ' written.
            Infragistics.Win.Misc.Utilities.VerifyIsValidEnum(GetType(PageNumberDisplayStyle), value)

            Me._pageNumberDisplayStyle = value
            Me.NotifyPropChange(UltraPrintPreviewControlPropertyIds.PageNumberDisplayStyle)
        End Set
    End Property

    ''' <summary>
    ''' The control supplies this default, so serialization is decided here instead of by a
    ''' DefaultValue attribute.
    ''' </summary>
    Protected Overridable Function ShouldSerializePageNumberDisplayStyle() As Boolean
        Return Me.PageNumberDisplayStyle <> Me.control.DefaultPageNumberDisplayStyle
    End Function

    Public Overridable Sub ResetPageNumberDisplayStyle()
        Me.PageNumberDisplayStyle = Me.control.DefaultPageNumberDisplayStyle
    End Sub

#End Region

#Region " BorderStyle "

    ''' <summary>
    ''' Its default is a constant given in DefaultValue, so the designer can decide serialization
    ''' from the attribute and no ShouldSerialize method is needed. The same holds for the scroll
    ''' bar, scroll mode, scroll tip and mouse panning properties.
    ''' </summary>
    <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_PreviewSettings_P_BorderStyle"), DefaultValue(UIElementBorderStyle.Default)> _
    Public Property BorderStyle() As UIElementBorderStyle
        Get
            Return Me._borderStyle
        End Get
        Set(ByVal value As UIElementBorderStyle)
            If value = Me._borderStyle Then
                Return
            End If

            Infragistics.Win.Misc.Utilities.VerifyIsValidEnum(GetType(UIElementBorderStyle), value)

            Me._borderStyle = value
            Me.NotifyPropChange(UltraPrintPreviewControlPropertyIds.BorderStyle)
        End Set
    End Property

#End Region ' BorderStyle

#Region " ScrollBarLook "

    ''' <summary>
    ''' Content visibility makes the designer serialize the look's own properties rather than assign
    ''' a new object, which fits a read-only property.
    ''' </summary>
    <LocalizedDescription("LD_PreviewSettings_P_ScrollBarLook"), LocalizedCategory("LC_Appearance"), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
    Public ReadOnly Property ScrollBarLook() As ScrollBarLook
        Get
            ' Created on first read and recreated if a previous instance was disposed. Each new
            ' instance is hooked to the sub-object handler, so its changes come back through
            ' OnSubObjectPropChanged as ScrollBarLook notifications.
            If Me._scrollBarLook Is Nothing OrElse Me._scrollBarLook.Disposed Then
                ' The private subclass differs from ScrollBarLook only in its ToString.
                Me._scrollBarLook = New PreviewScrollBarLook
                AddHandler Me._scrollBarLook.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            Return Me._scrollBarLook
        End Get
    End Property

    ''' <summary>
    ''' Tests the field, not the property, so asking whether to serialize never creates the look.
    ''' </summary>
    Protected Function ShouldSerializeScrollBarLook() As Boolean
        Return Not (Me._scrollBarLook Is Nothing) AndAlso Me._scrollBarLook.ShouldSerialize()
    End Function

    <EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public Sub ResetScrollBarLook()
        ' Resets the existing look in place instead of discarding it, so references handed out
        ' earlier and the hooked handler stay in use. A look that was never created stays
        ' uncreated.
        If Not (Me._scrollBarLook Is Nothing) Then
            Me._scrollBarLook.Reset()
        End If
    End Sub

#End Region ' ScrollBarLook

#Region " ShowHorizontalScrollBar "

    <LocalizedDescription("LD_PreviewSettings_P_ShowHorizontalScrollBar"), LocalizedCategory("LC_Appearance"), DefaultValue(ScrollBarDisplayStyle.Automatic)> _
    Public Property ShowHorizontalScrollBar() As ScrollBarDisplayStyle
        Get
            Return Me._showHorizontalScrollBar
        End Get
        Set(ByVal value As ScrollBarDisplayStyle)
            If Me._showHorizontalScrollBar = value Then
                Return
            End If

            ' Validated only after the equality test, as in every enum setter here.
            Infragistics.Win.Misc.Utilities.VerifyIsValidEnum(GetType(ScrollBarDisplayStyle), value)

            Me._showHorizontalScrollBar = value
            Me.NotifyPropChange(UltraPrintPreviewControlPropertyIds.ShowHorizontalScrollBar)
        End Set
    End Property

#End Region ' ShowHorizontalScrollBar

#Region " ShowVerticalScrollBar "

    <LocalizedDescription("LD_PreviewSettings_P_ShowVerticalScrollBar"), LocalizedCategory("LC_Appearance"), DefaultValue(ScrollBarDisplayStyle.Automatic)> _
    Public Property ShowVerticalScrollBar() As ScrollBarDisplayStyle
        Get
            Return Me._showVerticalScrollBar
        End Get
        Set(ByVal value As ScrollBarDisplayStyle)
            If Me._showVerticalScrollBar = value Then
                Return
            End If

            ' Same rules as ShowHorizontalScrollBar; the two settings are stored and notified
            ' independently.
            Infragistics.Win.Misc.Utilities.VerifyIsValidEnum(GetType(ScrollBarDisplayStyle), value)

            Me._showVerticalScrollBar = value
            Me.NotifyPropChange(UltraPrintPreviewControlPropertyIds.ShowVerticalScrollBar)
        End Set
    End Property

#End Region ' ShowVerticalScrollBar

#Region " Appearance "

    <LocalizedDescription("LD_PreviewSettings_P_Appearance"), LocalizedCategory("LC_Appearance"), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public Property Appearance() As AppearanceBase
        Get
            ' Returns the existing holder's appearance, otherwise creates the holder first.
            ' Reading this property therefore allocates a holder, which is why HasAppearance and
            ' ShouldSerializeAppearance test the field instead.
            If Not (Me.appearanceHolder Is Nothing) Then
                Return Me.appearanceHolder.Appearance
            End If

            ' Passed ByRef so the helper stores the new holder straight into this field.
            Me.CreateAppearanceHolder(Me.appearanceHolder)

            Return Me.appearanceHolder.Appearance
        End Get
        Set(ByVal value As AppearanceBase)
            ' The notification is raised even when SetAppearanceHolder skipped the assignment
            ' because the same appearance instance was already held.
            Me.SetAppearanceHolder(Me.appearanceHolder, value)
            Me.NotifyPropChange(UltraPrintPreviewControlPropertyIds.Appearance)
        End Set
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Public ReadOnly Property HasAppearance() As Boolean
        Get
            ' False when no holder exists or the holder holds no appearance; it never creates a
            ' holder.
            Return (Not (Me.appearanceHolder Is Nothing) AndAlso Me.appearanceHolder.HasAppearance())
        End Get
    End Property

    Protected Function ShouldSerializeAppearance() As Boolean
        Return Not (Me.appearanceHolder Is Nothing) AndAlso Me.appearanceHolder.ShouldSerialize()
    End Function

    Public Sub ResetAppearance()
        ' Does nothing and raises nothing when no appearance is held, so resetting an untouched
        ' setting neither allocates a holder nor notifies.
        If Me.HasAppearance Then
            ' Elements are invalidated, the holder is cleared, and then the Appearance
            ' notification is raised, in that order.
            Me.control.InvalidateElements()
            Me.appearanceHolder.Reset()
            Me.NotifyPropChange(UltraPrintPreviewControlPropertyIds.Appearance)
        End If
    End Sub

#End Region ' Appearance

#Region " PageAppearance "

    <LocalizedDescription("LD_PreviewSettings_P_PageAppearance"), LocalizedCategory("LC_Appearance"), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public Property PageAppearance() As AppearanceBase
        Get
            ' Same lazy-holder pattern as Appearance, using its own holder field so the page look
            ' is set independently of the control's background.
            If Not (Me.pageAppearanceHolder Is Nothing) Then
                Return Me.pageAppearanceHolder.Appearance
            End If

            Me.CreateAppearanceHolder(Me.pageAppearanceHolder)

            Return Me.pageAppearanceHolder.Appearance
        End Get
        Set(ByVal value As AppearanceBase)
            ' Notifies under the PageAppearance id; changes made later inside the appearance
            ' object arrive through OnSubObjectPropChanged under the same id.
            Me.SetAppearanceHolder(Me.pageAppearanceHolder, value)
            Me.NotifyPropChange(UltraPrintPreviewControlPropertyIds.PageAppearance)
        End Set
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Public ReadOnly Property HasPageAppearance() As Boolean
        Get
            Return Not (Me.pageAppearanceHolder Is Nothing) AndAlso Me.pageAppearanceHolder.HasAppearance()
        End Get
    End Property

    Protected Function ShouldSerializePageAppearance() As Boolean
        Return Not (Me.pageAppearanceHolder Is Nothing) AndAlso Me.pageAppearanceHolder.ShouldSerialize()
    End Function

    Public Sub ResetPageAppearance()
        ' Like ResetAppearance, a holder that holds nothing is left alone and no notification is
        ' raised.
        If Me.HasPageAppearance Then
            Me.control.InvalidateElements()
            Me.pageAppearanceHolder.Reset()
            Me.NotifyPropChange(UltraPrintPreviewControlPropertyIds.PageAppearance)
        End If
    End Sub

#End Region ' PageAppearance

#Region " PageNumberAppearance "

    <LocalizedDescription("LD_PreviewSettings_P_PageNumberAppearance"), LocalizedCategory("LC_Appearance"), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public Property PageNumberAppearance() As AppearanceBase
        Get
            ' Lazily created holder for page numbers, kept separate from the page holder so both
            ' can be set without affecting each other.
            If Not (Me.pageNumberAppearanceHolder Is Nothing) Then
                Return Me.pageNumberAppearanceHolder.Appearance
            End If

            Me.CreateAppearanceHolder(Me.pageNumberAppearanceHolder)

            Return Me.pageNumberAppearanceHolder.Appearance
        End Get
        Set(ByVal value As AppearanceBase)
            Me.SetAppearanceHolder(Me.pageNumberAppearanceHolder, value)
            Me.NotifyPropChange(UltraPrintPreviewControlPropertyIds.PageNumberAppearance)
        End Set
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Public ReadOnly Property HasPageNumberAppearance() As Boolean
        Get
            Return Not (Me.pageNumberAppearanceHolder Is Nothing) AndAlso Me.pageNumberAppearanceHolder.HasAppearance()
        End Get
    End Property

    Protected Function ShouldSerializePageNumberAppearance() As Boolean
        Return Not (Me.pageNumberAppearanceHolder Is Nothing) AndAlso Me.pageNumberAppearanceHolder.ShouldSerialize()
    End Function

    Public Sub ResetPageNumberAppearance()
        ' Skips the reset entirely when no page number appearance is held.
        If Me.HasPageNumberAppearance Then
            Me.control.InvalidateElements()
            Me.pageNumberAppearanceHolder.Reset()
            Me.NotifyPropChange(UltraPrintPreviewControlPropertyIds.PageNumberAppearance)
        End If
    End Sub

#End Region ' PageNumberAppearance

#Region " CurrentPageAppearance "

    <LocalizedDescription("LD_PreviewSettings_P_CurrentPageAppearance"), LocalizedCategory("LC_Appearance"), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public Property CurrentPageAppearance() As AppearanceBase
        Get
            ' Lazily created holder for the current page. OnSubObjectPropChanged checks it after
            ' the three holders above, but each holder owns distinct appearance objects unless a
            ' caller assigns the same one to several.
            If Not (Me.currentPageAppearanceHolder Is Nothing) Then
                Return Me.currentPageAppearanceHolder.Appearance
            End If

            Me.CreateAppearanceHolder(Me.currentPageAppearanceHolder)

            Return Me.currentPageAppearanceHolder.Appearance
        End Get
        Set(ByVal value As AppearanceBase)
            Me.SetAppearanceHolder(Me.currentPageAppearanceHolder, value)
            Me.NotifyPropChange(UltraPrintPreviewControlPropertyIds.CurrentPageAppearance)
        End Set
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Public ReadOnly Property HasCurrentPageAppearance() As Boolean
        Get
            Return Not (Me.currentPageAppearanceHolder Is Nothing) AndAlso Me.currentPageAppearanceHolder.HasAppearance()
        End Get
    End Property

    Protected Function ShouldSerializeCurrentPageAppearance() As Boolean
        Return Not (Me.currentPageAppearanceHolder Is Nothing) AndAlso Me.currentPageAppearanceHolder.ShouldSerialize()
    End Function

    Public Sub ResetCurrentPageAppearance()
        ' Invalidation and notification happen only when an appearance is actually held.
        If Me.HasCurrentPageAppearance Then
            Me.control.InvalidateElements()
            Me.currentPageAppearanceHolder.Reset()
            Me.NotifyPropChange(UltraPrintPreviewControlPropertyIds.CurrentPageAppearance)
        End If
    End Sub

#End Region  'CurrentPageAppearance

#Region " CurrentPageNumberAppearance "

    <LocalizedDescription("LD_PreviewSettings_P_CurrentPageNumberAppearance"), LocalizedCategory("LC_Appearance"), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public Property CurrentPageNumberAppearance() As AppearanceBase
        Get
            ' Last of the five holders checked in OnSubObjectPropChanged before the scroll bar
            ' look.
            If Not (Me.currentPageNumberAppearanceHolder Is Nothing) Then
                Return Me.currentPageNumberAppearanceHolder.Appearance
            End If

            Me.CreateAppearanceHolder(Me.currentPageNumberAppearanceHolder)

            Return Me.currentPageNumberAppearanceHolder.Appearance
        End Get
        Set(ByVal value As AppearanceBase)
            Me.SetAppearanceHolder(Me.currentPageNumberAppearanceHolder, value)
            Me.NotifyPropChange(UltraPrintPreviewControlPropertyIds.CurrentPageNumberAppearance)
        End Set
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Public ReadOnly Property HasCurrentPageNumberAppearance() As Boolean
        Get
            Return Not (Me.currentPageNumberAppearanceHolder Is Nothing) AndAlso Me.currentPageNumberAppearanceHolder.HasAppearance()
        End Get
    End Property

    Protected Function ShouldSerializeCurrentPageNumberAppearance() As Boolean
        Return Not (Me.currentPageNumberAppearanceHolder Is Nothing) AndAlso Me.currentPageNumberAppearanceHolder.ShouldSerialize()
    End Function

    Public Sub ResetCurrentPageNumberAppearance()
        ' Reset is skipped when nothing is held, so no holder is created here.
        If Me.HasCurrentPageNumberAppearance Then
            Me.control.InvalidateElements()
            Me.currentPageNumberAppearanceHolder.Reset()
            Me.NotifyPropChange(UltraPrintPreviewControlPropertyIds.CurrentPageNumberAppearance)
        End If
    End Sub

#End Region 'CurrentPageNumberAppearance

#Region " AcceptsFocus "

    <LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_PreviewSettings_P_AcceptsFocus")> _
    Public Property AcceptsFocus() As Boolean
        Get
            Return Me._acceptsFocus
        End Get
        Set(ByVal value As Boolean)
            ' An unchanged value returns early, so toggling to the same state raises no
            ' AcceptsFocus notification.
            If Me._acceptsFocus = value Then
                Return
            End If

            Me._acceptsFocus = value
            Me.NotifyPropChange(UltraPrintPreviewControlPropertyIds.AcceptsFocus)
        End Set
    End Property

    ''' <summary>
    ''' The default comes from the control, so this method replaces a DefaultValue attribute for the
    ''' designer.
    ''' </summary>
    Protected Overridable Function ShouldSerializeAcceptsFocus() As Boolean
        Return Me.AcceptsFocus <> Me.control.DefaultAcceptsFocus
    End Function

    Public Overridable Sub ResetAcceptsFocus()
        Me.AcceptsFocus = Me.control.DefaultAcceptsFocus
    End Sub

#End Region ' AcceptsFocus

#Region " ScrollMode "

    <LocalizedDescription("LD_PreviewSettings_P_ScrollMode"), LocalizedCategory("LC_Behavior"), DefaultValue(Infragistics.Win.UltraWinScrollBar.ScrollMode.Default)> _
    Public Property ScrollMode() As ScrollMode
        Get
            Return Me._scrollMode
        End Get
        Set(ByVal value As ScrollMode)
            ' Equality test first, then validation, then store and notify, the same order as every
            ' other enum setter here.
            If Me._scrollMode = value Then
                Return
            End If

            Infragistics.Win.Misc.Utilities.VerifyIsValidEnum(GetType(ScrollMode), value)

            Me._scrollMode = value
            Me.NotifyPropChange(UltraPrintPreviewControlPropertyIds.ScrollMode)
        End Set
    End Property

#End Region ' ScrollMode

#Region " ScrollTipStyle "

    <LocalizedDescription("LD_PreviewSettings_P_ScrollTipStyle"), LocalizedCategory("LC_Behavior"), DefaultValue(Infragistics.Win.UltraWinScrollBar.ScrollTipStyle.Default)> _
    Public Property ScrollTipStyle() As ScrollTipStyle
        Get
            ' Reads the field without the Me prefix; it is the same field the setter writes.
            Return _scrollTipStyle
        End Get
        Set(ByVal value As ScrollTipStyle)
            If Me._scrollTipStyle = value Then
                Return
            End If

            Infragistics.Win.Misc.Utilities.VerifyIsValidEnum(GetType(ScrollTipStyle), value)

            Me._scrollTipStyle = value
            Me.NotifyPropChange(UltraPrintPreviewControlPropertyIds.ScrollTipStyle)
        End Set
    End Property

#End Region ' ScrollTipStyle

#Region " MousePanning "

    <LocalizedDescription("LD_PreviewSettings_P_MousePanning"), LocalizedCategory("LC_Behavior"), DefaultValue(Infragistics.Win.MousePanning.Default)> _
    Public Property MousePanning() As MousePanning
        Get
            Return Me._mousePanning
        End Get
        Set(ByVal value As MousePanning)
            ' Assigning the current panning value returns before validation.
            If value = Me._mousePanning Then
                Return
            End If

            Infragistics.Win.Misc.Utilities.VerifyIsValidEnum(GetType(MousePanning), value)

            Me._mousePanning = value
            Me.NotifyPropChange(UltraPrintPreviewControlPropertyIds.MousePanning)
        End Set
    End Property

#End Region ' MousePanning

#Region " Base Class Overrides "

    ''' <summary>
    ''' Creates a holder only when the referenced field is still Nothing and hooks it to the
    ''' sub-object handler. ByRef lets this one helper fill any of the five holder fields.
    ''' </summary>
    Private Sub CreateAppearanceHolder(ByRef appearanceHolder As AppearanceHolder)
        If appearanceHolder Is Nothing Then
            appearanceHolder = New AppearanceHolder
            AddHandler appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
        End If
    End Sub

    Private Sub SetAppearanceHolder(ByRef appearanceHolder As AppearanceHolder, ByVal value As AppearanceBase)
        ' Assigns unless the holder already holds exactly this instance. Traced: no holder, so it
        ' is created and assigned; a holder with no appearance is assigned; a holder holding A
        ' given A is skipped; a holder holding A given B or Nothing is assigned.
        If appearanceHolder Is Nothing OrElse Not appearanceHolder.HasAppearance() OrElse Not value Is appearanceHolder.Appearance Then
            If appearanceHolder Is Nothing Then
                Me.CreateAppearanceHolder(appearanceHolder)
            End If

            appearanceHolder.Appearance = value
        End If

    End Sub

    ''' <summary>
    ''' Unhooks the handler before Reset so that any change the reset raises does not reach this
    ''' object during teardown. Through ByRef it then clears the caller's field.
    ''' </summary>
    Private Sub DisposeAppearanceHolder(ByRef appearanceHolder As AppearanceHolder)
        If Not (appearanceHolder Is Nothing) Then
            RemoveHandler appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            appearanceHolder.Reset()

            appearanceHolder = Nothing
        End If

    End Sub

    ''' <summary>
    ''' The holders are only reset and released, while the scroll bar look is disposed outright;
    ''' each is unhooked before release. The base OnDispose runs last, after every sub-object is
    ''' detached.
    ''' </summary>
    Protected Overrides Sub OnDispose()

        Me.DisposeAppearanceHolder(Me.appearanceHolder)
        Me.DisposeAppearanceHolder(Me.pageAppearanceHolder)
        Me.DisposeAppearanceHolder(Me.pageNumberAppearanceHolder)
        Me.DisposeAppearanceHolder(Me.currentPageAppearanceHolder)
        Me.DisposeAppearanceHolder(Me.currentPageNumberAppearanceHolder)

        If Not Me._scrollBarLook Is Nothing Then
            RemoveHandler Me._scrollBarLook.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            Me._scrollBarLook.Dispose()
            Me._scrollBarLook = Nothing
        End If

        MyBase.OnDispose()
    End Sub

    ''' <summary>
    ''' Maps a change from a hooked sub-object to the id of the property that owns it by comparing
    ''' the source with each holder's root appearance in turn, and the first match wins. The HasXxx
    ''' test in each branch keeps a holder that is Nothing from being dereferenced. Appearance
    ''' changes also invalidate the control's elements, a scroll bar look change does not, and
    ''' anything unmatched goes to the base class.
    ''' </summary>
    Protected Overrides Sub OnSubObjectPropChanged(ByVal propChangeInfo As PropChangeInfo)
        If Me.HasAppearance AndAlso (Me.appearanceHolder.RootAppearance Is propChangeInfo.Source) Then
            Me.control.InvalidateElements()
            Me.NotifyPropChange(UltraPrintPreviewControlPropertyIds.Appearance, propChangeInfo)
        ElseIf Me.HasPageAppearance AndAlso (Me.pageAppearanceHolder.RootAppearance Is propChangeInfo.Source) Then
            Me.control.InvalidateElements()
            Me.NotifyPropChange(UltraPrintPreviewControlPropertyIds.PageAppearance, propChangeInfo)
        ElseIf Me.HasPageNumberAppearance AndAlso (Me.pageNumberAppearanceHolder.RootAppearance Is propChangeInfo.Source) Then
            Me.control.InvalidateElements()
            Me.NotifyPropChange(UltraPrintPreviewControlPropertyIds.PageNumberAppearance, propChangeInfo)
        ElseIf Me.HasCurrentPageAppearance AndAlso (Me.currentPageAppearanceHolder.RootAppearance Is propChangeInfo.Source) Then
            Me.control.InvalidateElements()
            Me.NotifyPropChange(UltraPrintPreviewControlPropertyIds.CurrentPageAppearance, propChangeInfo)
        ElseIf Me.HasCurrentPageNumberAppearance AndAlso (Me.currentPageNumberAppearanceHolder.RootAppearance Is propChangeInfo.Source) Then
            Me.control.InvalidateElements()

            Me.NotifyPropChange(UltraPrintPreviewControlPropertyIds.CurrentPageNumberAppearance, propChangeInfo)
        ElseIf Me._scrollBarLook Is propChangeInfo.Source Then
            ' The original change info is passed along so listeners can see which property of the
            ' look changed.
            Me.NotifyPropChange(UltraPrintPreviewControlPropertyIds.ScrollBarLook, propChangeInfo)
        Else
            MyBase.OnSubObjectPropChanged(propChangeInfo)
        End If
    End Sub

#End Region ' Base Class Overrides

#Region " Internal Methods "

    ''' <summary>
    ''' True as soon as any setting differs from its default, with OrElse stopping at the first hit.
    ''' Settings with a DefaultValue attribute are compared field by field against the same
    ''' constants, and the rest reuse their ShouldSerialize methods. None of those checks creates a
    ''' lazily built holder or look.
    ''' </summary>
    Friend Function ShouldSerialize() As Boolean
        Return Me._borderStyle <> UIElementBorderStyle.Default OrElse _
               Me._columns <> ColumnCountDefault OrElse _
               Me._rows <> RowCountDefault OrElse _
               Me._mousePanning <> MousePanningDefault OrElse _
               Me._showVerticalScrollBar <> ScrollBarDisplayStyle.Automatic OrElse _
               Me._showHorizontalScrollBar <> ScrollBarDisplayStyle.Automatic OrElse _
               Me._scrollMode <> Infragistics.Win.UltraWinScrollBar.ScrollMode.Default OrElse _
               Me._scrollTipStyle <> Infragistics.Win.UltraWinScrollBar.ScrollTipStyle.Default OrElse _
               Me.ShouldSerializePageNumberDisplayStyle() OrElse _
               Me.ShouldSerializeZoomMode() OrElse _
               Me.ShouldSerializeAcceptsFocus() OrElse _
               Me.ShouldSerializeTag() OrElse _
               Me.ShouldSerializeZoom() OrElse _
               Me.ShouldSerializeAppearance() OrElse _
               Me.ShouldSerializePageAppearance() OrElse _
               Me.ShouldSerializePageNumberAppearance() OrElse _
               Me.ShouldSerializeCurrentPageAppearance() OrElse _
               Me.ShouldSerializeCurrentPageNumberAppearance() OrElse _
               Me.ShouldSerializeScrollBarLook
    End Function

    ''' <summary>
    ''' The first eleven settings go through their Reset methods, which notify when something
    ''' changes. The last eight are written straight to their fields, so restoring those raises no
    ''' notification. Appearance resets skip holders that hold nothing.
    ''' </summary>
    Friend Sub Reset()
        Me.ResetAppearance()
        Me.ResetPageAppearance()
        Me.ResetPageNumberAppearance()
        Me.ResetScrollBarLook()
        Me.ResetTag()
        Me.ResetZoom()
        Me.ResetZoomMode()
        Me.ResetAcceptsFocus()
        Me.ResetPageNumberDisplayStyle()
        Me.ResetCurrentPageAppearance()
        Me.ResetCurrentPageNumberAppearance()
        Me._borderStyle = UIElementBorderStyle.Default
        Me._columns = ColumnCountDefault
        Me._rows = RowCountDefault
        Me._mousePanning = MousePanningDefault
        Me._showVerticalScrollBar = ScrollBarDisplayStyle.Automatic
        Me._showHorizontalScrollBar = ScrollBarDisplayStyle.Automatic
        Me._scrollMode = Infragistics.Win.UltraWinScrollBar.ScrollMode.Default
        Me._scrollTipStyle = Infragistics.Win.UltraWinScrollBar.ScrollTipStyle.Default
    End Sub

#End Region ' Internal Methods

#Region " Public Methods "

    ''' <summary>
    ''' Returns an empty string so a property grid shows no summary text beside the expandable node.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return String.Empty
    End Function

#End Region ' Public Methods

#Region "PreviewScrollBarLook"

    ''' <summary>
    ''' Exists only to give the scroll bar look the same empty ToString; because it is private,
    ''' callers only ever see it as a ScrollBarLook.
    ''' </summary>
    <TypeConverter(GetType(ExpandableObjectConverter))> _
    Private Class PreviewScrollBarLook
        Inherits ScrollBarLook

        Public Overrides Function ToString() As String
            Return String.Empty
        End Function

    End Class

#End Region

End Class

#End Region ' PreviewSettings Class

End Namespace
