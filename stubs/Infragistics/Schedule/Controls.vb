' Stand-in for the control vendor's schedule control bases (UltraMonthViewMultiBase, UltraMonthViewSingleBase) and
' the calendar combo (UltraCalendarCombo and its drop down control), which are not in the code base. Written from
' their callers and subclasses in UltraWinSchedule; only the members they use.
Imports System.ComponentModel
Imports Infragistics.Shared

Namespace Infragistics.Win.UltraWinSchedule

    Partial Public MustInherit Class UltraMonthViewMultiBase
        Inherits UltraScheduleControlBase

        Protected Sub New()
            MyBase.New()
        End Sub

#Region "Hooks of the derived calendars"

        ''' <summary>Listens to the calendar info's changes (CalendarInfoChanged), as the single month base does.</summary>
        Protected Overrides Sub OnCalendarInfoAttach(ByVal newInfo As UltraCalendarInfo, ByVal oldInfo As UltraCalendarInfo)
            If oldInfo IsNot Nothing Then RemoveHandler oldInfo.CalendarInfoChanged, AddressOf Me.CalendarInfoChanged
            If newInfo IsNot Nothing Then AddHandler newInfo.CalendarInfoChanged, AddressOf Me.CalendarInfoChanged
            MyBase.OnCalendarInfoAttach(newInfo, oldInfo)
        End Sub

        ''' <summary>Listens to the calendar look's changes (CalendarLookChanged).</summary>
        Protected Overrides Sub OnCalendarLookAttach(ByVal newLook As UltraCalendarLook, ByVal oldLook As UltraCalendarLook)
            If oldLook IsNot Nothing Then RemoveHandler oldLook.CalendarLookChanged, AddressOf Me.CalendarLookChanged
            If newLook IsNot Nothing Then AddHandler newLook.CalendarLookChanged, AddressOf Me.CalendarLookChanged
            MyBase.OnCalendarLookAttach(newLook, oldLook)
        End Sub

        ''' <summary>Called when the calendar info changes: the calendar's days are laid out again.</summary>
        Protected Overridable Sub CalendarInfoChanged(ByVal sender As Object, ByVal e As CalendarInfoChangedEventArgs)
            Me.DirtyCalendarElements()
        End Sub

        Protected Overridable Sub CalendarLookChanged(ByVal sender As Object, ByVal e As CalendarLookChangedEventArgs)
            Me.DirtyCalendarElements()
        End Sub

        Protected Overridable Function ShouldCalendarReceiveFocus() As Boolean
            Return Me.CanFocus
        End Function

        ''' <summary>Called when a measure of the calendar (fonts, sizes, month dimensions) changed.</summary>
        Protected Overridable Sub MetricsChanged()
            Me._metricsVersion += 1
            Me.AdjustSizeIfPossible()
            Me.DirtyCalendarElements()
        End Sub

        Protected Overridable Sub AdjustSizeIfPossible()
        End Sub

        Protected Overridable Sub InvalidateCalendarControlUIElement()
            Me.Invalidate()
        End Sub

        Protected Overridable Sub DirtyCalendarElements()
            Dim element As ControlUIElementBase = Me.CalendarControlUIElement()
            If element IsNot Nothing Then element.DirtyChildElements()
            Me.InvalidateCalendarControlUIElement()
        End Sub

        Protected Overridable Function CalendarControlBorderStyleResolved() As UIElementBorderStyle
            Return UIElementBorderStyle.Solid
        End Function

        Protected Overridable Sub VerifyScrollButtonsEnabled()
        End Sub

        Protected Friend Overridable Function CalendarControlUIElement() As ControlUIElementBase
            Return Nothing
        End Function

        Protected Friend Overridable Sub ResolveCalendarAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
        End Sub

        Protected Friend Overridable Sub InitializeFontOverride(ByRef appearance As AppearanceData)
        End Sub

        Protected Overridable Sub OnBeforeDisplayDayToolTip(ByVal e As DayToolTipEventArgs)
        End Sub

        Protected Overridable Sub OnBeforeMonthScroll(ByVal e As BeforeMonthScrollEventArgs)
        End Sub

        Protected Overridable Sub OnAfterMonthScroll(ByVal e As EventArgs)
        End Sub

        Protected Overridable Sub OnVisibleMonthsChanged(ByVal e As EventArgs)
        End Sub

        Protected Overridable Sub OnBeforeDisplayMonthPopup(ByVal e As BeforeDisplayMonthPopupEventArgs)
        End Sub

        Protected Overridable Sub OnAfterDisplayMonthPopup(ByVal e As AfterDisplayMonthPopupEventArgs)
        End Sub

        Private _metricsVersion As Integer

        Friend ReadOnly Property MetricsVersion() As Integer
            Get
                Return Me._metricsVersion
            End Get
        End Property

#End Region

    End Class

    Partial Public MustInherit Class UltraMonthViewSingleBase
        Inherits UltraScheduleControlBase

        Protected Sub New()
            MyBase.New()
        End Sub

#Region "Members the single month view and the week view implement"

        Public MustOverride ReadOnly Property FirstVisibleDay() As Day
        Public MustOverride Property ScrollChangeLarge() As Integer
        Public MustOverride Function GetDayFromPoint(ByVal x As Integer, ByVal y As Integer) As Day
        Public MustOverride Function GetWeekFromPoint(ByVal x As Integer, ByVal y As Integer) As Week
        Public MustOverride Function GetAppointmentFromPoint(ByVal x As Integer, ByVal y As Integer) As Appointment
        Public MustOverride Function GetHolidayFromPoint(ByVal x As Integer, ByVal y As Integer) As Holiday
        Public MustOverride Function GetNoteFromPoint(ByVal x As Integer, ByVal y As Integer) As Note
        Public MustOverride Function GetDayOfWeekFromPoint(ByVal x As Integer, ByVal y As Integer) As DayOfWeek
        Protected MustOverride Sub InitializeScrollbar()
        Protected MustOverride Function GetUIElementFromAppointment(ByVal appointment As Appointment) As UIElement
        Protected MustOverride Function GetUIElementFromHoliday(ByVal holiday As Holiday) As UIElement
        Protected MustOverride Function GetUIElementFromNote(ByVal note As Note) As UIElement
        Protected MustOverride Function IsScrollDateWithinRange(ByVal [date] As DateTime, ByVal backward As Boolean) As Boolean
        Protected Friend MustOverride Function GetFirstVisibleDateInWeekFromDate(ByVal [date] As DateTime) As DateTime
        Protected MustOverride Function GetAppointmentTimeFromPoint(ByVal x As Integer, ByVal y As Integer) As UIElement
        Protected Friend MustOverride Function ScrollControl(ByVal numberOfWeeks As Integer, ByVal backward As Boolean, ByVal scrollEventType As ScrollEventType, ByVal fireEvents As Boolean) As Boolean
        Protected Friend MustOverride Sub ResolveDayAppearance(ByVal [date] As DateTime, ByRef appData As AppearanceData, ByRef requestedProps As AppearancePropFlags, ByVal owner As Owner)
        Protected Friend MustOverride Sub ResolveDayHeaderAppearance(ByVal [date] As DateTime, ByRef appData As AppearanceData, ByRef requestedProps As AppearancePropFlags)
        Protected Friend MustOverride Sub ResolveSelectedDayHeaderAppearance(ByVal [date] As DateTime, ByRef appData As AppearanceData, ByRef requestedProps As AppearancePropFlags)
        Protected Friend MustOverride Sub ResolveSelectedDayAppearance(ByVal [date] As DateTime, ByRef appData As AppearanceData, ByRef requestedProps As AppearancePropFlags)
        Protected MustOverride Sub DirtyControlChildElements(ByVal invalidate As Boolean)
        Protected MustOverride Sub OnScrollValueChanged(ByVal sender As Object, ByVal args As EventArgs)
        Protected MustOverride Sub OnInternalScroll(ByVal sender As Object, ByVal args As ScrollEventArgs)
        Protected Friend MustOverride Function IsKeyMapped(ByVal keyData As Keys) As Boolean

        ''' <summary>
        ''' Listens to the calendar info's changes (OnCalendarInfoChanged). A calendar info that replaces another is
        ''' laid out afresh: the view is told, as after a change of the days of the week, to work out its first visible
        ''' day again (from the new calendar's active day).
        ''' </summary>
        Protected Overrides Sub OnCalendarInfoAttach(ByVal newInfo As UltraCalendarInfo, ByVal oldInfo As UltraCalendarInfo)
            If oldInfo IsNot Nothing Then RemoveHandler oldInfo.CalendarInfoChanged, AddressOf Me.OnCalendarInfoChanged
            If newInfo IsNot Nothing Then AddHandler newInfo.CalendarInfoChanged, AddressOf Me.OnCalendarInfoChanged
            MyBase.OnCalendarInfoAttach(newInfo, oldInfo)
            If newInfo IsNot Nothing AndAlso oldInfo IsNot Nothing AndAlso Me.ControlUIElement IsNot Nothing Then
                Me.OnCalendarInfoChanged(newInfo, New CalendarInfoChangedEventArgs(New PropChangeInfo(newInfo, PropertyIds.DaysOfWeek, Nothing)))
            End If
            Me.DirtyControlChildElements(True)
        End Sub

        ''' <summary>Listens to the calendar look's changes (OnCalendarLookChanged).</summary>
        Protected Overrides Sub OnCalendarLookAttach(ByVal newLook As UltraCalendarLook, ByVal oldLook As UltraCalendarLook)
            If oldLook IsNot Nothing Then RemoveHandler oldLook.CalendarLookChanged, AddressOf Me.OnCalendarLookChanged
            If newLook IsNot Nothing Then AddHandler newLook.CalendarLookChanged, AddressOf Me.OnCalendarLookChanged
            MyBase.OnCalendarLookAttach(newLook, oldLook)
            Me.DirtyControlChildElements(True)
        End Sub

        ''' <summary>Repaints the view when its calendar look changes.</summary>
        Protected Overridable Sub OnCalendarLookChanged(ByVal sender As Object, ByVal args As CalendarLookChangedEventArgs)
            Me.DirtyControlChildElements(True)
        End Sub

        ''' <summary>Repaints the view when its calendar info changes.</summary>
        Protected Overridable Sub OnCalendarInfoChanged(ByVal sender As Object, ByVal args As CalendarInfoChangedEventArgs)
            Me.DirtyControlChildElements(True)
        End Sub

        ''' <summary>The header of a day of the week (the single month view draws one row of them).</summary>
        Protected Friend Overridable Sub ResolveDayOfWeekHeaderAppearance(ByRef dayOfWeek As DayOfWeek, ByRef appData As AppearanceData, ByRef requestedProps As AppearancePropFlags)
        End Sub

        Protected Friend Overridable Function GetGenericDayOfWeekHeaderRect() As Rectangle
            Return Rectangle.Empty
        End Function

        Protected Friend Overridable Function GetRequiredDayOfWeekHeaderHeight() As Integer
            Return 0
        End Function

        Protected Friend Overridable Function GetPreWeekAreaWidth() As Integer
            Return 0
        End Function

        ''' <summary>Extra height around the day number of a day.</summary>
        Protected Friend Overridable ReadOnly Property DayNumberHeightPadding() As Integer
            Get
                Return 2
            End Get
        End Property

        ''' <summary>Whether the reminder/recurrence symbols are drawn with the appointments.</summary>
        Friend Overridable ReadOnly Property ShowSymbolCharacters() As Boolean
            Get
                Return True
            End Get
        End Property

#End Region

    End Class

    Partial Public Class UltraCalendarCombo
        Inherits UltraMonthViewMultiBase

        Private _controlElement As CalendarCombo.UltraCalendarComboUIElement

        Public Sub New()
            MyBase.New()
        End Sub

        Protected Overrides ReadOnly Property ControlUIElement() As ControlUIElementBase
            Get
                If Me._controlElement Is Nothing Then Me._controlElement = New CalendarCombo.UltraCalendarComboUIElement(Me)
                Return Me._controlElement
            End Get
        End Property

    End Class

End Namespace

Namespace Infragistics.Win.UltraWinSchedule.CalendarCombo

    ''' <summary>The control shown in the calendar combo's drop down: a month calendar of the combo.</summary>
    Partial Public Class UltraCalendarDropDownControl
        Inherits Control

        Private ReadOnly _combo As UltraCalendarCombo

        Friend Sub New(ByVal combo As UltraCalendarCombo)
            Me._combo = combo
            Me.SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.UserPaint, True)
        End Sub

        Friend ReadOnly Property CalendarCombo() As UltraCalendarCombo
            Get
                Return Me._combo
            End Get
        End Property

    End Class

End Namespace

Namespace Infragistics.Win.UltraWinSchedule.CalendarCombo

    ''' <summary>The embeddable element of the calendar combo's editor: the editor's text area with its drop
    ''' down button.</summary>
    Partial Public Class CalendarComboEditorUIElement
        Inherits EditorWithTextUIElement

        Public Sub New(ByVal parentElement As UIElement, ByVal owner As EmbeddableEditorOwnerBase, ByVal editor As EmbeddableEditorBase, ByVal ownerContext As Object, ByVal includeEditElements As Boolean, ByVal reserveSpaceForEditElements As Boolean, ByVal drawOuterBorders As Boolean, ByVal isToolTip As Boolean)
            MyBase.New(parentElement, owner, editor, ownerContext)
            Me.Initialize(owner, editor, ownerContext, includeEditElements, reserveSpaceForEditElements, drawOuterBorders, isToolTip)
        End Sub

        ''' <summary>The control the element is drawn in (the owner's control for its context).</summary>
        Friend ReadOnly Property OwnerControl() As Control
            Get
                If Me.Owner IsNot Nothing Then
                    Dim c As Control = Me.Owner.GetControl(Me.OwnerContext)
                    If c IsNot Nothing Then Return c
                End If
                Return Me.Control
            End Get
        End Property

    End Class

End Namespace
