#Region "Imports"

Imports System.Drawing
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports System.Windows.Forms
Imports System.Security.Permissions
Imports Infragistics.Win.UltraWinSchedule.Printing
Imports System.Globalization
Imports Infragistics.Win.Printing
Imports System.ComponentModel.Design
Imports System.Reflection
Imports Infragistics.Shared.Serialization
Imports System.IO
Imports Infragistics.Shared

#End Region ' Imports

Namespace Infragistics.Win.UltraWinSchedule

#Region "UltraSchedulePrintDocument"

	''' <summary>
	''' Configures the print settings and features for the printing operation. 
	''' </summary>
	''' <remarks>
	''' <p class="body">Several properties of the <b>UltraSchedulePrintDocument</b> class accept design-time defined 
	''' instances of ultraWinSchedule controls and appearance settings.  These are applied to 
	''' the controls and regions that are used during the generation of the print document.</p>
	''' </remarks>
	<ToolboxBitmap(GetType(UltraSchedulePrintDocument))> _
	<DefaultProperty("PrintStyle")> _
	Public Class UltraSchedulePrintDocument
		Inherits UltraPrintDocument
		Implements IUltraLicensedComponent

#Region "Non-Serialized Properties"

		Private license As UltraLicense = Nothing

		Private _calendarInfo As UltraCalendarInfo = Nothing
		Private _calendarLook As UltraCalendarLook = Nothing

#End Region ' Non-Serialized Properties

#Region "Private Vars"

		' Behavior Category
		Private Const PrintRangeDefault As SchedulePrintRange = SchedulePrintRange.Selection
		Private Const ExcludeNonWorkingDaysDefault As Boolean = False
		Private Const IncludeBlankNotesAreaDefault As Boolean = False
		Private Const IncludeLinedNotesAreaDefault As Boolean = False
		Private Const IncludeCalendarInfoNotesAreaDefault As Boolean = False
		Private Const IncludeDateHeaderAreaDefault As Boolean = True
		Private Const MaximumPagesMinValue As Integer = 1
		Private Const MaximumPagesMaxValue As Integer = 2
		Private Const PagesPerDateDefault As Integer = 1
		Private Const MonthlyLayoutStyleDefault As MonthlyLayoutStyle = Infragistics.Win.UltraWinSchedule.MonthlyLayoutStyle.FiveWeeksPerPage
		Private Const PrintStyleDefault As SchedulePrintStyle = SchedulePrintStyle.Daily
		Private Const TriFolderStyleCenterDefault As TriFoldSectionStyle = TriFoldSectionStyle.BlankNotesArea
		Private Const TriFolderStyleLeftDefault As TriFoldSectionStyle = TriFoldSectionStyle.Daily
		Private Const TriFolderStyleRightDefault As TriFoldSectionStyle = TriFoldSectionStyle.Weekly
		Private Const WeeklyLayoutStyleDefault As WeeklyLayoutStyle = Infragistics.Win.UltraWinSchedule.WeeklyLayoutStyle.WeekView
		Private Const CalendarDetailsBreakModeDefault As CalendarDetailsBreakMode = Infragistics.Win.UltraWinSchedule.CalendarDetailsBreakMode.None
		Private Const MemoBreakModeDefault As MemoBreakMode = Infragistics.Win.UltraWinSchedule.MemoBreakMode.NoExtraBreaks
		Private Const TriFoldLayoutStyleDefault As TriFoldLayoutStyle = Infragistics.Win.UltraWinSchedule.TriFoldLayoutStyle.PagePerDate

		' Layout spacing
		Friend Const InterSectionSpacing As Integer = 2
		Friend Const InterCalendarDetailItemSpacing As Integer = 3
		Friend Const IntraCalendarDetailSpacingX As Integer = 2
		Friend Const IntraCalendarDetailSpacingY As Integer = 2
		Friend Const PostCalendarDetailDateHeaderSpacing As Integer = 3
		Friend Const IntraMemoLabelSpacingX As Integer = 5
		Friend Const IntraMemoLabelSpacingY As Integer = 2
		Friend Const MemoSectionSpacing As Integer = 15
		Friend Const MemoTitleLineHeight As Integer = 4
		Friend Const MemoInterItemSpacingY As Integer = 15

		' Appearance Category
		Private _compressWeekends As DefaultableBoolean

		' Data Category
		Private _creationFilter As IUIElementCreationFilter
		Private _drawFilter As IUIElementDrawFilter

		' Behavior Category
		Private _startDate, _endDate As System.DateTime
		''' <summary>
		''' TimeSpan default, which is zero. StartTime and EndTime treat this value as unset.
		''' </summary>
		Private Shared ReadOnly TimeDefault As System.TimeSpan = Nothing
		Private Shared ReadOnly MaxDayViewTimeSlotTime As New System.TimeSpan(23, 30, 0)
		''' <summary>
		''' One full day, the upper limit for StartTime and EndTime.
		''' </summary>
		Private Shared ReadOnly MaxTimeAllowed As New System.TimeSpan(1, 0, 0, 0)
		''' <summary>
		''' Zero, which is the lower limit used by ValidateTime and the starting value for
		''' GetLatestWorkingTime.
		''' </summary>
		Private Shared ReadOnly MinTimeAllowed As System.TimeSpan
		Private Shared ReadOnly OutlookStartTimeDefault As New System.TimeSpan(8, 0, 0)
		Private Shared ReadOnly OutlookEndTimeDefault As New System.TimeSpan(17, 0, 0)

		' Holders
		Private dateHeaderAreaAppearanceHolder As AppearanceHolder
		Private dateHeaderDayAppearanceHolder As AppearanceHolder
		Private memoFieldLabelAppearanceHolder As AppearanceHolder
		Private memoFieldValueAppearanceHolder As AppearanceHolder
		Private memoTitleAppearanceHolder As AppearanceHolder
		Private notesAreaAppearanceHolder As AppearanceHolder
		Private notesAreaHeaderAppearanceHolder As AppearanceHolder
		Private calendarDetailsHeaderAppearanceHolder As AppearanceHolder
		Private calendarDetailsDescriptionAppearanceHolder As AppearanceHolder

		' Control Category
		Private _templateDayView As UltraDayView
		Private _templateMonthViewMulti As UltraMonthViewMulti
		Private _templateWeekView As UltraWeekView
		Private _templateMonthViewSingle As UltraMonthViewSingle
		Private _templateDateHeaderMonthViewMulti As UltraMonthViewMulti

		' Private vars
		Private _componentContainer As System.ComponentModel.IContainer
		Private _printManager As Infragistics.Win.UltraWinSchedule.Printing.PrintManager
		Private _dateHeaderFormatManager As Infragistics.Win.UltraWinSchedule.Printing.DateHeaderFormatManager

		' Event keys
		Private Shared ReadOnly EVENT_INITIALIZEDAYVIEW As New Object()
		Private Shared ReadOnly EVENT_INITIALIZEWEEKVIEW As New Object()
		Private Shared ReadOnly EVENT_INITIALIZEMONTHVIEWSINGLE As New Object()
		Private Shared ReadOnly EVENT_INITIALIZEMONTHVIEWMULTI As New Object()
		Private Shared ReadOnly EVENT_INITIALIZEDATEHEADERMONTHVIEWMULTI As New Object()

		' Serialized settings
		Private _printRange As SchedulePrintRange = SchedulePrintRange.Selection
		Private _startTime As System.TimeSpan = TimeDefault
		Private _endTime As System.TimeSpan = TimeDefault
		Private _excludeNonWorkingDays As Boolean = False
		Private _includeBlankNotesArea As Boolean = False
		Private _includeLinedNotesArea As Boolean = False
		Private _includeCalendarInfoNotesArea As Boolean = False
		Private _includeDateHeaderArea As Boolean = True
		Private _maximumPagesPerDay As Integer = 1
		Private _maximumPagesPerWeek As Integer = 1
		Private _maximumPagesPerMonth As Integer = 1
		Private _monthlyLayoutStyle As MonthlyLayoutStyle = Infragistics.Win.UltraWinSchedule.MonthlyLayoutStyle.FiveWeeksPerPage
		Private _printStyle As SchedulePrintStyle = SchedulePrintStyle.Daily
		Private triFolderStyleCenter As TriFoldSectionStyle = TriFoldSectionStyle.BlankNotesArea
		Private triFolderStyleLeft As TriFoldSectionStyle = TriFoldSectionStyle.Daily
		Private triFolderStyleRight As TriFoldSectionStyle = TriFoldSectionStyle.Weekly
		Private _weeklyLayoutStyle As WeeklyLayoutStyle = Infragistics.Win.UltraWinSchedule.WeeklyLayoutStyle.WeekView
		Private _dateHeaderCaptionStyle As DateHeaderCaptionStyle = Infragistics.Win.UltraWinSchedule.DateHeaderCaptionStyle.Default
		Private _calendarDetailsBreakMode As CalendarDetailsBreakMode = Infragistics.Win.UltraWinSchedule.CalendarDetailsBreakMode.None
		Private _memoBreakMode As MemoBreakMode = Infragistics.Win.UltraWinSchedule.MemoBreakMode.NoExtraBreaks
		Private _triFoldLayoutStyle As TriFoldLayoutStyle = Infragistics.Win.UltraWinSchedule.TriFoldLayoutStyle.PagePerDate

#End Region ' Private Vars

#Region "Constructors"

		''' <summary>
		''' Constructs a new <b>UltraSchedulePrintDocument</b>.
		''' </summary>
		Public Sub New()
			Me.New(Nothing)
		End Sub

		Public Sub New(ByVal container As IContainer)
			' The base constructor runs first. Landscape is then set as the default page
			' orientation for schedule printing.
			MyBase.New(container)

			' If licence validation throws FileNotFoundException, construction still goes on and
			' license stays Nothing.
			Try
				license = TryCast(LicenseManager.Validate(GetType(UltraSchedulePrintDocument), Me), UltraLicense)
			Catch ex As FileNotFoundException
			End Try

			' Turn landscape flag to true by default.
			'
			MyBase.DefaultPageSettings.Landscape = True
		End Sub

#End Region ' Constructors

#Region "Non-Serialized Properties"

		''' <summary>
		''' Returns or sets the <see cref="UltraCalendarInfo"/> that is used to determine 
		''' calendar settings such as non-working/working days and hours, holidays, Daylight Savings Time
		''' settings, etc for the print document.
		''' </summary>
		''' <remarks>
		''' <p class="body">The <see cref="CalendarInfo"/> works in conjunction with the <see cref="PrintStyle"/> and <see cref="ExcludeNonWorkingDays"/> to control 
		''' excluding dates from the print document.</p>
		''' <p class="body">During the printing operation, the events of the <B>UltraSchedulePrintDocument</B> use the passed-in <see cref="UltraCalendarInfo"/> to provide 
		''' notifications of dates being considered for inclusion in the Print Document.</p>
		''' <para class="note"><b>Note:</b> The <b>UltraCalendarInfo</b> component and the <b>UltraSchedulePrintDocument</b> component should be owned by the same
		''' <b>Form</b>.</para>
		''' </remarks>
		''' <seealso cref="CalendarLook"/>
		''' <seealso cref="UltraCalendarInfo"/>
		<TypeConverter(GetType(System.ComponentModel.ReferenceConverter))> _
		<LocalizedDescription("LD_UltraSchedulePrintDocument_P_CalendarInfo")> _
		<LocalizedCategory("LC_Data")> _
		<DefaultValue(CType(Nothing, String))> _
		Public Property CalendarInfo() As UltraCalendarInfo
			Get
				' The lookup only searches this document's private container. Only instances this
				' class created itself are ever added there.
				If Nothing Is _calendarInfo Then
					If Not Nothing Is _componentContainer Then
						' The loop does not stop at a match, so the last UltraCalendarInfo in the
						' container wins.
						For Each comp As Object In _componentContainer.Components
							If TypeOf comp Is UltraCalendarInfo Then
								_calendarInfo = TryCast(comp, UltraCalendarInfo)
							End If
						Next
					End If

					' Reading CalendarInfo never returns Nothing. If none exists, one is created
					' and owned by the private container, and it is disposed with that container.
					If Nothing Is _calendarInfo Then
						Me._calendarInfo = New UltraCalendarInfo(Me)
						' This goes through the ComponentContainer property rather than the field,
						' so the container is created on first use.
						Me.ComponentContainer.Add(Me._calendarInfo)
					End If
				End If
				Return _calendarInfo
			End Get
			Set(ByVal value As UltraCalendarInfo)
				If _calendarInfo Is value Then
					Return
				End If

				VerifyNotInPrint("CalendarInfo")

				' Only the instance this document created sits in the container. That one is
				' removed and disposed before being replaced. An instance assigned from outside is
				' never added to the container, so it is not disposed here.
				If Nothing IsNot _calendarInfo AndAlso Nothing IsNot _componentContainer Then
					For Each comp As IComponent In _componentContainer.Components

						If TypeOf comp Is UltraCalendarInfo Then
							_componentContainer.Remove(comp)
							comp.Dispose()
							Exit For
						End If
					Next
				End If

				' Assigning Nothing is allowed. The next read then creates a fresh owned instance.
				_calendarInfo = value
				NotifyPropChange(PropertyIds.CalendarInfo)
			End Set
		End Property

		''' <summary>
		''' Returns or sets the <see cref="UltraCalendarLook"/> that is used to set the appearance of elements in the print document.
		''' </summary>
		''' <remarks>
		''' <p class="body">The <see cref="CalendarLook"/> works in conjunction with the <see cref="CalendarInfo"/> property to set the appearance of elements in the print document, 
		'''five events on the <b>UltraSchedulePrintDocument</b> are used; <see cref="UltraSchedulePrintDocument.InitializeDayView"/>, <see cref="UltraSchedulePrintDocument.InitializeWeekView"/>,
		'''<see cref="UltraSchedulePrintDocument.InitializeMonthViewSingle"/>, <see cref="UltraSchedulePrintDocument.InitializeMonthViewMulti"/> and  <see cref="UltraSchedulePrintDocument.InitializeDateHeaderMonthViewMulti"/>.</p>
		''' <para class="note"><b>Note:</b> The <b>UltraCalendarLook</b> component and the <b>UltraSchedulePrintDocument</b> component should be owned by the same
		''' <b>Form</b>.</para>
		''' </remarks>
		''' <seealso cref="CalendarInfo"/>
		''' <seealso cref="UltraSchedulePrintDocument.InitializeDayView"/>
		''' <seealso cref="UltraSchedulePrintDocument.InitializeMonthViewMulti"/>
		''' <seealso cref="UltraSchedulePrintDocument.InitializeMonthViewSingle"/>
		''' <seealso cref="UltraSchedulePrintDocument.InitializeWeekView"/>
		''' <seealso cref="UltraSchedulePrintDocument.InitializeDateHeaderMonthViewMulti"/>
		''' <seealso cref="UltraCalendarLook"/>
		<LocalizedCategory("LC_Appearance")> _
		<LocalizedDescription("LD_UltraSchedulePrintDocument_P_CalendarLook")> _
		<TypeConverter(GetType(System.ComponentModel.ReferenceConverter))> _
		<DefaultValue(CType(Nothing, String))> _
		Public Property CalendarLook() As UltraCalendarLook
			Get
				' Same lazy find-or-create rule as CalendarInfo. The last UltraCalendarLook in the
				' private container wins, and otherwise a new one is created and owned by it.
				If Nothing Is _calendarLook Then
					If Not Nothing Is _componentContainer Then
						For Each comp As Object In _componentContainer.Components
							If TypeOf comp Is UltraCalendarLook Then
								_calendarLook = TryCast(comp, UltraCalendarLook)
							End If
						Next
					End If

					If Nothing Is _calendarLook Then
						Me._calendarLook = New UltraCalendarLook(Me)
						Me.ComponentContainer.Add(Me._calendarLook)
					End If
				End If

				Return _calendarLook
			End Get
			Set(ByVal value As UltraCalendarLook)
				If _calendarLook Is value Then
					Return
				End If

				' As with CalendarInfo, only an instance this document created is removed and
				' disposed. An instance supplied from outside is left alone.
				If Nothing IsNot _calendarLook AndAlso Nothing IsNot _componentContainer Then
					For Each comp As IComponent In _componentContainer.Components

						If TypeOf comp Is UltraCalendarLook Then
							_componentContainer.Remove(comp)
							comp.Dispose()
							Exit For
						End If
					Next
				End If

				_calendarLook = value
				NotifyPropChange(PropertyIds.CalendarLook)
			End Set
		End Property

#End Region ' Non-Serialized Properties

#Region "Public Properties"

#Region "Data Category"

		' Hide the drawfilter property since users should not be able
		' to assign draw filters to themselves.
		''' <summary>
		''' Gets or sets the <b>IUIElementDrawFilter</b> used to customize drawing of <see cref="UltraScheduleControlBase"/> controls during the print operation.
		''' </summary>
		''' <remarks>
		''' <p class="body">The <b>DrawFilter</b> is notified prior to an UIElement being drawn allowing the developer
		'''to specify the properties/features that they want to customize ("Hook").  The event is then fired after
		''' the hooked instruction is completed.</p>
		''' <para class="note"><b>Note:</b> Setting the <see cref="PrintDocument"/> before
		''' setting the <b>PrintDocument</b> properties will not draw the print document in a designer.
		''' You must first set the individual print document properties and then set the 
		''' PrintDocument property on any need control to preview the changes in a designer.</para>
		''' </remarks>
		''' <seealso cref="IUIElementDrawFilter"/>
		<DefaultValue(CType(Nothing, String))> _
		<Browsable(False)> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public Property DrawFilter() As IUIElementDrawFilter
			Get
				Return _drawFilter
			End Get
			Set(ByVal value As IUIElementDrawFilter)
				If value Is _drawFilter Then
					Return
				End If

				_drawFilter = value

				NotifyPropChange(PropertyIds.DrawFilter)
			End Set
		End Property

		''' <summary>
		''' Gets or sets the <b>IUIElementCreationFilter</b> used to customize creation of <see cref="UltraScheduleControlBase"/> controls during the print operation.
		''' </summary>
		''' <remarks><p class="body">The <b>CreationFilter</b> is called before user interface elements are created allowing
		'''the developer to specify the user interface elements that they want to add to the component.</p></remarks>
		''' <seealso cref="IUIElementCreationFilter"/>
		<DefaultValue(CType(Nothing, String))> _
		<Browsable(False)> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public Property CreationFilter() As IUIElementCreationFilter
			Get
				Return _creationFilter
			End Get
			Set(ByVal value As IUIElementCreationFilter)
				If value Is _creationFilter Then
					Return
				End If

				_creationFilter = value

				NotifyPropChange(PropertyIds.CreationFilter)
			End Set
		End Property

#End Region ' Data Category

#Region "Appearance Category"

		''' <summary>
		''' Gets or sets whether weekends are compressed during a print operation.
		''' </summary>
		''' <remarks>
		''' <p class="body">When the <b>CompressWeekends</b> property is set to <b>Default</b>, the 
		''' component will try to determine the best setting based on the visibility of Saturday
		''' and Sunday and the <see cref="UltraMonthViewSingle.WeekendDisplayStyle"/> setting of 
		''' the <see cref="TemplateMonthViewSingle"/> control.</p>
		''' <p class="body">If <b>CompressWeekends</b> is set to True, Saturday and Sunday information
		''' will appear in the S-M-T-W-T-F column.  If <b>CompressWeekends</b> is False, 
		''' Saturday and Sunday will appear in a separate column.</p>
		''' </remarks>
		''' <seealso cref="UltraMonthViewSingle.WeekendDisplayStyle"/>
		<DefaultValue(DefaultableBoolean.Default)> _
		<LocalizedDescription("LD_UltraSchedulePrintDocument_P_CompressWeekends")> _
		<LocalizedCategory("LC_Appearance")> _
		Public Property CompressWeekends() As DefaultableBoolean
			Get
				Return Me._compressWeekends
			End Get
			Set(ByVal value As DefaultableBoolean)
				If value = Me._compressWeekends Then
					Return
				End If

				VerifyNotInPrint("CompressWeekends")

				Me.VerifyEnumPropertyIsValid(GetType(DefaultableBoolean), value)

				Me._compressWeekends = value
				NotifyPropChange(PropertyIds.CompressWeekends)
			End Set
		End Property

#End Region ' Appearance Category

#Region "Behavior Category"

		''' <summary>
		''' Gets or sets the range of the controls that will be printed.
		''' </summary>
		''' <remarks>
		''' <p class="body">The default of this setting is <b>Selection</b> which will ignore the
		''' <see cref="StartDate"/> and <see cref="EndDate"/> properties.  If you set this 
		''' property to <b>All</b> then the displayable extent of the <see cref="PrintStyle"/>
		''' will be printed. If you set this property to <b>Range</b>, then you need to set the appropriate
		''' <see cref="StartDate"/> and <see cref="EndDate"/> properties to define the range.</p>
		''' <p class="body">This value is ignored if the <see cref="PrintStyle"/> is <b>TriFold</b>.</p>
		''' </remarks>
		<LocalizedCategory("LC_Behavior")> _
		<LocalizedDescription("LD_UltraSchedulePrintDocument_P_PrintRange")> _
		<DefaultValue(PrintRangeDefault)> _
		Public Property PrintRange() As SchedulePrintRange
			Get
				Return Me._printRange
			End Get
			Set(ByVal value As SchedulePrintRange)
				If value = Me._printRange Then
					Return
				End If

				VerifyNotInPrint("PrintRange")

				Me.VerifyEnumPropertyIsValid(GetType(SchedulePrintRange), value)

				Me._printRange = value
				NotifyPropChange(PropertyIds.PrintRange)
			End Set
		End Property

		''' <summary>
		''' Returns or sets the date value that defines the beginning of the range
		''' of times which will be printed for <see cref="PrintRange"/> value of <b>Range</b>.
		''' </summary>
		''' <remarks>
		''' <p class="body">This value is ignored if the <see cref="PrintRange"/> is not equal to <b>Range</b>.</p>
		''' </remarks>
		<LocalizedCategory("LC_Appearance")> _
		<RefreshProperties(RefreshProperties.Repaint)> _
		<DefaultValue(GetType(System.DateTime), "")> _
		<LocalizedDescription("LD_UltraSchedulePrintDocument_P_StartDate")> _
		Public Property StartDate() As System.DateTime
			Get
				' An unset StartDate (Date.MinValue) reports EndDate instead. Setting only EndDate
				' therefore gives a one-day range on that date.
				If Me._startDate = Date.MinValue Then
					Return Me._endDate
				End If
				Return Me._startDate
			End Get
			Set(ByVal value As System.DateTime)
				If value = Me._startDate Then
					Return
				End If

				VerifyNotInPrint("StartDate")

				Me._startDate = value
				NotifyPropChange(PropertyIds.StartDate)
			End Set
		End Property

		''' <summary>
		''' Returns or sets the date value that defines the end of the range
		''' of times which will be printed for a <see cref="PrintRange"/> value of <b>Range</b>.
		''' </summary>
		''' <remarks>
		''' <p class="body">This value is ignored if the <see cref="PrintRange"/> is not equal to <b>Range</b>.</p>
		''' </remarks>
		<LocalizedCategory("LC_Appearance")> _
		<DefaultValue(GetType(System.DateTime), "")> _
		<LocalizedDescription("LD_UltraSchedulePrintDocument_P_EndDate")> _
		<RefreshProperties(RefreshProperties.Repaint)> _
		Public Property EndDate() As System.DateTime
			Get
				' An EndDate earlier than StartDate reports StartDate. For example, StartDate 10
				' March with EndDate 5 March reads back as 10 March to 10 March. The stored field
				' keeps the value that was given.
				If Me._endDate < Me._startDate Then
					Return Me._startDate
				End If
				Return Me._endDate
			End Get
			Set(ByVal value As System.DateTime)
				If value = Me._endDate Then
					Return
				End If

				VerifyNotInPrint("EndDate")

				Me._endDate = value
				NotifyPropChange(PropertyIds.EndDate)
			End Set
		End Property

		''' <summary>
		''' Returns or sets the time of day which defines the earliest
		''' time which will be displayed in any <see cref="TemplateDayView"/> and <see cref="TemplateWeekView"/> in the print document layout allowing the user 
		''' to specify limits on the displayed hours in a DayView.
		''' </summary>
		''' <remarks>
		''' <p class="body">If either <b>StartTime</b> or <see cref="EndTime"/> is set, both values are used.
		''' If both values are Empty, then the value used will be calculated based on the earliest and latest work day hours of the <see cref="CalendarInfo"/>.
		''' You will set the <see cref="EndTime"/> property to specify the latest time which will be printed in the DayView.</p>
		''' <p class="body"><b>Note:</b> This property only has significance for the <see cref="TemplateDayView"/> and <see cref="TemplateWeekView"/> controls used to generate the 
		''' DayView regions of the print document.</p>
		''' </remarks>
		<LocalizedCategory("LC_Appearance")> _
		<LocalizedDescription("LD_UltraSchedulePrintDocument_P_StartTime")> _
		<DefaultValue(GetType(TimeSpan), "00:00:00")> _
		<TypeConverter(GetType(StartEndTimeTypeConverter))> _
		<RefreshProperties(RefreshProperties.Repaint)> _
		Public Property StartTime() As TimeSpan
			Get
				Return _startTime
			End Get
			Set(ByVal value As TimeSpan)
				If value = Me._startTime Then
					Return
				End If

				VerifyNotInPrint("StartTime")
				ValidateTime(value)

				_startTime = value

				NotifyPropChange(PropertyIds.StartTime)
			End Set
		End Property

		''' <summary>
		''' Returns or sets the time of day which defines the latest time which 
		''' will be display in a hourly region of the print material.
		''' </summary>
		''' <remarks>
		''' <p class="body">If either <see cref="StartTime"/> or <b>EndTime</b> is set, both values are used.
		''' If both values are Empty, then the value used will be calculated based on the earliest and latest work day hours of the <see cref="CalendarInfo"/>.
		''' Set the <see cref="StartTime"/> property to specify the earliest time which will be printed.</p>
		''' <p class="body"><b>Note:</b> This property only has significance for the <see cref="TemplateDayView"/> and <see cref="TemplateWeekView"/> controls used to generate the 
		''' DayView regions of the print document.</p>
		''' </remarks>
		<LocalizedCategory("LC_Appearance")> _
		<LocalizedDescription("LD_UltraSchedulePrintDocument_P_EndTime")> _
		<DefaultValue(GetType(TimeSpan), "00:00:00")> _
		<TypeConverter(GetType(StartEndTimeTypeConverter))> _
		<RefreshProperties(RefreshProperties.Repaint)> _
		Public Property EndTime() As TimeSpan
			Get
				' A smaller EndTime reports StartTime, so the resolved range never runs backwards.
				' An unset EndTime of zero with StartTime 9:00 reads as 9:00.
				If _endTime < _startTime Then
					Return _startTime
				End If
				Return _endTime
			End Get
			Set(ByVal value As TimeSpan)
				If value = Me._endTime Then
					Return
				End If

				VerifyNotInPrint("EndTime")
				ValidateTime(value)

				_endTime = value

				NotifyPropChange(PropertyIds.EndTime)
			End Set
		End Property

#End Region ' Behavior Category

#Region "Control Category"

		''' <summary>
		''' Returns or sets the <see cref="UltraDayView"/> that is used as the basis to draw the 
		''' day view portions of the print material.
		''' </summary>
		''' <remarks><p class="body">All length properties of the <b>UltraDayView</b> should be defined in 
		''' desired print position units before being assigned as the template <b>UltraDayView</b>.</p></remarks>
		''' <seealso cref="UltraDayView"/>
		<LocalizedDescription("LD_UltraSchedulePrintDocument_P_TemplateDayView")> _
		<LocalizedCategory("LC_Appearance")> _
		<TypeConverter(GetType(System.ComponentModel.ReferenceConverter))> _
		<DefaultValue(CType(Nothing, String))> _
		Public Property TemplateDayView() As UltraDayView
			Get
				Return _templateDayView
			End Get
			Set(ByVal value As UltraDayView)
				If Not Object.ReferenceEquals(Me._templateDayView, value) Then
					VerifyNotInPrint("TemplateDayView")
					Me._templateDayView = value
					NotifyPropChange(PropertyIds.TemplateDayView)
				End If
			End Set
		End Property

		''' <summary>
		''' Returns or sets the <see cref="UltraWeekView"/> that is used as the basis to draw the 
		''' week view portions of the print material.
		''' </summary>
		''' <remarks><p class="body">All length properties of the <b>UltraWeekView</b> should be defined in 
		''' desired print position units before being assigned as the template <b>UltraWeekView</b>.</p></remarks>
		''' <seealso cref="UltraWeekView"/>
		<LocalizedDescription("LD_UltraSchedulePrintDocument_P_TemplateWeekView")> _
		<LocalizedCategory("LC_Appearance")> _
		<TypeConverter(GetType(System.ComponentModel.ReferenceConverter))> _
		<DefaultValue(CType(Nothing, String))> _
		Public Property TemplateWeekView() As UltraWeekView
			Get
				Return _templateWeekView
			End Get
			Set(ByVal value As UltraWeekView)
				If Not Object.ReferenceEquals(Me._templateWeekView, value) Then
					VerifyNotInPrint("TemplateWeekView")
					Me._templateWeekView = value
					NotifyPropChange(PropertyIds.TemplateWeekView)
				End If
			End Set
		End Property

		''' <summary>
		''' Returns or sets the <see cref="UltraMonthViewSingle"/> that is used as the basis to draw the 
		''' month view portions of the print material.
		''' </summary>
		''' <remarks><p class="body">All length properties of the <b>UltraMonthViewSingle</b> should be defined in 
		''' desired print position units before being assigned as the template <b>UltraMonthViewSingle</b>.</p></remarks>
		''' <seealso cref="UltraMonthViewSingle"/>
		<LocalizedDescription("LD_UltraSchedulePrintDocument_P_TemplateMonthViewSingle")> _
		<LocalizedCategory("LC_Appearance")> _
		<TypeConverter(GetType(System.ComponentModel.ReferenceConverter))> _
		<DefaultValue(CType(Nothing, String))> _
		Public Property TemplateMonthViewSingle() As UltraMonthViewSingle
			Get
				Return _templateMonthViewSingle
			End Get
			Set(ByVal value As UltraMonthViewSingle)
				If Not Object.ReferenceEquals(Me._templateMonthViewSingle, value) Then
					VerifyNotInPrint("TemplateMonthViewSingle")
					Me._templateMonthViewSingle = value
					NotifyPropChange(PropertyIds.TemplateMonthViewSingle)
				End If
			End Set
		End Property

		''' <summary>
		''' Returns or sets the <see cref="UltraMonthViewMulti"/> that is used as the basis to draw the 
		''' multi-month view portions of the print material.
		''' </summary>
		''' <remarks><p class="body">All length properties of the <b>UltraMonthViewMulti</b> should be defined in 
		''' desired print position units before being assigned as the template <b>UltraMonthViewMulti</b>.</p></remarks>
		''' <seealso cref="UltraMonthViewMulti"/>
		<LocalizedDescription("LD_UltraSchedulePrintDocument_P_TemplateMonthViewMulti")> _
		<LocalizedCategory("LC_Appearance")> _
		<TypeConverter(GetType(System.ComponentModel.ReferenceConverter))> _
		<DefaultValue(CType(Nothing, String))> _
		Public Property TemplateMonthViewMulti() As UltraMonthViewMulti
			Get
				Return _templateMonthViewMulti
			End Get
			Set(ByVal value As UltraMonthViewMulti)
				If Not Object.ReferenceEquals(Me._templateMonthViewMulti, value) Then
					VerifyNotInPrint("TemplateMonthViewMulti")
					Me._templateMonthViewMulti = value
					NotifyPropChange(PropertyIds.TemplateMonthViewMulti)
				End If
			End Set
		End Property

		''' <summary>
		''' Returns or sets the <see cref="UltraMonthViewMulti"/> that is used as the basis to draw the 
		''' multi-month view portions of the date header section of a Daily or TriFold print material.
		''' </summary>
		''' <remarks><p class="body">This property is ignored for <see cref="PrintStyle"/> of <b>Weekly</b>, <b>Monthly</b>, and <b>Yearly</b>.
		''' It is also ignored when <see cref="IncludeDateHeaderArea"/> is set to false.  
		''' All length properties of the <b>DateHeaderMonthViewMulti</b> should be defined in 
		''' desired print position units before being assigned as the template <b>DateHeaderMonthViewMulti</b>.</p></remarks>
		''' <seealso cref="UltraMonthViewMulti"/>
		<LocalizedDescription("LD_UltraSchedulePrintDocument_P_TemplateDateHeaderMonthViewMulti")> _
		<LocalizedCategory("LC_Appearance")> _
		<TypeConverter(GetType(System.ComponentModel.ReferenceConverter))> _
		<DefaultValue(CType(Nothing, String))> _
		Public Property TemplateDateHeaderMonthViewMulti() As UltraMonthViewMulti
			Get
				Return _templateDateHeaderMonthViewMulti
			End Get
			Set(ByVal value As UltraMonthViewMulti)
				If Not Object.ReferenceEquals(Me._templateDateHeaderMonthViewMulti, value) Then
					VerifyNotInPrint("TemplateDateHeaderMonthViewMulti")
					Me._templateDateHeaderMonthViewMulti = value
					NotifyPropChange(PropertyIds.TemplateDateHeaderMonthViewMulti)
				End If
			End Set
		End Property

#End Region ' Control Category

#Region "Behavior - TriFold"

		''' <summary>
		''' Returns or sets how the left-most section of the TriFold style print document will be generated.
		''' </summary>
		<LocalizedCategory("LC_Behavior")> _
		<LocalizedDescription("LD_UltraSchedulePrintDocument_P_TriFoldStyleLeft")> _
		<DefaultValue(TriFolderStyleLeftDefault)> _
		Public Property TriFoldStyleLeft() As TriFoldSectionStyle
			Get
				Return Me.triFolderStyleLeft
			End Get
			Set(ByVal value As TriFoldSectionStyle)
				If Me.triFolderStyleLeft = value Then
					Return
				End If

				VerifyNotInPrint("TriFoldStyleLeft")
				Me.VerifyEnumPropertyIsValid(GetType(TriFoldSectionStyle), value)

				Me.triFolderStyleLeft = value
				NotifyPropChange(PropertyIds.TriFoldStyleLeft)
			End Set
		End Property

		''' <summary>
		''' Returns or sets how the center section of the TriFold style print document will be generated.
		''' </summary>
		<LocalizedCategory("LC_Behavior")> _
		<LocalizedDescription("LD_UltraSchedulePrintDocument_P_TriFoldStyleCenter")> _
		<DefaultValue(TriFolderStyleCenterDefault)> _
		Public Property TriFoldStyleCenter() As TriFoldSectionStyle
			Get
				Return Me.triFolderStyleCenter
			End Get
			Set(ByVal value As TriFoldSectionStyle)
				If Me.triFolderStyleCenter = value Then
					Return
				End If

				VerifyNotInPrint("TriFoldStyleCenter")
				Me.VerifyEnumPropertyIsValid(GetType(TriFoldSectionStyle), value)

				Me.triFolderStyleCenter = value
				NotifyPropChange(PropertyIds.TriFoldStyleCenter)
			End Set
		End Property

		''' <summary>
		''' Returns or sets how the right section of the TriFold style print document will be generated.
		''' </summary>
		<LocalizedCategory("LC_Behavior")> _
		<LocalizedDescription("LD_UltraSchedulePrintDocument_P_TriFoldStyleRight")> _
		<DefaultValue(TriFolderStyleRightDefault)> _
		Public Property TriFoldStyleRight() As TriFoldSectionStyle
			Get
				Return Me.triFolderStyleRight
			End Get
			Set(ByVal value As TriFoldSectionStyle)
				If Me.triFolderStyleRight = value Then
					Return
				End If

				VerifyNotInPrint("TriFoldStyleRight")
				Me.VerifyEnumPropertyIsValid(GetType(TriFoldSectionStyle), value)

				Me.triFolderStyleRight = value
				NotifyPropChange(PropertyIds.TriFoldStyleRight)
			End Set
		End Property

#End Region ' Behavior - TriFold

#Region "Layout Category"
		''' <summary>
		''' Returns or sets the layout of <b>PrintStyle.Weekly</b> regions of the print material.
		''' </summary>
		''' <remarks>
		''' <p class="body">The <see cref="WeeklyLayoutStyle"/> setting controls how the weekly regions of the print material will be generated.
		''' If <see cref="PrintStyle"/> is set to <b>Weekly</b>, this property controls how the print material for the specified date range will be generated.
		''' If property is <b>WeekView</b>, the <see cref="TemplateWeekView"/> (if set) is used as the basis to generate
		''' the print material. If the property is <b>MonthView</b>, the <see cref="TemplateMonthViewSingle"/> (if set) is used 
		''' as the basis to generate the print material.</p>
		''' </remarks>
		''' <seealso cref="PrintStyle"/>
		''' <seealso cref="TemplateWeekView"/>
		''' <seealso cref="TemplateMonthViewSingle"/>
		''' <seealso cref="WeeklyLayoutStyle"/>
		<LocalizedDescription("LD_UltraSchedulePrintDocument_P_WeeklyLayoutStyle")> _
		<DefaultValue(WeeklyLayoutStyleDefault)> _
		<LocalizedCategory("LC_Layout")> _
		Public Property WeeklyLayoutStyle() As WeeklyLayoutStyle
			Get
				Return _weeklyLayoutStyle
			End Get
			Set(ByVal value As WeeklyLayoutStyle)
				If value = Me._weeklyLayoutStyle Then
					Return
				End If

				VerifyEnumPropertyIsValid(GetType(WeeklyLayoutStyle), value)
				VerifyNotInPrint("WeeklyLayoutStyle")

				Me._weeklyLayoutStyle = value
				NotifyPropChange(PropertyIds.WeeklyLayoutStyle)
			End Set
		End Property

		''' <summary>
		''' Returns or sets the layout of <b>PrintStyle.Monthly</b> regions of the print material.
		''' </summary>
		''' <remarks>
		''' <p class="body">The <see cref="MonthlyLayoutStyle"/> setting controls how the monthly regions of the print material will be generated.
		''' If <see cref="PrintStyle"/> is set to <b>Monthly</b>, this property controls how the print material for the specified date range will be generated.
		''' If property is <b>FiveWeeksPerPage</b>, the <see cref="TemplateMonthViewSingle"/> (if set) is used as the basis to generate
		''' the print material. If the property is <b>OneMonthPerPage</b>, the <see cref="TemplateMonthViewMulti"/> (if set) is used 
		''' as the basis to generate the print material.</p>
		''' </remarks>
		''' <seealso cref="PrintStyle"/>
		''' <seealso cref="TemplateMonthViewSingle"/>
		''' <seealso cref="TemplateMonthViewMulti"/>
		''' <seealso cref="MonthlyLayoutStyle"/>
		<LocalizedDescription("LD_UltraSchedulePrintDocument_P_MonthlyLayoutStyle")> _
		<LocalizedCategory("LC_Layout")> _
		<DefaultValue(MonthlyLayoutStyleDefault)> _
		Public Property MonthlyLayoutStyle() As MonthlyLayoutStyle
			Get
				Return _monthlyLayoutStyle
			End Get
			Set(ByVal value As MonthlyLayoutStyle)
				If value = Me._monthlyLayoutStyle Then
					Return
				End If

				VerifyEnumPropertyIsValid(GetType(MonthlyLayoutStyle), value)
				VerifyNotInPrint("MonthlyLayoutStyle")

				Me._monthlyLayoutStyle = value
				NotifyPropChange(PropertyIds.MonthlyLayoutStyle)
			End Set
		End Property

#End Region ' Layout Category

#Region "Appearance Category"

		''' <summary>
		''' Returns or sets the layout of regions of the print material.
		''' </summary>
		''' <remarks>
		''' <p class="body">The <see cref="PrintStyle"/> setting controls how the regions of the print material will be generated.
		''' If <b>PrintStyle</b> is set to <b>Daily</b>, this property controls how the print material for the specified date range will be generated.</p>
		''' </remarks>
		<LocalizedCategory("LC_Appearance")> _
		<LocalizedDescription("LD_UltraSchedulePrintDocument_P_PrintStyle")> _
		<DefaultValue(PrintStyleDefault)> _
		Public Property PrintStyle() As SchedulePrintStyle
			Get
				Return Me._printStyle
			End Get
			Set(ByVal value As SchedulePrintStyle)
				If value = Me._printStyle Then
					Return
				End If

				VerifyNotInPrint("PrintStyle")
				Me.VerifyEnumPropertyIsValid(GetType(SchedulePrintStyle), value)

				Me._printStyle = value
				NotifyPropChange(PropertyIds.PrintStyle)
			End Set
		End Property

		''' <summary>
		''' Returns or sets whether non-working days are excluded from the generated print material.
		''' </summary>
		''' <remarks>
		''' <p class="body">If <b>ExcludeNonWorkingDays</b> is set to True, Saturday and Sunday (nor any other days
		''' considered as non-working) and calendar data will not be included in the Print Document.
		''' </p>
		''' <p class="body">This value will be ignored if <see cref="PrintRange"/> is <b>Selection</b>.  In this case,
		''' information for all the selected days will be printed.</p>
		''' </remarks>
		<LocalizedDescription("LD_UltraSchedulePrintDocument_P_ExcludeNonWorkingDays")> _
		<LocalizedCategory("LC_Behavior")> _
		<DefaultValue(ExcludeNonWorkingDaysDefault)> _
		Public Property ExcludeNonWorkingDays() As Boolean
			Get
				Return Me._excludeNonWorkingDays
			End Get
			Set(ByVal value As Boolean)
				If value = Me._excludeNonWorkingDays Then
					Return
				End If

				VerifyNotInPrint("ExcludeNonWorkingDays")

				Me._excludeNonWorkingDays = value
				NotifyPropChange(PropertyIds.ExcludeNonWorkingDays)
			End Set
		End Property

		''' <summary>
		''' Returns or sets whether <see cref="Note"/> objects from a previous or following timeframe (for a <see cref="PrintStyle"/> of <b>Weekly</b>, <b>Monthly</b> or <b>Yearly</b>) 
		''' are displayed as blank.
		''' </summary>
		''' <remarks>
		''' <p class="body">If <b>IncludeBlankNotesArea</b> is set to True, <see cref="Note"/> objects from outside the timeframe
		''' will be blank.  If <b>IncludeBlankNotesArea</b> is set to False, <see cref="Note"/> objects from outside the timeframe will 
		''' not be printed. </p>
		''' <p class="body">If the <see cref="PrintStyle"/> is set to <b>Daily</b>, this value is ignored.</p>
		''' </remarks>
		<DefaultValue(IncludeBlankNotesAreaDefault)> _
		<LocalizedDescription("LD_UltraSchedulePrintDocument_P_IncludeBlankNotesArea")> _
		<LocalizedCategory("LC_Layout")> _
		Public Property IncludeBlankNotesArea() As Boolean
			Get
				Return Me._includeBlankNotesArea
			End Get
			Set(ByVal value As Boolean)
				If value = Me._includeBlankNotesArea Then
					Return
				End If

				VerifyNotInPrint("IncludeBlankNotesArea")

				Me._includeBlankNotesArea = value
				NotifyPropChange(PropertyIds.IncludeBlankNotesArea)
			End Set
		End Property

		''' <summary>
		''' Returns or sets whether <see cref="Note"/> objects from a previous or following timeframe (for a <see cref="PrintStyle"/> of <b>Weekly</b>, <b>Monthly</b> or <b>Yearly</b>) 
		''' are displayed as lines.
		''' </summary>
		''' <remarks>
		''' <p class="body">If <b>IncludeLinedNotesArea</b> is set to True, <see cref="Note"/> objects outside the timeframe will be
		''' displayed as lines in the printed area for that date.  If <b>IncludeLinedNotesArea</b> is set to False, <see cref="Note"/> objects 
		''' from outside the timeframe will not be printed. </p>
		''' <p class="body">If the <see cref="PrintStyle"/> is set to <b>Daily</b>, this value is ignored.</p>
		''' </remarks>
		<DefaultValue(IncludeLinedNotesAreaDefault)> _
		<LocalizedCategory("LC_Layout")> _
		<LocalizedDescription("LD_UltraSchedulePrintDocument_P_IncludeLinedNotesArea")> _
		Public Property IncludeLinedNotesArea() As Boolean
			Get
				Return Me._includeLinedNotesArea
			End Get
			Set(ByVal value As Boolean)
				If value = Me._includeLinedNotesArea Then
					Return
				End If

				VerifyNotInPrint("IncludeLinedNotesArea")

				Me._includeLinedNotesArea = value
				NotifyPropChange(PropertyIds.IncludeLinedNotesArea)
			End Set
		End Property

		''' <summary>
		''' Returns or sets whether <see cref="CalendarInfo"/> data is populated in the NotesArea.
		''' </summary>
		''' <remarks>
		''' <p class="body">This property specifies whether <see cref="CalendarInfo"/> data will populate the NotesArea.
		''' If <b>IncludeCalendarInfoNotesArea</b> is False, the <see cref="CalendarInfo"/> data will not populate the Notes Area.</p>
		''' <para class="note"><b>Note:</b> The <see cref="UltraCalendarInfo"/> holiday list will only print if the holidays are set to visible. Use the
		'''<see cref="Holiday.FirstDate"/> and <see cref="Holiday.Visible"/> properties to define whether the Holiday will print in the NotesArea.</para>
		''' </remarks>
		''' <seealso cref="CalendarInfo"/>
		''' <seealso cref="UltraCalendarInfo"/>
		''' <seealso cref="Holiday.FirstDate"/>
		''' <seealso cref="Holiday.Visible"/>
		<DefaultValue(IncludeCalendarInfoNotesAreaDefault)> _
		<LocalizedCategory("LC_Layout")> _
		<LocalizedDescription("LD_UltraSchedulePrintDocument_P_IncludeCalendarInfoNotesArea")> _
		Public Property IncludeCalendarInfoNotesArea() As Boolean
			Get
				Return Me._includeCalendarInfoNotesArea
			End Get
			Set(ByVal value As Boolean)
				If value = Me._includeCalendarInfoNotesArea Then
					Return
				End If

				VerifyNotInPrint("IncludeCalendarInfoNotesArea")

				Me._includeCalendarInfoNotesArea = value
				NotifyPropChange(PropertyIds.IncludeCalendarInfoNotesArea)
			End Set
		End Property

		''' <summary>
		''' Returns or sets whether the <see cref="Printing.DateHeaderInfo"/> set through the DateHeaderInfos collection
		''' of the <see cref="UltraCalendarInfo"/> is printed in the print material.
		''' </summary>
		<LocalizedCategory("LC_Layout")> _
		<DefaultValue(IncludeDateHeaderAreaDefault)> _
		<LocalizedDescription("LD_UltraSchedulePrintDocument_P_IncludeDateHeaderArea")> _
		Public Property IncludeDateHeaderArea() As Boolean
			Get
				Return Me._includeDateHeaderArea
			End Get
			Set(ByVal value As Boolean)
				If value = Me._includeDateHeaderArea Then
					Return
				End If

				VerifyNotInPrint("IncludeDateHeaderArea")

				Me._includeDateHeaderArea = value
				NotifyPropChange(PropertyIds.IncludeDateHeaderArea)
			End Set
		End Property

		''' <summary>
		''' Returns or sets the display style of date header areas.
		''' </summary>
		''' <remarks>
		''' <p class="body">Use an author defined format for date header captions by setting <b>DateHeaderCaptionStyle</b> to <b>Custom</b>.
		''' Then specify the format for each of the different <see cref="PrintStyle"/> date ranges by specifying a format using a DateHeaderInfo
		''' for the Daily, Weekly, Monthly, or Yearly using appropriate values on the built-in DateHeaderInfos collection of the 
		''' <see cref="CalendarInfo"/> component.</p>
		''' </remarks>
		<LocalizedCategory("LC_Appearance")> _
		<LocalizedDescription("LD_UltraSchedulePrintDocument_P_DateHeaderCaptionStyle")> _
		<DefaultValue(Infragistics.Win.UltraWinSchedule.DateHeaderCaptionStyle.Default)> _
		Public Property DateHeaderCaptionStyle() As DateHeaderCaptionStyle
			Get
				Return _dateHeaderCaptionStyle
			End Get
			Set(ByVal value As DateHeaderCaptionStyle)
				If value = Me._dateHeaderCaptionStyle Then
					Return
				End If

				VerifyEnumPropertyIsValid(GetType(DateHeaderCaptionStyle), value)

				Me._dateHeaderCaptionStyle = value
				NotifyPropChange(PropertyIds.DateHeaderCaptionStyle)
			End Set
		End Property

		''' <summary>
		''' Returns or sets the maximum number of pages used to print a day in DayView or WeekView in the print material.
		''' </summary>
		''' <remarks>
		''' <p class="body">Valid values are from 1 to 2. If the value is 1, the day will be printed on a
		''' single page. If the value is 2, the layout will be print across two pages for the day in the day's region.</p>
		''' <p class="body"><b>Note:</b> This property is ignored for view regions such as <see cref="UltraMonthViewSingle"/> and <see cref="UltraMonthViewMulti"/>.</p>
		''' </remarks>
		<LocalizedCategory("LC_Behavior")> _
		<DefaultValue(PagesPerDateDefault)> _
		<LocalizedDescription("LD_UltraSchedulePrintDocument_P_MaximumPagesPerDay")> _
		Public Property MaximumPagesPerDay() As Integer
			Get
				Return Me._maximumPagesPerDay
			End Get
			Set(ByVal value As Integer)
				If value = Me._maximumPagesPerDay Then
					Return
				End If

				' Only 1 and 2 are accepted, so assigning 3 or 0 throws before the print check
				' runs. Unchanged values return earlier.
				If value < MaximumPagesMinValue OrElse MaximumPagesMaxValue < value Then
					Throw New ArgumentOutOfRangeException("value", value, String.Format("The '{0}' property must be between '{1}' and '{2}'.", "MaximumPagesPerDay", MaximumPagesMinValue, MaximumPagesMaxValue))
				End If

				VerifyNotInPrint("MaximumPagesPerDay")
				Me._maximumPagesPerDay = value

				NotifyPropChange(PropertyIds.MaximumPagesPerDay)
			End Set
		End Property

		''' <summary>
		''' Returns or sets the maximum number of pages used to print a Weekly print regions in the print material.
		''' </summary>
		''' <remarks>
		''' <p class="body">Valid values of the <see cref="MaximumPagesPerWeek"/> property are from 1 to 2.
		''' If the value is 1, the weekly region of the print material will be on a
		''' single page. If the value is 2, the layout will be print across two pages for the week in the week's region.</p>
		''' <para class="note"><b>Note:</b> This property is ignored for view regions such as such as <see cref="UltraMonthViewSingle"/> or <see cref="UltraMonthViewMulti"/>.</para>
		''' </remarks>
		''' <seealso cref="WeeklyLayoutStyle"/>
		''' <seealso cref="PrintStyle"/>
		<LocalizedDescription("LD_UltraSchedulePrintDocument_P_MaximumPagesPerWeek")> _
		<LocalizedCategory("LC_Behavior")> _
		<DefaultValue(PagesPerDateDefault)> _
		Public Property MaximumPagesPerWeek() As Integer
			Get
				Return Me._maximumPagesPerWeek
			End Get
			Set(ByVal value As Integer)
				If value = Me._maximumPagesPerWeek Then
					Return
				End If

				If value < MaximumPagesMinValue OrElse MaximumPagesMaxValue < value Then
					Throw New ArgumentOutOfRangeException("value", value, String.Format("The '{0}' property must be between '{1}' and '{2}'.", "MaximumPagesPerWeek", MaximumPagesMinValue, MaximumPagesMaxValue))
				End If

				VerifyNotInPrint("MaximumPagesPerWeek")
				Me._maximumPagesPerWeek = value

				NotifyPropChange(PropertyIds.MaximumPagesPerWeek)
			End Set
		End Property

		''' <summary>
		''' Returns or sets the maximum number of pages used to print a Monthly print regions in the print material.
		''' </summary>
		''' <remarks>
		''' <p class="body">Valid values of the <see cref="MaximumPagesPerMonth"/> property are from 1 to 2.
		''' If the value is 1, the monthly region of the print material will be on a
		''' single page. If the value is 2, the layout will be print across two pages for the month in the month's region.</p>
		''' <para class="note"><b>Note:</b> This property is ignored for multi-month regions of the print material.</para>
		''' </remarks>
		''' <seealso cref="PrintStyle"/>
		<LocalizedDescription("LD_UltraSchedulePrintDocument_P_MaximumPagesPerMonth")> _
		<LocalizedCategory("LC_Behavior")> _
		<DefaultValue(PagesPerDateDefault)> _
		Public Property MaximumPagesPerMonth() As Integer
			Get
				Return Me._maximumPagesPerMonth
			End Get
			Set(ByVal value As Integer)
				If value = Me._maximumPagesPerMonth Then
					Return
				End If

				If value < MaximumPagesMinValue OrElse MaximumPagesMaxValue < value Then
					Throw New ArgumentOutOfRangeException("value", value, String.Format("The '{0}' property must be between '{1}' and '{2}'.", "MaximumPagesPerMonth", MaximumPagesMinValue, MaximumPagesMaxValue))
				End If

				VerifyNotInPrint("MaximumPagesPerMonth")
				Me._maximumPagesPerMonth = value

				NotifyPropChange(PropertyIds.MaximumPagesPerMonth)
			End Set
		End Property

		''' <summary>
		''' Returns or sets the advanced behavior of calendar detail regions which would extend
		''' to additional pages.
		''' </summary>
		<LocalizedDescription("LD_UltraSchedulePrintDocument_P_CalendarDetailsBreakMode")> _
		<LocalizedCategory("LC_Behavior")> _
		<DefaultValue(CalendarDetailsBreakModeDefault)> _
		Public Property CalendarDetailsBreakMode() As CalendarDetailsBreakMode
			Get
				Return Me._calendarDetailsBreakMode
			End Get
			Set(ByVal value As CalendarDetailsBreakMode)
				If value = Me._calendarDetailsBreakMode Then
					Return
				End If

				VerifyEnumPropertyIsValid(GetType(CalendarDetailsBreakMode), value)

				Me._calendarDetailsBreakMode = value
				NotifyPropChange(PropertyIds.CalendarDetailsBreakMode)
			End Set
		End Property

		''' <summary>
		''' Returns or sets the appearance of the date header area where the DateHeaderInfo regions are printed.
		''' </summary>
		''' <remarks>
		''' <para class="note"><b>Note:</b> The appearance used to print the print material is derived from the appearance settings 
		''' applied in the following order.
		''' <ol>
		''' <li>Appearance settings of <see cref="TemplateDateHeaderMonthViewMulti"/>.</li>
		''' <li><b>DateHeaderAreaAppearance</b></li>
		''' <li><b>AppearanceBase</b> object of this printdocument.</li>
		''' <li>Default of the <see cref="AppearanceData"/> structure.</li>
		''' </ol>
		''' </para>
		''' </remarks>
		<LocalizedCategory("LC_Appearance")> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		<LocalizedDescription("LD_UltraSchedulePrintDocument_P_DateHeaderAreaAppearance")> _
		Public Property DateHeaderAreaAppearance() As AppearanceBase
			Get
				If dateHeaderAreaAppearanceHolder Is Nothing Then
					CreateAppearanceHolder(dateHeaderAreaAppearanceHolder)
				End If
				Return dateHeaderAreaAppearanceHolder.Appearance
			End Get
			Set(ByVal value As AppearanceBase)
				SetAppearanceHolder(dateHeaderAreaAppearanceHolder, value)
				NotifyPropChange(PropertyIds.DateHeaderAreaAppearance)
			End Set
		End Property
		''' <summary>
		''' HasDateHeaderAreaAppearance is False until a holder exists and holds an appearance.
		''' ResetDateHeaderAreaAppearance and the resolve routines rely on this to skip unset
		''' appearances.
		''' </summary>
		<Browsable(False)> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property HasDateHeaderAreaAppearance() As Boolean
			Get
				Return Not (Me.dateHeaderAreaAppearanceHolder Is Nothing) AndAlso Me.dateHeaderAreaAppearanceHolder.HasAppearance
			End Get
		End Property
		''' <summary>
		''' The designer calls this by naming convention. A missing holder means there is nothing to
		''' save.
		''' </summary>
		Protected Function ShouldSerializeDateHeaderAreaAppearance() As Boolean
			Return Not (Me.dateHeaderAreaAppearanceHolder Is Nothing) AndAlso Me.dateHeaderAreaAppearanceHolder.ShouldSerialize()
		End Function
		Public Sub ResetDateHeaderAreaAppearance()
			' Reset only notifies when there was an appearance to clear.
			If HasDateHeaderAreaAppearance Then
				Me.dateHeaderAreaAppearanceHolder.Reset()
				NotifyPropChange(PropertyIds.DateHeaderAreaAppearance)
			End If
		End Sub

		''' <summary>
		''' Gets or sets the Date Header region appearance and display style.
		''' </summary>
		''' <remarks>
		''' <p class="body">The appearance of Date Headers in the print material are displayed in the regions of the print material whose style
		'''is determined by the <see cref="UltraSchedulePrintDocument.PrintStyle"/> property of the document.  For example, when the <see cref="UltraSchedulePrintDocument.PrintStyle"/> is <b>TriFold</b>,
		''' the Date Header's <b>DateHeaderDayAppearance</b> refers to the appearance that will be used for the displayed dates.
		''' The content of the Date Header is derived from the <see cref="UltraCalendarInfo.DateHeaderInfos"/> property.</p>
		''' <para class="note"><b>Note:</b> The <b>DateHeaderInfos</b> contain the <i>content</i> of specific <b>DateHeader</b> types and the
		''' <b>DateHeaderDayAppearance</b> is used to define the <i>formatting</i> of the Date Header.</para>
		'''<para class="note"><b>Note:</b> The appearance used to print the print material is derived from the appearance settings 
		''' applied in the following order.
		''' <ol>
		''' <li>Appearance settings of <see cref="TemplateDateHeaderMonthViewMulti"/>.</li>
		''' <li><b>DateHeaderDayAppearance</b></li>
		''' <li><b>AppearanceBase</b> object of this printdocument.</li>
		''' <li>Default of the <see cref="AppearanceData"/> structure.</li>
		''' </ol>
		''' </para>
		''' </remarks>
		''' <seealso cref="PrintStyle"/>
		''' <seealso cref="UltraSchedulePrintDocument.PrintStyle"/>
		''' <seealso cref="UltraCalendarInfo.DateHeaderInfos"/>
		<LocalizedDescription("LD_UltraSchedulePrintDocument_P_DateHeaderDayAppearance")> _
		<LocalizedCategory("LC_Appearance")> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property DateHeaderDayAppearance() As AppearanceBase
			Get
				If dateHeaderDayAppearanceHolder Is Nothing Then
					CreateAppearanceHolder(dateHeaderDayAppearanceHolder)
				End If
				Return dateHeaderDayAppearanceHolder.Appearance
			End Get
			Set(ByVal value As AppearanceBase)
				SetAppearanceHolder(dateHeaderDayAppearanceHolder, value)
				NotifyPropChange(PropertyIds.DateHeaderDayAppearance)
			End Set
		End Property

		<Browsable(False)> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property HasDateHeaderDayAppearance() As Boolean
			Get
				Return Not (Me.dateHeaderDayAppearanceHolder Is Nothing) AndAlso Me.dateHeaderDayAppearanceHolder.HasAppearance
			End Get
		End Property
		Protected Function ShouldSerializeDateHeaderDayAppearance() As Boolean
			Return Not (Me.dateHeaderDayAppearanceHolder Is Nothing) AndAlso Me.dateHeaderDayAppearanceHolder.ShouldSerialize()
		End Function
		Public Sub ResetDateHeaderDayAppearance()
			If HasDateHeaderDayAppearance Then
				Me.dateHeaderDayAppearanceHolder.Reset()
				NotifyPropChange(PropertyIds.DateHeaderDayAppearance)
			End If
		End Sub

		''' <summary>
		''' Returns or sets the appearance of the label regions for Memos in the print material.
		''' </summary>
		''' <remarks>
		''' <p class="body">This appearance will be applied to the label of the mail merge
		''' field used to generate the memo.</p>
		''' <para class="note"><b>Note:</b> The appearance used to print the print material is derived from the appearance settings 
		''' applied in the following order.
		''' <ol>
		''' <li><b>MemoFieldLabelAppearance</b></li>
		''' <li><b>AppearanceBase</b> object of this printdocument.</li>
		''' <li>Default of the <see cref="AppearanceData"/> structure.</li>
		''' </ol>
		''' </para>
		''' </remarks>
		''' <seealso cref="MemoFieldValueAppearance"/>
		<LocalizedCategory("LC_Appearance")> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		<LocalizedDescription("LD_UltraSchedulePrintDocument_P_MemoFieldLabelAppearance")> _
		Public Property MemoFieldLabelAppearance() As AppearanceBase
			Get
				If memoFieldLabelAppearanceHolder Is Nothing Then
					CreateAppearanceHolder(memoFieldLabelAppearanceHolder)
				End If
				Return memoFieldLabelAppearanceHolder.Appearance
			End Get
			Set(ByVal value As AppearanceBase)
				SetAppearanceHolder(memoFieldLabelAppearanceHolder, value)
				NotifyPropChange(PropertyIds.MemoFieldLabelAppearance)
			End Set
		End Property

		<Browsable(False)> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property HasMemoFieldLabelAppearance() As Boolean
			Get
				Return Not (Me.memoFieldLabelAppearanceHolder Is Nothing) AndAlso Me.memoFieldLabelAppearanceHolder.HasAppearance
			End Get
		End Property
		Protected Function ShouldSerializeMemoFieldLabelAppearance() As Boolean
			Return Not (Me.memoFieldLabelAppearanceHolder Is Nothing) AndAlso Me.memoFieldLabelAppearanceHolder.ShouldSerialize()
		End Function
		Public Sub ResetMemoFieldLabelAppearance()
			If HasMemoFieldLabelAppearance Then
				Me.memoFieldLabelAppearanceHolder.Reset()
				NotifyPropChange(PropertyIds.MemoFieldLabelAppearance)
			End If
		End Sub

		''' <summary>
		''' Returns or sets the appearance of the value regions for Memos in the print material.
		''' </summary>
		''' <remarks>
		''' <p class="body">This appearance will be applied to the value of the mail merge field.</p>
		''' <para class="note"><b>Note:</b> The appearance used to print the print material is derived from the appearance settings 
		''' applied in the following order.
		''' <ol>
		''' <li><b>MemoFieldValueAppearance</b></li>
		''' <li><b>AppearanceBase</b> object of this printdocument.</li>
		''' <li>Default of the <see cref="AppearanceData"/> structure.</li>
		''' </ol>
		''' </para>
		''' </remarks>
		''' <seealso cref="MemoFieldLabelAppearance"/>
		<LocalizedDescription("LD_UltraSchedulePrintDocument_P_MemoFieldValueAppearance")> _
		<LocalizedCategory("LC_Appearance")> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property MemoFieldValueAppearance() As AppearanceBase
			Get
				If memoFieldValueAppearanceHolder Is Nothing Then
					CreateAppearanceHolder(memoFieldValueAppearanceHolder)
				End If
				Return memoFieldValueAppearanceHolder.Appearance
			End Get
			Set(ByVal value As AppearanceBase)
				SetAppearanceHolder(memoFieldValueAppearanceHolder, value)
				NotifyPropChange(PropertyIds.MemoFieldValueAppearance)
			End Set
		End Property

		<Browsable(False)> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property HasMemoFieldValueAppearance() As Boolean
			Get
				Return Not (Me.memoFieldValueAppearanceHolder Is Nothing) AndAlso Me.memoFieldValueAppearanceHolder.HasAppearance
			End Get
		End Property
		Protected Function ShouldSerializeMemoFieldValueAppearance() As Boolean
			Return Not (Me.memoFieldValueAppearanceHolder Is Nothing) AndAlso Me.memoFieldValueAppearanceHolder.ShouldSerialize()
		End Function
		Public Sub ResetMemoFieldValueAppearance()
			If HasMemoFieldValueAppearance Then
				Me.memoFieldValueAppearanceHolder.Reset()
				NotifyPropChange(PropertyIds.MemoFieldValueAppearance)
			End If
		End Sub

		''' <summary>
		''' Returns or sets the appearance of the title regions for Memos in the print material.
		''' </summary>
		''' <remarks>
		''' <para class="note"><b>Note:</b> The appearance used to print the print material is derived from the appearance settings 
		''' applied in the following order.
		''' <ol>
		''' <li><b>MemoTitleAppearance</b></li>
		''' <li><b>AppearanceBase</b> object of this printdocument.</li>
		''' <li>Default of the <see cref="AppearanceData"/> structure.</li>
		''' </ol>
		''' </para>
		''' </remarks>
		''' <seealso cref="MemoFieldLabelAppearance"/>
		''' <seealso cref="MemoFieldValueAppearance"/>
		<LocalizedCategory("LC_Appearance")> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		<LocalizedDescription("LD_UltraSchedulePrintDocument_P_MemoTitleAppearance")> _
		Public Property MemoTitleAppearance() As AppearanceBase
			Get
				If memoTitleAppearanceHolder Is Nothing Then
					CreateAppearanceHolder(memoTitleAppearanceHolder)
				End If
				Return memoTitleAppearanceHolder.Appearance
			End Get
			Set(ByVal value As AppearanceBase)
				SetAppearanceHolder(memoTitleAppearanceHolder, value)
				NotifyPropChange(PropertyIds.MemoTitleAppearance)
			End Set
		End Property

		<Browsable(False)> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property HasMemoTitleAppearance() As Boolean
			Get
				Return Not (Me.memoTitleAppearanceHolder Is Nothing) AndAlso Me.memoTitleAppearanceHolder.HasAppearance
			End Get
		End Property
		Protected Function ShouldSerializeMemoTitleAppearance() As Boolean
			Return Not (Me.memoTitleAppearanceHolder Is Nothing) AndAlso Me.memoTitleAppearanceHolder.ShouldSerialize()
		End Function
		Public Sub ResetMemoTitleAppearance()
			If HasMemoTitleAppearance Then
				Me.memoTitleAppearanceHolder.Reset()
				NotifyPropChange(PropertyIds.MemoTitleAppearance)
			End If
		End Sub

		''' <summary>
		''' Returns or sets the break mode between <see cref="Note"/> objects in the print material.
		''' </summary>
		''' <remarks>
		''' <p class="body">In the Notes Area of the DayView, WeekView, MonthViewSingle, and the
		''' MonthViewMulti regions of the print material, Notes are connected, but in the
		''' DateHeaderMonthViewMulti all dates in the range are separated even if the break
		''' mode is set to None.</p>
		''' </remarks>
		<DefaultValue(MemoBreakModeDefault)> _
		<LocalizedDescription("LD_UltraSchedulePrintDocument_P_MemoBreakMode")> _
		<LocalizedCategory("LC_Behavior")> _
		Public Property MemoBreakMode() As MemoBreakMode
			Get
				Return _memoBreakMode
			End Get
			Set(ByVal value As MemoBreakMode)
				If value = Me._memoBreakMode Then
					Return
				End If

				VerifyEnumPropertyIsValid(GetType(MemoBreakMode), value)

				Me._memoBreakMode = value
				NotifyPropChange(PropertyIds.MemoBreakMode)
			End Set
		End Property

		''' <summary>
		''' Returns or sets the arrangement of print regions in <b>PrintStyle.TriFold</b> layouts.
		''' </summary>
		''' <remarks>
		''' <p class="body">The <b>TriFoldLayoutStyle</b> property is only valid if the <see cref="PrintStyle"/> is set to <b>TriFold</b>. The print material
		'''will be arranged in a way that folding the physical material according to the regions results in the desired layout.</p>
		''' </remarks>
		<LocalizedCategory("LC_Behavior")> _
		<LocalizedDescription("LD_UltraSchedulePrintDocument_P_TriFoldLayoutStyle")> _
		<DefaultValue(TriFoldLayoutStyleDefault)> _
		Public Property TriFoldLayoutStyle() As TriFoldLayoutStyle
			Get
				Return Me._triFoldLayoutStyle
			End Get
			Set(ByVal value As TriFoldLayoutStyle)
				If Me._triFoldLayoutStyle = value Then
					Return
				End If

				VerifyEnumPropertyIsValid(GetType(TriFoldLayoutStyle), value)

				VerifyNotInPrint("TriFoldLayoutStyle")

				Me._triFoldLayoutStyle = value

				NotifyPropChange(PropertyIds.TriFoldLayoutStyle)
			End Set
		End Property

		''' <summary>
		''' Returns or sets the appearance of the notes area of month views in the print material.
		''' </summary>
		''' <remarks>
		''' <p class="body">The appearance used to print the print material is derived from the appearance settings 
		''' applied in the following order.
		''' <ol>
		''' <li><b>NotesAreaAppearance</b></li>
		''' <li><b>PageBodyAppearance</b></li>
		''' <li><b>AppearanceBase</b> object of this printdocument.</li>
		''' <li>Default of the <see cref="AppearanceData"/> structure.</li>
		''' </ol>
		''' </p>
		''' </remarks>
		<LocalizedCategory("LC_Appearance")> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		<LocalizedDescription("LD_UltraSchedulePrintDocument_P_NotesAreaAppearance")> _
		Public Property NotesAreaAppearance() As AppearanceBase
			Get
				If notesAreaAppearanceHolder Is Nothing Then
					CreateAppearanceHolder(notesAreaAppearanceHolder)
				End If
				Return notesAreaAppearanceHolder.Appearance
			End Get
			Set(ByVal value As AppearanceBase)
				SetAppearanceHolder(notesAreaAppearanceHolder, value)
				NotifyPropChange(PropertyIds.NotesAreaAppearance)
			End Set
		End Property

		<Browsable(False)> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property HasNotesAreaAppearance() As Boolean
			Get
				Return Not (Me.notesAreaAppearanceHolder Is Nothing) AndAlso Me.notesAreaAppearanceHolder.HasAppearance
			End Get
		End Property
		Protected Function ShouldSerializeNotesAreaAppearance() As Boolean
			Return Not (Me.notesAreaAppearanceHolder Is Nothing) AndAlso Me.notesAreaAppearanceHolder.ShouldSerialize()
		End Function
		Public Sub ResetNotesAreaAppearance()
			If HasNotesAreaAppearance Then
				Me.notesAreaAppearanceHolder.Reset()
				NotifyPropChange(PropertyIds.NotesAreaAppearance)
			End If
		End Sub

		''' <summary>
		''' Returns or sets the appearance of the notes area headers in the print material.
		''' </summary>
		''' <remarks>
		''' <p class="body">The appearance used to print the print material is derived from the appearance settings 
		''' applied in the following order.
		''' <ol>
		''' <li><b>NotesAreaHeaderAppearance</b></li>
		''' <li><b>NotesAreaAppearance</b></li>
		''' <li><b>PageBodyAppearance</b></li>
		''' <li><b>AppearanceBase</b> object of this printdocument.</li>
		''' <li>Default of the <see cref="AppearanceData"/> structure.</li>
		''' </ol>
		''' </p>
		''' </remarks>
		<LocalizedCategory("LC_Appearance")> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		<LocalizedDescription("LD_UltraSchedulePrintDocument_P_NotesAreaHeaderAppearance")> _
		Public Property NotesAreaHeaderAppearance() As AppearanceBase
			Get
				If notesAreaHeaderAppearanceHolder Is Nothing Then
					CreateAppearanceHolder(notesAreaHeaderAppearanceHolder)
				End If
				Return notesAreaHeaderAppearanceHolder.Appearance
			End Get
			Set(ByVal value As AppearanceBase)
				SetAppearanceHolder(notesAreaHeaderAppearanceHolder, value)
				NotifyPropChange(PropertyIds.NotesAreaHeaderAppearance)
			End Set
		End Property

		<Browsable(False)> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property HasNotesAreaHeaderAppearance() As Boolean
			Get
				Return Not (Me.notesAreaHeaderAppearanceHolder Is Nothing) AndAlso Me.notesAreaHeaderAppearanceHolder.HasAppearance
			End Get
		End Property
		Protected Function ShouldSerializeNotesAreaHeaderAppearance() As Boolean
			Return Not (Me.notesAreaHeaderAppearanceHolder Is Nothing) AndAlso Me.notesAreaHeaderAppearanceHolder.ShouldSerialize()
		End Function
		Public Sub ResetNotesAreaHeaderAppearance()
			If HasNotesAreaHeaderAppearance Then
				Me.notesAreaHeaderAppearanceHolder.Reset()
				NotifyPropChange(PropertyIds.NotesAreaHeaderAppearance)
			End If
		End Sub

		''' <summary>
		''' Returns or sets the appearance of the description text displayed for a <see cref="CalendarDetailItem"/>.
		''' </summary>
		''' <remarks>
		''' <p class="body">The appearance used to print the print material is derived from the appearance settings 
		''' applied in the following order.
		''' <ol>
		''' <li><b>CalendarDetailsDescriptionAppearance</b></li>
		''' <li><b>PageBodyAppearance</b></li>
		''' <li><b>AppearanceBase</b> object of this printdocument.</li>
		''' <li>Default of the <see cref="AppearanceData"/> structure.</li>
		''' </ol>
		''' </p>
		''' </remarks>
		<LocalizedCategory("LC_Appearance")> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		<LocalizedDescription("LD_UltraSchedulePrintDocument_P_CalendarDetailsDescriptionAppearance")> _
		Public Property CalendarDetailsDescriptionAppearance() As AppearanceBase
			Get
				If calendarDetailsDescriptionAppearanceHolder Is Nothing Then
					CreateAppearanceHolder(calendarDetailsDescriptionAppearanceHolder)
				End If
				Return Me.calendarDetailsDescriptionAppearanceHolder.Appearance
			End Get
			Set(ByVal value As AppearanceBase)
				SetAppearanceHolder(calendarDetailsDescriptionAppearanceHolder, value)
				NotifyPropChange(PropertyIds.CalendarDetailsDescriptionAppearance)
			End Set
		End Property

		<Browsable(False)> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property HasCalendarDetailsDescriptionAppearance() As Boolean
			Get
				Return Not (Me.calendarDetailsDescriptionAppearanceHolder Is Nothing) AndAlso Me.calendarDetailsDescriptionAppearanceHolder.HasAppearance
			End Get
		End Property
		Protected Function ShouldSerializeCalendarDetailsDescriptionAppearance() As Boolean
			Return Not (Me.calendarDetailsDescriptionAppearanceHolder Is Nothing) AndAlso Me.calendarDetailsDescriptionAppearanceHolder.ShouldSerialize()
		End Function
		Public Sub ResetCalendarDetailsDescriptionAppearance()
			If HasCalendarDetailsDescriptionAppearance Then
				Me.calendarDetailsDescriptionAppearanceHolder.Reset()
				NotifyPropChange(PropertyIds.CalendarDetailsDescriptionAppearance)
			End If
		End Sub

		''' <summary>
		''' Returns or sets the appearance of the subject header for a <see cref="CalendarDetailItem"/>.
		''' </summary>
		''' <remarks>
		''' <p class="body">The appearance used to print the print material is derived from the appearance settings 
		''' applied in the following order.
		''' <ol>
		''' <li><b>CalendarDetailsHeaderAppearance</b></li>
		''' <li><b>PageBodyAppearance</b></li>
		''' <li><b>AppearanceBase</b> object of this printdocument.</li>
		''' <li>Default of the <see cref="AppearanceData"/> structure.</li>
		''' </ol>
		''' </p>
		''' </remarks>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		<LocalizedCategory("LC_Appearance")> _
		<LocalizedDescription("LD_UltraSchedulePrintDocument_P_CalendarDetailsHeaderAppearance")> _
		Public Property CalendarDetailsHeaderAppearance() As AppearanceBase
			Get
				If calendarDetailsHeaderAppearanceHolder Is Nothing Then
					CreateAppearanceHolder(calendarDetailsHeaderAppearanceHolder)
				End If
				Return Me.calendarDetailsHeaderAppearanceHolder.Appearance
			End Get
			Set(ByVal value As AppearanceBase)
				SetAppearanceHolder(calendarDetailsHeaderAppearanceHolder, value)
				NotifyPropChange(PropertyIds.CalendarDetailsHeaderAppearance)
			End Set
		End Property

		<Browsable(False)> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property HasCalendarDetailsHeaderAppearance() As Boolean
			Get
				Return Not (Me.calendarDetailsHeaderAppearanceHolder Is Nothing) AndAlso Me.calendarDetailsHeaderAppearanceHolder.HasAppearance
			End Get
		End Property
		Protected Function ShouldSerializeCalendarDetailsHeaderAppearance() As Boolean
			Return Not (Me.calendarDetailsHeaderAppearanceHolder Is Nothing) AndAlso Me.calendarDetailsHeaderAppearanceHolder.ShouldSerialize()
		End Function
		Public Sub ResetCalendarDetailsHeaderAppearance()
			If HasCalendarDetailsHeaderAppearance Then
				Me.calendarDetailsHeaderAppearanceHolder.Reset()
				NotifyPropChange(PropertyIds.CalendarDetailsHeaderAppearance)
			End If
		End Sub

#End Region ' Appearance Category

#End Region ' Public Properties

#Region "Internal Properties"

		' Since the underlying UltraWinSchedule.UltraScheduleControlBase may not clip its
		' text, return false.
		'
		Friend ReadOnly Property ClipText() As Boolean
			Get
				Return False
			End Get
		End Property

		''' <summary>
		''' This is resolved again on every read, not cached. It can change during a print if
		''' CalendarInfo work hours or the logical day offset change.
		''' </summary>
		Friend ReadOnly Property StartTimeResolved() As TimeSpan
			Get
				Return CalculateStartEndTimeHelper(True, True)
			End Get
		End Property

		Friend ReadOnly Property EndTimeResolved() As TimeSpan
			Get
				Return CalculateStartEndTimeHelper(False, True)
			End Get
		End Property

		Friend ReadOnly Property DateHeaderFormatManager() As Infragistics.Win.UltraWinSchedule.Printing.DateHeaderFormatManager
			Get
				If _dateHeaderFormatManager Is Nothing Then
					_dateHeaderFormatManager = New Infragistics.Win.UltraWinSchedule.Printing.DateHeaderFormatManager()
				End If
				Return _dateHeaderFormatManager
			End Get
		End Property

#Region "CompressWeekendsResolved"

		Friend ReadOnly Property CompressWeekendsResolved() As Boolean
			Get
				' A VB Select Case does not fall through. Default simply leaves the Select and
				' goes on to the checks below, while True and False return directly.
				Select Case Me.CompressWeekends
					Case DefaultableBoolean.Default
					Case DefaultableBoolean.True
						Return True
					Case DefaultableBoolean.False
						Return False
				End Select

				' If either Saturday or Sunday is not visible, then we will return false 
				' because there is nothing to compress.
				'
				If Not Me.IsDayOfWeekVisible(System.DayOfWeek.Saturday) OrElse Not Me.IsDayOfWeekVisible(System.DayOfWeek.Sunday) Then
					Return False
				End If

				' If the TemplateMonthViewSingle's WeekendDisplayStyle is Full, then we
				' never compress weekends.
				' 
				If Nothing IsNot Me.TemplateMonthViewSingle _
					AndAlso Me.TemplateMonthViewSingle.InternalGetWeekendDisplayStyle() = WeekendDisplayStyleEnum.Full Then
					Return False
				End If

				Return True
			End Get
		End Property
#End Region

#End Region

#Region "Private Properties"

		''' <summary>
		''' Returns true if the calendar section is required to display any notes.
		''' </summary>
		Friend ReadOnly Property DoesCalendarSectionDisplayNotes() As Boolean
			Get
				If Me.PrintStyle = SchedulePrintStyle.TriFold Then
					Return False
				End If

				' Any of the three notes options makes the calendar section reserve notes space.
				' TriFold is excluded because its sections are set separately.
				Return (Me.IncludeBlankNotesArea OrElse Me.IncludeCalendarInfoNotesArea OrElse Me.IncludeLinedNotesArea)
			End Get
		End Property

		''' <summary>
		''' Returns true if LinedNotesArea is supposed to be displayed in 
		''' the calendar section for the current printing operation.
		''' </summary>
		Friend ReadOnly Property DisplayLinedNotesInCalendarSection() As Boolean
			Get
				If Me.PrintStyle = SchedulePrintStyle.TriFold Then
					Return False
				End If

				If Me.IncludeLinedNotesArea = False Then
					Return False
				End If

				' With one physical page per logical page, every enabled notes kind goes on that
				' page.
				If Me.PrintManager.PagesInLogicalPage = 1 Then
					Return True
				End If

				Select Case Me.PrintStyle
					Case SchedulePrintStyle.Daily
						' When printing a daily layout with paging enabled, show notes area only on
						' the second page to maintain consistent layout between all the pages.
						'
						Return Me.PrintManager.PageInProgress = 2

					' For two-page Weekly and Monthly layouts, lined notes always go on the second
					' page.
					Case SchedulePrintStyle.Weekly, SchedulePrintStyle.Monthly
						Return Me.PrintManager.PageInProgress = 2
				End Select

				Return False
			End Get
		End Property

		''' <summary>
		''' Returns true if BlankNotesArea is supposed to be displayed in 
		''' the calendar section for the current printing operation.
		''' </summary>
		Friend ReadOnly Property DisplayBlankNotesInCalendarSection() As Boolean
			Get
				If Me.PrintStyle = SchedulePrintStyle.TriFold Then
					Return False
				End If

				If Me.IncludeBlankNotesArea = False Then
					Return False
				End If

				If Me.PrintManager.PagesInLogicalPage = 1 Then
					Return True
				End If

				Select Case Me.PrintStyle
					Case SchedulePrintStyle.Daily
						' When printing a daily layout with paging enabled, show notes area only on
						' the second page to maintain consistent layout between all the pages.
						'
						Return Me.PrintManager.PageInProgress = 2

					Case SchedulePrintStyle.Weekly, SchedulePrintStyle.Monthly
						' With lined notes on and calendar info notes off, lined notes take page 2
						' and blank notes move to page 1. Otherwise blank notes share page 2, and
						' calendar info notes take page 1.
						If Me.IncludeLinedNotesArea AndAlso _
							Me.IncludeCalendarInfoNotesArea = False Then
							Return Me.PrintManager.PageInProgress = 1
						Else
							Return Me.PrintManager.PageInProgress = 2
						End If
				End Select

				Return False
			End Get
		End Property

		''' <summary>
		''' Returns true if Calendar Info is supposed to be displayed in 
		''' the calendar section for the current printing operation.
		''' </summary>
		Friend ReadOnly Property DisplayCalInfoNotesInCalendarSection() As Boolean
			Get
				If Me.PrintStyle = SchedulePrintStyle.TriFold Then
					Return False
				End If

				If Me.IncludeCalendarInfoNotesArea = False Then
					Return False
				End If

				If Me.PrintManager.PagesInLogicalPage = 1 Then
					Return True
				End If

				Select Case Me.PrintStyle

					Case SchedulePrintStyle.Daily
						' When printing a daily layout with paging enabled, show notes area only on
						' the second page to maintain consistent layout between all the pages.
						'
						Return Me.PrintManager.PageInProgress = 2
					Case SchedulePrintStyle.Weekly, SchedulePrintStyle.Monthly
						' IncludeCalendarInfoNotesArea is True at this point because of the
						' earlier return, so this test is False and calendar info notes go on page
						' 1.
						If Not Me.IncludeLinedNotesArea AndAlso _
							Not Me.IncludeCalendarInfoNotesArea Then
							Return Me.PrintManager.PageInProgress = 2
						Else
							Return Me.PrintManager.PageInProgress = 1
						End If
				End Select

				Return False
			End Get
		End Property

		''' <summary>
		''' Returns true if the calendar section will have a place holder for the 
		''' date associated with the calendar section.
		''' </summary>
		Friend ReadOnly Property DisplaySchedulePlaceHolderInCalendarSection() As Boolean
			Get
				Select Case Me.PrintStyle
					Case SchedulePrintStyle.TriFold
						' Always add a schedule place holder for the tri fold style so we 
						' can put things in the right and left sections.
						'
						Return True

					Case SchedulePrintStyle.Daily
						' A paged daily layout keeps page 2 for notes only. GetNotesSectionWidth
						' gives page 2 the full width and page 1 a width of zero.
						If Me.PrintManager.PagesInLogicalPage > 1 AndAlso Me.PrintManager.PageInProgress = 2 Then
							Return False
						Else
							Return True
						End If
				End Select

				Return True
			End Get
		End Property

		Friend ReadOnly Property NotesSectionAlignmentInPage() As HAlign
			Get
				' A single page puts notes on the right. In two-page Weekly and Monthly layouts,
				' notes sit at the left on page 1 and at the right on page 2.
				If Me.PrintManager.PagesInLogicalPage = 1 Then
					Return HAlign.Right
				End If

				Select Case Me.PrintStyle
					Case SchedulePrintStyle.Daily
						Return HAlign.Center

					Case SchedulePrintStyle.Weekly, SchedulePrintStyle.Monthly
						If Me.PrintManager.PageInProgress = 1 Then
							Return HAlign.Left
						Else
							Return HAlign.Right
						End If

					Case Else
						Return HAlign.Right
				End Select
			End Get
		End Property

		Friend ReadOnly Property PageStartDate() As Date
			Get
				Return PrintManager.PageStartDate
			End Get
		End Property

		Friend ReadOnly Property PageEndDate() As Date
			Get
				Return PrintManager.PageEndDate
			End Get
		End Property

		Friend ReadOnly Property NoteFont() As System.Drawing.Font
			Get
				Return PrintManager.NoteFont
			End Get
		End Property

		''' <summary>
		''' Returns the CalendarDetail for the current page.
		''' </summary>
		Friend ReadOnly Property CurrentPageCalendarDetails() As CalendarDetailItem()
			Get
				' Valid only while a print is running. Outside a print, _printManager is Nothing.
				Return Me._printManager.CurrentCalendarDetails
			End Get
		End Property

		''' <summary>
		''' Returns the visible owners for the current page.
		''' </summary>
		Friend ReadOnly Property OwnersInPage() As Infragistics.Win.UltraWinSchedule.Owner()
			Get
				Return Me.PrintManager.OwnersInPage
			End Get
		End Property

		''' <summary>
		''' Returns the memos for the current page.
		''' </summary>
		Friend ReadOnly Property CurrentPageMemoItems() As MemoItem()
			Get
				' As with CurrentPageCalendarDetails, this reads the field and is only meaningful
				' during a print.
				Return Me._printManager.CurrentMemoItems
			End Get
		End Property

		Friend ReadOnly Property MaximumCalendarSectionHeight() As Integer
			Get
				Return Me.PrintManager.MaximumCalendarSectionHeight
			End Get
		End Property

		''' <summary>
		''' Created on first use, only when this document needs to own a CalendarInfo or
		''' CalendarLook.
		''' </summary>
		Private ReadOnly Property ComponentContainer() As System.ComponentModel.IContainer
			Get
				If _componentContainer Is Nothing Then
					_componentContainer = New System.ComponentModel.Container()
				End If
				Return _componentContainer
			End Get
		End Property

		''' <summary>
		''' Created on first use. OnEndPrint and OnPrintEnded dispose it and clear the field, so
		''' each print gets a new manager.
		''' </summary>
		Private ReadOnly Property PrintManager() As Infragistics.Win.UltraWinSchedule.Printing.PrintManager
			Get
				If _printManager Is Nothing Then
					_printManager = New Infragistics.Win.UltraWinSchedule.Printing.PrintManager(Me)
				End If
				Return _printManager
			End Get
		End Property

#End Region

#Region "Public Methods"

#Region "ResolveDateHeaderAreaAppearance"
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResolveDateHeaderAreaAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
			If Me.HasDateHeaderAreaAppearance Then
				Me.DateHeaderAreaAppearance.MergeData(appearance, requestedProps)
			End If

			Me.ResolvePageBodyAppearance(appearance, requestedProps)

			' The resolve routines all follow one order: the specific appearance, then the page
			' body, then the document appearance, then fixed defaults. A default is only used for
			' a requested property that is still unset, and its bit is then cleared from
			' requestedProps so callers see it as resolved.
			If Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) AndAlso 0 <> (requestedProps And AppearancePropFlags.BackColor) Then
				appearance.BackColor = SystemColors.Control
				requestedProps = requestedProps And (Not AppearancePropFlags.BackColor)
			End If

			If Not appearance.HasPropertyBeenSet(AppearancePropFlags.FontName) AndAlso 0 <> (requestedProps And AppearancePropFlags.FontName) Then
				appearance.FontData.Name = "Tahoma"
				requestedProps = requestedProps And (Not AppearancePropFlags.FontName)
			End If

			If Not appearance.HasPropertyBeenSet(AppearancePropFlags.FontSize) AndAlso 0 <> (requestedProps And AppearancePropFlags.FontSize) Then
				' Date header captions use 12 point in the narrow TriFold sections and 24 point
				' otherwise.
				If Me.PrintStyle = SchedulePrintStyle.TriFold Then
					appearance.FontData.SizeInPoints = 12.0F
				Else
					appearance.FontData.SizeInPoints = 24.0F
				End If
				requestedProps = requestedProps And (Not AppearancePropFlags.FontSize)
			End If
		End Sub
#End Region ' ResolveDateHeaderAreaAppearance

#Region "ResolveDateHeaderDayAppearance"
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResolveDateHeaderDayAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
			If Me.HasDateHeaderDayAppearance Then
				Me.DateHeaderDayAppearance.MergeData(appearance, requestedProps)
			End If

			Me.ResolvePageBodyAppearance(appearance, requestedProps)

			If Not appearance.HasPropertyBeenSet(AppearancePropFlags.FontName) AndAlso 0 <> (requestedProps And AppearancePropFlags.FontName) Then
				appearance.FontData.Name = "Tahoma"
				requestedProps = requestedProps And (Not AppearancePropFlags.FontName)
			End If

			If Not appearance.HasPropertyBeenSet(AppearancePropFlags.FontSize) AndAlso 0 <> (requestedProps And AppearancePropFlags.FontSize) Then
				' Day captions use 8 point in TriFold and 14 point elsewhere.
				If Me.PrintStyle = SchedulePrintStyle.TriFold Then
					appearance.FontData.SizeInPoints = 8.0F
				Else
					appearance.FontData.SizeInPoints = 14.0F
				End If
				requestedProps = requestedProps And (Not AppearancePropFlags.FontSize)
			End If
		End Sub
#End Region ' ResolveDateHeaderDayAppearance

#End Region ' Public Methods

#Region "Private Methods"

#Region "Verification Methods"

		''' <summary>
		''' Insures that the specified property can only be changed when no print operation is in progress.
		''' </summary>
		Private Sub VerifyNotInPrint(ByVal propertyName As String)
			' isPrintInProgress is set in OnBeginPrint after the base BeginPrint and cleared in
			' OnEndPrint and OnPrintEnded.
			If isPrintInProgress Then
				Throw New InvalidOperationException(String.Format("The '{0}' property may not be changed while a print operation is in progress.", propertyName))
			End If
		End Sub

		''' <summary>
		''' Verifies that the specified value is valid for the given enum type.
		''' </summary>
		Private Sub VerifyEnumPropertyIsValid(ByVal enumType As Type, ByVal value As Integer)
			' Enum.IsDefined only accepts values that are actually defined, so a combination of
			' values or an out-of-range number throws InvalidEnumArgumentException.
			If Not [Enum].IsDefined(enumType, value) Then
				Throw New InvalidEnumArgumentException("value", value, enumType)
			End If
		End Sub

#End Region ' Verification Methods

#Region "HolderHelper"

		''' <summary>
		''' The holder is created on the first read of its property. The handler hookup lets
		''' appearance edits reach OnSubObjectPropChanged.
		''' </summary>
		Private Sub CreateAppearanceHolder(ByRef appearanceHolder As AppearanceHolder)
			If appearanceHolder Is Nothing Then
				appearanceHolder = New AppearanceHolder
				' SubObjectPropChangeHandler is inherited from the base class. It routes into
				' OnSubObjectPropChanged.
				AddHandler appearanceHolder.SubObjectPropChanged, SubObjectPropChangeHandler
			End If
		End Sub
		''' <summary>
		''' Reassigning the appearance that is already held changes nothing. Any other value,
		''' Nothing included, is stored, and a holder is created first if needed.
		''' </summary>
		Private Sub SetAppearanceHolder(ByRef appearanceHolder As AppearanceHolder, ByVal value As AppearanceBase)
			If appearanceHolder Is Nothing OrElse _
				Not appearanceHolder.HasAppearance OrElse _
				value IsNot appearanceHolder.Appearance Then

				If appearanceHolder Is Nothing Then
					CreateAppearanceHolder(appearanceHolder)
				End If

				appearanceHolder.Appearance = value
			End If
		End Sub

#End Region ' HolderHelper

#Region "Print Initialization of the Controls created by PrintManager"

		Private Sub InitializePrintSettings(ByVal control As UltraDayView, ByVal beforeInitializeEvent As Boolean)
			If beforeInitializeEvent Then
				' For time being we will force the border style to be solid for all print regions.
				control.BorderStyle = UIElementBorderStyle.Solid
			Else
				' Don't let column scrolling impact printing.
				control.ColumnScrolling = DayViewColumnScrolling.None

				' Disable scrollbars.
				control.ScrollbarVisible = False

				' Don't let the control force several time slots to be visible
				' in the specified layout area.
				control.MinimumVisibleTimeSlots = 0
			End If

		End Sub

		Private Sub InitializePrintSettings(ByVal control As UltraWeekView, ByVal beforeInitializeEvent As Boolean)
			If beforeInitializeEvent Then
				' For time being we will force the border style to be solid for all print regions.
				control.BorderStyle = UIElementBorderStyle.Solid
			Else
				control.ScrollbarVisible = False

				' Disable owner navigation style because we may change the visible
				' owners when filtering appointments.
				control.OwnerNavigationStyle = OwnerNavigationStyle.None

				' Outside the Weekly style, for example in TriFold sections, the week view is
				' reduced to one merged owner.
				If Me.PrintStyle <> SchedulePrintStyle.Weekly Then
					control.OwnerDisplayStyle = OwnerDisplayStyle.Merged
					control.MaximumOwnersInView = 1
				End If
			End If

		End Sub

		Private Sub InitializePrintSettings(ByVal control As UltraMonthViewSingle, ByVal beforeInitializeEvent As Boolean)
			If beforeInitializeEvent Then
				' For time being we will force the border style to be solid for all print regions.
				control.BorderStyle = UIElementBorderStyle.Solid
			Else
				control.ScrollbarVisible = False

				' Disable owner navigation style because we may change the visible
				' owners when filtering appointments.
				control.OwnerNavigationStyle = OwnerNavigationStyle.None
				' This is applied after the template copy and the event, so WeekendDisplayStyle
				' always follows CompressWeekendsResolved. A template's Full setting still counts,
				' because CompressWeekendsResolved reads it.
				control.WeekendDisplayStyle = If(CompressWeekendsResolved, WeekendDisplayStyleEnum.Compressed, WeekendDisplayStyleEnum.Full)

				' Weekly shows a single week and Monthly keeps the owner settings copied from the
				' template. Every other style merges owners into one.
				Select Case Me.PrintStyle
					Case SchedulePrintStyle.Weekly
						control.VisibleWeeks = 1
					Case SchedulePrintStyle.Monthly
					Case Else
						control.OwnerDisplayStyle = OwnerDisplayStyle.Merged
						control.MaximumOwnersInView = 1
				End Select
			End If

		End Sub

		Private Sub InitializePrintSettings(ByVal control As UltraMonthViewMulti, ByVal beforeInitializeEvent As Boolean)
			' The check comes first because the same routine styles both month views and only the
			' date header one gets the compact setup.
			Dim isDateHeaderMonthViewMulti As Boolean = Me.PrintManager.IsDateHeaderMonthViewMulti(control)

			If beforeInitializeEvent Then
				control.BorderStyleMonthHeader = UIElementBorderStyle.None

				If isDateHeaderMonthViewMulti Then
					control.BorderStyle = UIElementBorderStyle.None
					' The compact date header layout is two months side by side, at 6 point Tahoma
					' on a transparent background. This is set before the template copy, so
					' TemplateDateHeaderMonthViewMulti can change any of it.
					control.MonthDimensions = New Size(2, 1)
					control.AllowWeekSelection = False
					control.Appearance.FontData.Name = "Tahoma"
					control.Appearance.FontData.SizeInPoints = 6
					control.BorderStyle = UIElementBorderStyle.None
					control.BorderStyleMonthHeader = UIElementBorderStyle.None
					control.MinimumDaySize = New System.Drawing.Size(18, 0)
					control.MonthHeaderPadding = Size.Empty
					control.MonthPadding = New Size(5, 0)
					control.SupportThemes = False
					control.TrailingDaysVisible = False
					control.BackColor = Color.Transparent
					control.Appearance.BackColorAlpha = Alpha.Transparent
				End If
			End If

			' This lies outside the If block, so it runs on both calls, including the one after
			' the event. Scroll buttons stay hidden whatever a handler sets.
			control.ScrollButtonsVisible = False
		End Sub

#End Region ' Print Initialization of the Controls created by PrintManager

#Region "Copy Properties"

		''' <summary>
		''' Only appearance properties that were set on the template are copied, so the forced print
		''' settings for unset properties stay.
		''' </summary>
		Private Shared Sub CopyProperties(ByVal source As UltraDayView, ByVal destination As UltraDayView)
			destination.AdditionalTimeZoneLabel = source.AdditionalTimeZoneLabel
			destination.AdditionalTimeZoneUtcOffset = source.AdditionalTimeZoneUtcOffset
			destination.AdditionalTimeZoneVisible = source.AdditionalTimeZoneVisible
			destination.AppointmentShadowVisible = source.AppointmentShadowVisible
			destination.BorderStyle = source.BorderStyle
			destination.CurrentTimeIndicatorVisible = source.CurrentTimeIndicatorVisible
			destination.CurrentTimeZoneLabel = source.CurrentTimeZoneLabel
			destination.DayTextFormat = source.DayTextFormat
			destination.GroupingStyle = source.GroupingStyle
			destination.HideTimeSlotDescriptorArea = source.HideTimeSlotDescriptorArea
			destination.IdleTimeBarColor = source.IdleTimeBarColor
			destination.PreferredInViewColumnCount = source.PreferredInViewColumnCount
			destination.PreferredInViewGroupCount = source.PreferredInViewGroupCount
			destination.ShowEditorButtons = source.ShowEditorButtons
			destination.ShowOwnerHeader = source.ShowOwnerHeader
			destination.TimeSlotDescriptorLabelStyle = source.TimeSlotDescriptorLabelStyle
			destination.TimeSlotInterval = source.TimeSlotInterval
			destination.AppointmentEditorControl = source.AppointmentEditorControl
			destination.AppointmentEditor = source.AppointmentEditor
			destination.MinimumColumnWidth = source.MinimumColumnWidth

			' The template's named appearances are appended to the destination's collection, not
			' substituted for it.
			If source.Appearances.Count > 0 Then
				destination.Appearances.CloneAndAppendContents(source.Appearances)
			End If
			If source.HasAllDayEventAreaAppearance Then
				MergeAppearance(source.AllDayEventAreaAppearance, destination.AllDayEventAreaAppearance)
			End If
			If source.HasAppearance Then
				MergeAppearance(source.Appearance, destination.Appearance)
			End If
			If source.HasNonWorkingHourTimeSlotAppearance Then
				MergeAppearance(source.NonWorkingHourTimeSlotAppearance, destination.NonWorkingHourTimeSlotAppearance)
			End If
			If source.HasTimeSlotDescriptorAppearance Then
				MergeAppearance(source.TimeSlotDescriptorAppearance, destination.TimeSlotDescriptorAppearance)
			End If
			If source.HasWorkingHourTimeSlotAppearance Then
				MergeAppearance(source.WorkingHourTimeSlotAppearance, destination.WorkingHourTimeSlotAppearance)
			End If

		End Sub

		Private Shared Sub CopyProperties(ByVal source As UltraWeekView, ByVal destination As UltraWeekView)
			destination.ActivityDisplayStyle = source.ActivityDisplayStyle
			If source.HasAppearance Then
				MergeAppearance(source.Appearance, destination.Appearance)
			End If
			If source.Appearances.Count > 0 Then
				destination.Appearances.CloneAndAppendContents(source.Appearances)
			End If
			destination.AppointmentEditor = source.AppointmentEditor
			destination.AppointmentEditorControl = source.AppointmentEditorControl
			destination.AppointmentEndTimeVisible = source.AppointmentEndTimeVisible
			destination.BorderStyle = source.BorderStyle
			destination.BorderStyleDay = source.BorderStyleDay
			destination.BorderStyleDayHeader = source.BorderStyleDayHeader
			destination.DayDisplayStyle = source.DayDisplayStyle
			destination.NoteEditor = source.NoteEditor
			destination.NoteEditorControl = source.NoteEditorControl
			destination.ShowEditorButtons = source.ShowEditorButtons
			destination.TimeDisplayStyle = source.TimeDisplayStyle
			destination.MaximumOwnersInView = source.MaximumOwnersInView
			destination.OwnerDisplayStyle = source.OwnerDisplayStyle
			destination.ShowOwnerHeader = source.ShowOwnerHeader

		End Sub

		Private Shared Sub CopyProperties(ByVal source As UltraMonthViewSingle, ByVal destination As UltraMonthViewSingle)
			If source.HasAppearance Then
				MergeAppearance(source.Appearance, destination.Appearance)
			End If
			If source.Appearances.Count > 0 Then
				destination.Appearances.CloneAndAppendContents(source.Appearances)
			End If
			destination.ActivityDisplayStyle = source.ActivityDisplayStyle
			destination.AppointmentEditor = source.AppointmentEditor
			destination.AppointmentEditorControl = source.AppointmentEditorControl
			destination.AppointmentEndTimeVisible = source.AppointmentEndTimeVisible
			destination.BorderStyle = source.BorderStyle
			destination.BorderStyleDay = source.BorderStyleDay
			destination.BorderStyleDayOfWeekHeader = source.BorderStyleDayOfWeekHeader
			destination.BorderStyleWeekNumber = source.BorderStyleWeekNumber
			destination.DayDisplayStyle = source.DayDisplayStyle
			destination.DayOfWeekHeaderDisplayStyle = source.DayOfWeekHeaderDisplayStyle
			destination.NoteEditor = source.NoteEditor
			destination.NoteEditorControl = source.NoteEditorControl
			destination.ShowEditorButtons = source.ShowEditorButtons
			destination.TimeDisplayStyle = source.TimeDisplayStyle
			destination.WeekendDisplayStyle = source.WeekendDisplayStyle
			destination.WeekNumbersVisible = source.WeekNumbersVisible
			destination.YearDisplayStyle = source.YearDisplayStyle
			destination.MaximumOwnersInView = source.MaximumOwnersInView
			destination.OwnerDisplayStyle = source.OwnerDisplayStyle
			destination.ShowOwnerHeader = source.ShowOwnerHeader

		End Sub

		Private Shared Sub CopyProperties(ByVal source As UltraMonthViewMulti, ByVal destination As UltraMonthViewMulti)
			If source.HasAppearance Then
				MergeAppearance(source.Appearance, destination.Appearance)
			End If
			If source.Appearances.Count > 0 Then
				destination.Appearances.CloneAndAppendContents(source.Appearances)
			End If
			destination.BorderStyle = source.BorderStyle
			destination.BorderStyleCalendar = source.BorderStyleCalendar
			destination.BorderStyleDay = source.BorderStyleDay
			destination.BorderStyleMonthHeader = source.BorderStyleMonthHeader
			destination.ButtonStyle = source.ButtonStyle
			destination.CalendarAlign = source.CalendarAlign
			destination.DayDisplayStyle = source.DayDisplayStyle
			destination.DayOfWeekCaptionStyle = source.DayOfWeekCaptionStyle
			destination.DayOfWeekDisplayStyle = source.DayOfWeekDisplayStyle
			destination.MinimumDaySize = source.MinimumDaySize
			destination.MonthHeaderCaptionStyle = source.MonthHeaderCaptionStyle
			destination.MonthHeaderPadding = source.MonthHeaderPadding
			destination.MonthHeadersVisible = source.MonthHeadersVisible
			destination.MonthOrientation = source.MonthOrientation
			destination.MonthPadding = source.MonthPadding
			destination.OverrideFontSettings = source.OverrideFontSettings
			destination.PlaceHoldersVisible = source.PlaceHoldersVisible
			destination.TrailingDaysVisible = source.TrailingDaysVisible
			destination.UseAlternateMonthAppearances = source.UseAlternateMonthAppearances
			destination.WeekNumbersVisible = source.WeekNumbersVisible

		End Sub

#End Region ' Copy Properties

#Region "Time Property Validation"

		''' <summary>
		''' Verifies that the specified timespan is within an 24 hour period and throws
		''' an ArgumentOutOfRange exception if it is not
		''' </summary>
		''' <param name="timeSpan"></param>
		Private Shared Sub ValidateTime(ByVal timeSpan As TimeSpan)
			Dim minTime As TimeSpan = MinTimeAllowed
			Dim maxTime As TimeSpan = MaxTimeAllowed
			' Both ends are inclusive: from 0:00 to exactly one day. 24:00 is accepted and later
			' pulled back to 23:30 when times are resolved.
			If timeSpan < minTime OrElse timeSpan > maxTime Then
				Throw New ArgumentOutOfRangeException("value", timeSpan, String.Format("The time must be between '{0}' and '{1}'", minTime, maxTime))
			End If
		End Sub

#End Region ' Time Property Validation

#Region "Merge Appearance"

		''' <summary>
		''' Copies each appearance property that is set on the source onto the destination.
		''' Properties not set on the source keep the destination's values.
		''' </summary>
		Private Shared Sub MergeAppearance(ByVal source As AppearanceBase, ByVal destination As AppearanceBase)
			' If none of the render-related properties are set, the loop over every flag is
			' skipped.
			If Not source.HavePropertiesBeenSet(AppearancePropFlags.AllRender) Then
				Return
			End If

			' Every AppearancePropFlags value is visited. Combined values such as AllRender match
			' no Case in the helper and are ignored.
			Dim values As System.Array = System.Enum.GetValues(GetType(AppearancePropFlags))

			For Each flag As AppearancePropFlags In values
				MergeAppearanceHelper(source, destination, flag)
			Next
		End Sub

		Private Shared Sub MergeAppearanceHelper(ByVal source As AppearanceBase, ByVal target As AppearanceBase, ByVal propId As AppearancePropFlags)
			' Only if the property has been set on the source appearance
			If Not source.HasPropertyBeenSet(propId) Then Return

			Select Case propId
				Case AppearancePropFlags.BackColor
					target.BackColor = source.BackColor
				Case AppearancePropFlags.BackColorDisabled
					target.BackColorDisabled = source.BackColorDisabled
				Case AppearancePropFlags.BackColor2
					target.BackColor2 = source.BackColor2
				Case AppearancePropFlags.BackColorDisabled2
					target.BackColorDisabled2 = source.BackColorDisabled2
				Case AppearancePropFlags.BackColorAlpha
					target.BackColorAlpha = source.BackColorAlpha
				Case AppearancePropFlags.BackHatchStyle
					target.BackHatchStyle = source.BackHatchStyle
				Case AppearancePropFlags.BackGradientStyle
					target.BackGradientStyle = source.BackGradientStyle
				Case AppearancePropFlags.BackGradientAlignment
					target.BackGradientAlignment = source.BackGradientAlignment
				Case AppearancePropFlags.ForeColor
					target.ForeColor = source.ForeColor
				Case AppearancePropFlags.ForeColorDisabled
					target.ForeColorDisabled = source.ForeColorDisabled
				Case AppearancePropFlags.ForegroundAlpha
					target.ForegroundAlpha = source.ForegroundAlpha
				Case AppearancePropFlags.BorderColor
					target.BorderColor = source.BorderColor
				Case AppearancePropFlags.BorderColor3DBase
					target.BorderColor3DBase = source.BorderColor3DBase
				Case AppearancePropFlags.BorderAlpha
					target.BorderAlpha = source.BorderAlpha
				Case AppearancePropFlags.TextHAlign
					target.TextHAlign = source.TextHAlign
				Case AppearancePropFlags.TextVAlign
					target.TextVAlign = source.TextVAlign
				Case AppearancePropFlags.TextTrimming
					target.TextTrimming = source.TextTrimming
				Case AppearancePropFlags.ImageHAlign
					target.ImageHAlign = source.ImageHAlign
				Case AppearancePropFlags.ImageVAlign
					target.ImageVAlign = source.ImageVAlign
				Case AppearancePropFlags.Image
					target.Image = source.Image
				Case AppearancePropFlags.ImageAlpha
					target.ImageAlpha = source.ImageAlpha
				Case AppearancePropFlags.ImageBackgroundAlpha
					target.ImageBackgroundAlpha = source.ImageBackgroundAlpha
				Case AppearancePropFlags.ImageBackground
					target.ImageBackground = source.ImageBackground
				Case AppearancePropFlags.ImageBackgroundOrigin
					target.ImageBackgroundOrigin = source.ImageBackgroundOrigin
				Case AppearancePropFlags.ImageBackgroundStyle
					target.ImageBackgroundStyle = source.ImageBackgroundStyle
				Case AppearancePropFlags.AlphaLevel
					target.AlphaLevel = source.AlphaLevel
				Case AppearancePropFlags.Cursor
					target.Cursor = source.Cursor
				Case AppearancePropFlags.FontName
					target.FontData.Name = source.FontData.Name
				Case AppearancePropFlags.FontSize
					target.FontData.SizeInPoints = source.FontData.SizeInPoints
				Case AppearancePropFlags.FontBold
					target.FontData.Bold = source.FontData.Bold
				Case AppearancePropFlags.FontItalic
					target.FontData.Italic = source.FontData.Italic
				Case AppearancePropFlags.FontStrikeout
					target.FontData.Strikeout = source.FontData.Strikeout
				Case AppearancePropFlags.FontUnderline
					target.FontData.Underline = source.FontData.Underline
				Case AppearancePropFlags.ThemedElementAlpha
					target.ThemedElementAlpha = source.ThemedElementAlpha
			End Select
		End Sub

#End Region ' Merge Appearance

#Region "CalculateStartEndTimeHelper"

		' If allowLogicalDayAdjustments is false, disregard logical day. In other words don't add offset when calculating the
		' earliest and latest times. The purpose of this is so we can
		' calculate the resolved startTime and endTime independent of each other. 
		' If the start and end time ranges overlap and we get the endTimeResolved
		' when calculating the startTimeResolved, we may add offset twice to the 
		' logical day base.
		Private Function CalculateStartEndTimeHelper(ByVal isStartTime As Boolean, ByVal allowLogicalDayAdjustments As Boolean) As TimeSpan
			Dim dtValue As TimeSpan

			' Zero is the "unset" value for both times. If either StartTime or EndTime has been
			' given a value, both are taken as they stand. Otherwise both come from the visible
			' work days. The EndTime getter returns StartTime when EndTime is smaller. So
			' StartTime 9:00 with EndTime unset resolves to 9:00 for both, not to the work day
			' end.
			If Me.StartTime <> TimeDefault OrElse _
				Me.EndTime <> TimeDefault Then
				dtValue = If(isStartTime, Me.StartTime, Me.EndTime)
			Else
				dtValue = If(isStartTime, Me.GetEarliestWorkingTime(), Me.GetLatestWorkingTime())
			End If

			' 23:30 is the start of the last half-hour slot of a day. An EndTime of 24:00, which
			' ValidateTime allows, is pulled back to 23:30 here before any logical day handling.
			If dtValue > MaxDayViewTimeSlotTime Then
				dtValue = MaxDayViewTimeSlotTime
			End If

			' This block only runs when the calendar's logical day differs from the calendar day.
			' It runs only on the outer call, because the inner calls pass
			' allowLogicalDayAdjustments as False.
			If allowLogicalDayAdjustments AndAlso _
				Nothing IsNot CalendarInfo AndAlso _
				Me.CalendarInfo.IsLogicalDayDifferent Then

				' otherTimeValue always holds the start-side time and endTimeValue the end-side
				' time, whichever of the two is being resolved. The side that is not being
				' resolved is recomputed without logical day adjustment, so both sides start from
				' the same unadjusted pair.
				Dim otherTimeValue As TimeSpan = If(isStartTime, dtValue, Me.CalculateStartEndTimeHelper(True, False))
				Dim endTimeValue As TimeSpan = If(Not isStartTime, dtValue, Me.CalculateStartEndTimeHelper(False, False))

				' The offset is passed to every GetTimeSlotIndex call below. Because of that, all
				' the index comparisons are measured against the same logical day base, not
				' against midnight.
				Dim offset As TimeSpan = Me.CalendarInfo.LogicalDayOffset
				Dim ldStart, ldEnd As DateTime

				' This date only anchors the GetLogicalDayExtent call. Only the TimeOfDay parts of
				' ldStart and ldEnd are read afterwards.
				Dim tmpDt As New DateTime(2000, 1, 1)
				Me.CalendarInfo.GetLogicalDayExtent(tmpDt, ldStart, ldEnd, True)
				' Despite the name, this index is computed from the logical day's end time of day.
				' Each branch below compares the two time indices against it.
				Dim ldStartIndex As Integer = Infragistics.Win.UltraWinSchedule.Printing.PrintManager.GetTimeSlotIndex(TimeSlotInterval.OneMinute, ldEnd.TimeOfDay, offset)

				Dim otherTimeIndex As Integer = Infragistics.Win.UltraWinSchedule.Printing.PrintManager.GetTimeSlotIndex(TimeSlotInterval.OneMinute, otherTimeValue, offset)
				Dim endTimeIndex As Integer = Infragistics.Win.UltraWinSchedule.Printing.PrintManager.GetTimeSlotIndex(TimeSlotInterval.OneMinute, endTimeValue, offset)

				' Increment the ld end date by 1 min so that TimeSpan comparisons can be 
				' performed instead of comparing DateTimes using DateTime.Compare.
				' 
				ldEnd = ldEnd.AddMinutes(1)

				' The If/ElseIf chain sets dtValue once, and which branch runs depends only on
				' where the two indices fall relative to ldStartIndex and to each other. Any
				' change to one branch changes the resolved times for the others too.
				If otherTimeIndex > ldStartIndex AndAlso endTimeIndex > ldStartIndex Then
					' Both the other time and end time exist before the ldEnd time but after the ldStart time ie: after midnight 
					If ldStart.TimeOfDay > otherTimeValue AndAlso ldEnd.TimeOfDay < endTimeValue Then
						dtValue = If(isStartTime, ldStart.TimeOfDay, ldEnd.TimeOfDay)

					ElseIf ldEnd.TimeOfDay < otherTimeValue AndAlso ldEnd.TimeOfDay < endTimeValue Then
						dtValue = ldEnd.TimeOfDay

					ElseIf ldStart.TimeOfDay > otherTimeValue AndAlso ldStart.TimeOfDay > endTimeValue Then
						dtValue = ldStart.TimeOfDay

					ElseIf ldEnd.TimeOfDay > otherTimeValue OrElse ldStart.TimeOfDay > endTimeValue Then
						dtValue = ldEnd.TimeOfDay
					Else
						dtValue = ldStart.TimeOfDay
					End If

				ElseIf otherTimeIndex > ldStartIndex Then
					' Only the start-side time indexes past ldStartIndex. The start side snaps to
					' the logical day start, and the end side keeps its own value.
					dtValue = If(isStartTime, ldStart.TimeOfDay, endTimeValue)
				ElseIf endTimeIndex > ldStartIndex Then
					' Only the end-side time indexes past ldStartIndex. The end side snaps to the
					' logical day end, and the start side keeps its own value.
					dtValue = If(isStartTime, otherTimeValue, ldEnd.TimeOfDay)
				ElseIf endTimeIndex > otherTimeIndex Then
					' Neither time indexes past ldStartIndex and they are already in order, so
					' both keep their values.
					dtValue = If(isStartTime, otherTimeValue, endTimeValue)
				Else
					' Neither time indexes past ldStartIndex, but the end does not index after the
					' start. The start side falls back to the logical day start, and the end side
					' keeps its value.
					dtValue = If(isStartTime, ldStart.TimeOfDay, endTimeValue)
				End If
			End If

			Return dtValue
		End Function

#End Region ' CalculateStartEndTimeHelper

#Region "Disposal Helper Routines"

		''' <summary>
		''' Unhook before Reset so that clearing the appearance raises no change notification back
		''' into a document that is being disposed.
		''' </summary>
		Private Sub DisposeAppearanceHolder(ByRef appearanceHolder As AppearanceHolder)
			If appearanceHolder IsNot Nothing Then
				RemoveHandler appearanceHolder.SubObjectPropChanged, SubObjectPropChangeHandler
				appearanceHolder.Reset()
				appearanceHolder = Nothing
			End If
		End Sub

#End Region ' Disposal Helper Routines

#End Region ' Private Methods

#Region "Internal Methods"

		''' <summary>Returns a print region control based on the passed in type. Returns null for regions other than day view, month view and week view.</summary>
		''' <param name="placeHolderType"></param>
		Friend Function GetPlaceHolderControl(ByVal placeHolderType As SchedulePlaceHolderType) As UltraScheduleControlBase
			' Values that are not listed, such as notes or header place holders, get no control.
			Select Case placeHolderType
				Case SchedulePlaceHolderType.DayView
					Return Me.PrintManager.DayView

				Case SchedulePlaceHolderType.WeekView
					Return Me.PrintManager.WeekView

				Case SchedulePlaceHolderType.MonthViewSingle
					Return Me.PrintManager.MonthViewSingle

				Case SchedulePlaceHolderType.MonthViewMulti
					Return Me.PrintManager.MonthViewMulti

				Case SchedulePlaceHolderType.MonthViewMultiDateHeader
					Return Me.PrintManager.MonthViewMultiDateHeader

				Case Else
					Return Nothing

			End Select
		End Function

		''' <summary>Returns the Graphics Object used to calculate the measurements</summary>
		Friend Function GetMeasurementGraphics() As Graphics
			Return Me.PrintManager.GetMeasurementGraphics()
		End Function

		''' <summary>
		''' Returns true if 'dayOfWeek' is supposed to be visible in the print document.
		''' </summary>
		''' <param name="dayOfWeek"></param>
		''' <returns></returns>
		Friend Function IsDayOfWeekVisible(ByVal dayOfWeek As DayOfWeek) As Boolean
			Return IsDayOfWeekVisible(dayOfWeek, Nothing)
		End Function

		''' <summary>
		''' Returns true if 'dayOfWeek' is supposed to be visible in the print document.
		''' </summary>
		''' <param name="dayOfWeek"></param>
		''' <returns></returns>
		Friend Function IsDayOfWeekVisible(ByVal dayOfWeek As DayOfWeek, ByVal control As UltraScheduleControlBase) As Boolean
			' For the date header month view, ExcludeNonWorkingDays is not applied and only the
			' day's own Visible setting decides. Every other control also hides non-working days
			' when that option is on.
			If Not Me.PrintManager.IsDateHeaderMonthViewMulti(TryCast(control, UltraMonthViewMulti)) Then
				If dayOfWeek Is Nothing OrElse (_excludeNonWorkingDays AndAlso Not dayOfWeek.IsWorkDay) Then
					Return False
				End If
			End If
			Return dayOfWeek.Visible
		End Function

		''' <summary>
		''' This overload takes the System.DayOfWeek enum, while the ones above take the calendar's
		''' DayOfWeek object. Overload resolution depends on the parameter type.
		''' </summary>
		Friend Function IsDayOfWeekVisible(ByVal dayOfWeek As System.DayOfWeek) As Boolean
			Return IsDayOfWeekVisible(dayOfWeek, Nothing)
		End Function
		''' <summary>
		''' Returns true if 'dayOfWeek' is supposed to be visible in the print document.
		''' </summary>
		''' <param name="dayOfWeek"></param>
		''' <returns></returns>
		Friend Function IsDayOfWeekVisible(ByVal dayOfWeek As System.DayOfWeek, ByVal control As UltraScheduleControlBase) As Boolean
			' Reading CalendarInfo here creates an owned instance if none is assigned.
			Return IsDayOfWeekVisible(CalendarInfo.DaysOfWeek(dayOfWeek), control)
		End Function

		''' <summary>
		''' Returns the preferred start time for print material.
		''' </summary>
		Friend Function GetEarliestWorkingTime() As TimeSpan
			' The starting value only matters if no work day qualifies, and then it is replaced by
			' the 8:00 default below. Otherwise the first qualifying day always wins, because
			' earliestTimeIndex starts at Integer.MaxValue.
			Dim earliestTime As TimeSpan = MaxTimeAllowed

			Dim info As UltraCalendarInfo = Me.CalendarInfo

			Dim minTimeOccured As Boolean = False

			Dim earliestTimeIndex As Integer = Integer.MaxValue

			Dim dayOffset As TimeSpan = info.LogicalDayOffset

			For Each dayOfWeek As DayOfWeek In info.DaysOfWeek
				' IsDayOfWeekVisible also applies ExcludeNonWorkingDays. Since IsWorkDay is
				' already required here, that setting does not change the result.
				If dayOfWeek.IsWorkDay AndAlso Me.IsDayOfWeekVisible(dayOfWeek) Then
					minTimeOccured = True

					Dim offsetWorkDayStartTime As TimeSpan = dayOfWeek.WorkDayStartTime.TimeOfDay

					' Work day start times are ranked by slot index against the logical day
					' offset, not by raw time of day. So the ordering follows the calendar's
					' logical day.
					Dim workDayStartTimeIndex As Integer = Infragistics.Win.UltraWinSchedule.Printing.PrintManager.GetTimeSlotIndex(TimeSlotInterval.OneMinute, offsetWorkDayStartTime, dayOffset)

					If workDayStartTimeIndex < earliestTimeIndex Then
						earliestTimeIndex = workDayStartTimeIndex
						earliestTime = offsetWorkDayStartTime
					End If
				End If
			Next

			' No visible work day, for example when every day is hidden, gives an 8:00 start.
			If Not minTimeOccured Then
				earliestTime = OutlookStartTimeDefault
			End If

			Return earliestTime
		End Function

		''' <summary>
		''' Returns the preferred end time for print material.
		''' </summary>
		Friend Function GetLatestWorkingTime() As TimeSpan
			' Mirror of GetEarliestWorkingTime. latestTimeIndex starts at Integer.MinValue, so the
			' first qualifying day always replaces this starting value.
			Dim latestTime As TimeSpan = MinTimeAllowed

			Dim info As UltraCalendarInfo = Me.CalendarInfo

			Dim maxTimeOccured As Boolean = False

			Dim latestTimeIndex As Integer = Integer.MinValue

			Dim dayOffset As TimeSpan = info.LogicalDayOffset
			For Each dayOfWeek As DayOfWeek In info.DaysOfWeek
				If dayOfWeek.IsWorkDay AndAlso Me.IsDayOfWeekVisible(dayOfWeek) Then
					maxTimeOccured = True

					Dim offsetWorkDayEndTime As TimeSpan = dayOfWeek.WorkDayEndTime.TimeOfDay

					Dim workDayEndTimeIndex As Integer = Infragistics.Win.UltraWinSchedule.Printing.PrintManager.GetTimeSlotIndex(TimeSlotInterval.OneMinute, offsetWorkDayEndTime, dayOffset)

					If workDayEndTimeIndex > latestTimeIndex Then
						latestTimeIndex = workDayEndTimeIndex
						latestTime = offsetWorkDayEndTime
					End If
				End If
			Next

			' No visible work day gives a 17:00 end. Together with the 8:00 start, the fallback
			' range is 8:00 to 17:00.
			If Not maxTimeOccured Then
				latestTime = OutlookEndTimeDefault
			End If

			Return latestTime
		End Function

		''' <summary>
		''' Returns the date header info used for the specified section.
		''' </summary>
		''' <param name="section"></param>
		''' <returns></returns>
		Friend Function GetDateHeaderInfo(ByVal section As DateHeaderSection) As DateHeaderInfo
			' Under the Weekly style, the Daily and Monthly sections both use the weekly header.
			' Daily reaches it by leaving the Select without a return and falling to the end.
			Select Case section
				Case DateHeaderSection.Daily
					If Not Me._printStyle = SchedulePrintStyle.Weekly Then
						Return PrintManager.DateHeaderInfoDaily
					End If
				Case DateHeaderSection.Weekly
					Return PrintManager.DateHeaderInfoWeekly
				Case DateHeaderSection.Monthly
					If Me._printStyle = SchedulePrintStyle.Weekly Then
						Return PrintManager.DateHeaderInfoWeekly
					Else
						Return PrintManager.DateHeaderInfoMonthly
					End If
				Case DateHeaderSection.Yearly
					Return PrintManager.DateHeaderInfoYearly
				Case DateHeaderSection.CalendarDetails
					Return PrintManager.DateHeaderInfoCalendarDetails
			End Select

			' Any section not matched above gets the weekly header under Weekly and the daily
			' header otherwise.
			If Me._printStyle = SchedulePrintStyle.Weekly Then
				Return PrintManager.DateHeaderInfoWeekly
			Else
				Return PrintManager.DateHeaderInfoDaily
			End If

		End Function

		''' <summary>
		''' The page body comes before the document appearance, so a page body setting wins where
		''' both set the same property.
		''' </summary>
		Friend Sub ResolvePageBodyAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
			If Me.PageBody.HasAppearance Then
				Me.PageBody.Appearance.MergeData(appearance, requestedProps)
			End If
			If Me.HasAppearance Then
				Me.Appearance.MergeData(appearance, requestedProps)
			End If
		End Sub

		''' <summary>
		''' With an available width of 900: Monthly and Yearly give 225, Weekly on two pages gives
		''' 300, Weekly on one page gives 200, and Daily on one page gives 300.
		''' </summary>
		Friend Function GetNotesSectionWidth(ByVal availableWidth As Integer) As Integer
			Select Case Me.PrintStyle

				Case SchedulePrintStyle.Monthly, SchedulePrintStyle.Yearly

					Return availableWidth \ 4

				Case SchedulePrintStyle.Weekly

					If PrintManager.PagesInLogicalPage = 2 Then
						Return availableWidth \ 3
					Else
						' Floating-point division, then truncation: 900 / 4.5 = 200, and 1000 /
						' 4.5 = 222.2, which becomes 222.
						Return CInt(Fix(availableWidth / 4.5))
					End If

				Case SchedulePrintStyle.Daily

					If PrintManager.PagesInLogicalPage = 1 Then
						Return availableWidth \ 3
					Else
						' When printing a daily layout with paging enabled, show notes area only on
						' the second page to maintain consistent layout between all the pages.
						' 
						If PrintManager.PageInProgress = 1 Then
							' Page 1 of a paged daily layout gets no notes column, and page 2 gets
							' the whole width.
							Return 0
						Else
							Return availableWidth
						End If
					End If
				Case Else
					' TriFold and any other style fall back to a quarter of the width.
					Return availableWidth \ 4
			End Select
		End Function

		Friend Sub ResolveNotesAreaAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
			If Me.HasNotesAreaAppearance Then
				Me.NotesAreaAppearance.MergeData(appearance, requestedProps)
			End If

			Me.ResolvePageBodyAppearance(appearance, requestedProps)

			If Not appearance.HasPropertyBeenSet(AppearancePropFlags.BorderColor) _
				AndAlso (requestedProps And AppearancePropFlags.BorderColor) <> 0 Then
				appearance.BorderColor = Color.Black
				requestedProps = requestedProps And Not AppearancePropFlags.BorderColor
			End If

			If Not appearance.HasPropertyBeenSet(AppearancePropFlags.ForeColor) _
				AndAlso (requestedProps And AppearancePropFlags.ForeColor) <> 0 Then
				appearance.ForeColor = Color.Black
				requestedProps = requestedProps And Not AppearancePropFlags.ForeColor
			End If

			If Not appearance.HasPropertyBeenSet(AppearancePropFlags.TextVAlign) _
				AndAlso (requestedProps And AppearancePropFlags.TextVAlign) <> 0 Then
				appearance.TextVAlign = VAlign.Middle
				requestedProps = requestedProps And Not AppearancePropFlags.TextVAlign
			End If

			If Not appearance.HasPropertyBeenSet(AppearancePropFlags.TextHAlign) _
				AndAlso (requestedProps And AppearancePropFlags.TextHAlign) <> 0 Then
				appearance.TextHAlign = HAlign.Center
				requestedProps = requestedProps And Not AppearancePropFlags.TextHAlign
			End If
		End Sub

		Friend Sub ResolveCalendarInfoNotesAreaAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
			If Me.HasNotesAreaAppearance Then
				Me.NotesAreaAppearance.MergeData(appearance, requestedProps)
			End If

			Me.ResolvePageBodyAppearance(appearance, requestedProps)

			If Not appearance.HasPropertyBeenSet(AppearancePropFlags.BorderColor) _
				AndAlso (requestedProps And AppearancePropFlags.BorderColor) <> 0 Then
				appearance.BorderColor = Color.Black
				requestedProps = requestedProps And Not AppearancePropFlags.BorderColor
			End If

			If Not appearance.HasPropertyBeenSet(AppearancePropFlags.ForeColor) _
				AndAlso (requestedProps And AppearancePropFlags.ForeColor) <> 0 Then
				appearance.ForeColor = Color.Black
				requestedProps = requestedProps And Not AppearancePropFlags.ForeColor
			End If
		End Sub

		Friend Sub ResolveNoteAppearance(ByVal note As Note, ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
			' The note may not have any note info and thus in such cases use the default appearance
			' of the calendar look to resolve the note appearance. Note that when we draw regular 
			' notes in the schedule controls themselves, we do this (when there is no note info,
			' we use calendar look's note appearance to resolve the appearance of the note).
			' 
			If Nothing IsNot note Then
				' With a note, the calendar look resolves it in full. Without one, only the look's
				' own NoteAppearance applies, as in the schedule controls.
				Me.CalendarLook.ResolveNoteAppearance(note, appearance, requestedProps, False, False)
			Else
				If CalendarLook.HasNoteAppearance Then
					CalendarLook.NoteAppearance.MergeData(appearance, requestedProps)
				End If
			End If

			' These sources only fill properties the note and calendar look left unset.
			If Me.HasNotesAreaAppearance Then
				Me.NotesAreaAppearance.MergeData(appearance, requestedProps)
			End If

			Me.ResolvePageBodyAppearance(appearance, requestedProps)

			If Not appearance.HasPropertyBeenSet(AppearancePropFlags.TextVAlign) _
				AndAlso (requestedProps And AppearancePropFlags.TextVAlign) <> 0 Then
				appearance.TextVAlign = VAlign.Middle
				requestedProps = requestedProps And Not AppearancePropFlags.TextVAlign
			End If

			If Not appearance.HasPropertyBeenSet(AppearancePropFlags.TextHAlign) _
				AndAlso (requestedProps And AppearancePropFlags.TextHAlign) <> 0 Then
				appearance.TextHAlign = HAlign.Left
				requestedProps = requestedProps And Not AppearancePropFlags.TextHAlign
			End If

			If Not appearance.HasPropertyBeenSet(AppearancePropFlags.TextTrimming) _
				AndAlso (requestedProps And AppearancePropFlags.TextTrimming) <> 0 Then
				' Note text that does not fit is trimmed with an ellipsis unless an earlier source
				' sets trimming.
				appearance.TextTrimming = TextTrimming.EllipsisCharacter
				requestedProps = requestedProps And Not AppearancePropFlags.TextTrimming
			End If
		End Sub

		Friend Sub ResolveNotesAreaHeaderAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
			If Me.HasNotesAreaHeaderAppearance Then
				Me.NotesAreaHeaderAppearance.MergeData(appearance, requestedProps)
			End If

			' This default is applied before NotesAreaAppearance and the page body are merged.
			' With the BackColor bit already cleared, those later merges are not asked for a back
			' color, so only NotesAreaHeaderAppearance can change the header background.
			If Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) _
				AndAlso (requestedProps And AppearancePropFlags.BackColor) <> 0 Then
				appearance.BackColor = SystemColors.Control
				requestedProps = requestedProps And Not AppearancePropFlags.BackColor
			End If

			' We may want to reconsider the default of a notes header as it may be confusing to see
			' a header with a border and a gray background.

			If Me.HasNotesAreaAppearance Then
				' Here NotesAreaAppearance fills whatever the header appearance left open, apart
				' from BackColor.
				Me.NotesAreaAppearance.MergeData(appearance, requestedProps)
			End If

			Me.ResolvePageBodyAppearance(appearance, requestedProps)

			If Not appearance.HasPropertyBeenSet(AppearancePropFlags.TextVAlign) _
				AndAlso (requestedProps And AppearancePropFlags.TextVAlign) <> 0 Then
				appearance.TextVAlign = VAlign.Middle
				requestedProps = requestedProps And Not AppearancePropFlags.TextVAlign
			End If

			If Not appearance.HasPropertyBeenSet(AppearancePropFlags.TextHAlign) _
				AndAlso (requestedProps And AppearancePropFlags.TextHAlign) <> 0 Then
				appearance.TextHAlign = HAlign.Center
				requestedProps = requestedProps And Not AppearancePropFlags.TextHAlign
			End If
		End Sub

		Friend Sub ResolveCalDetailApptDescAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
			If Me.HasCalendarDetailsDescriptionAppearance Then
				Me.CalendarDetailsDescriptionAppearance.MergeData(appearance, requestedProps)
			End If

			Me.ResolvePageBodyAppearance(appearance, requestedProps)
		End Sub

		Friend Sub ResolveCalDetailApptHeaderAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
			If Me.HasCalendarDetailsHeaderAppearance Then
				Me.CalendarDetailsHeaderAppearance.MergeData(appearance, requestedProps)
			End If

			Me.ResolvePageBodyAppearance(appearance, requestedProps)

			If Not appearance.HasPropertyBeenSet(AppearancePropFlags.FontBold) _
				AndAlso (requestedProps And AppearancePropFlags.FontBold) <> 0 Then
				' Detail subject headers are bold by default.
				appearance.FontData.Bold = DefaultableBoolean.True
				requestedProps = requestedProps And Not AppearancePropFlags.FontBold
			End If
		End Sub

		Friend Sub ResolveMemoTitleAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
			If Me.HasMemoTitleAppearance Then
				Me.MemoTitleAppearance.MergeData(appearance, requestedProps)
			End If

			Me.ResolvePageBodyAppearance(appearance, requestedProps)

			If Not appearance.HasPropertyBeenSet(AppearancePropFlags.FontName) _
				AndAlso (requestedProps And AppearancePropFlags.FontName) <> 0 Then
				appearance.FontData.Name = "Arial"
				requestedProps = requestedProps And Not AppearancePropFlags.FontName
			End If

			If Not appearance.HasPropertyBeenSet(AppearancePropFlags.FontSize) _
				AndAlso (requestedProps And AppearancePropFlags.FontSize) <> 0 Then
				appearance.FontData.SizeInPoints = 12.0F
				requestedProps = requestedProps And Not AppearancePropFlags.FontSize
			End If

			If Not appearance.HasPropertyBeenSet(AppearancePropFlags.FontBold) _
				AndAlso (requestedProps And AppearancePropFlags.FontBold) <> 0 Then
				appearance.FontData.Bold = DefaultableBoolean.True
				requestedProps = requestedProps And Not AppearancePropFlags.FontBold
			End If

			If Not appearance.HasPropertyBeenSet(AppearancePropFlags.BorderColor) _
				AndAlso (requestedProps And AppearancePropFlags.BorderColor) <> 0 Then
				appearance.BorderColor = Color.Black
				requestedProps = requestedProps And Not AppearancePropFlags.BorderColor
			End If
		End Sub

		Friend Sub ResolveMemoFieldLabelAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
			If Me.HasMemoFieldLabelAppearance Then
				Me.MemoFieldLabelAppearance.MergeData(appearance, requestedProps)
			End If

			Me.ResolvePageBodyAppearance(appearance, requestedProps)

			If Not appearance.HasPropertyBeenSet(AppearancePropFlags.FontName) _
				AndAlso (requestedProps And AppearancePropFlags.FontName) <> 0 Then
				appearance.FontData.Name = "Arial"
				requestedProps = requestedProps And Not AppearancePropFlags.FontName
			End If

			If Not appearance.HasPropertyBeenSet(AppearancePropFlags.FontSize) _
				AndAlso (requestedProps And AppearancePropFlags.FontSize) <> 0 Then
				appearance.FontData.SizeInPoints = 10.0F
				requestedProps = requestedProps And Not AppearancePropFlags.FontSize
			End If

			If Not appearance.HasPropertyBeenSet(AppearancePropFlags.FontBold) _
				AndAlso (requestedProps And AppearancePropFlags.FontBold) <> 0 Then
				appearance.FontData.Bold = DefaultableBoolean.True
				requestedProps = requestedProps And Not AppearancePropFlags.FontBold
			End If
		End Sub

		Friend Sub ResolveMemoFieldValueAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
			If Me.HasMemoFieldValueAppearance Then
				Me.MemoFieldValueAppearance.MergeData(appearance, requestedProps)
			End If

			Me.ResolvePageBodyAppearance(appearance, requestedProps)

			If Not appearance.HasPropertyBeenSet(AppearancePropFlags.FontName) _
				AndAlso (requestedProps And AppearancePropFlags.FontName) <> 0 Then
				appearance.FontData.Name = "Arial"
				requestedProps = requestedProps And Not AppearancePropFlags.FontName
			End If

			If Not appearance.HasPropertyBeenSet(AppearancePropFlags.FontSize) _
				AndAlso (requestedProps And AppearancePropFlags.FontSize) <> 0 Then
				appearance.FontData.SizeInPoints = 10.0F
				requestedProps = requestedProps And Not AppearancePropFlags.FontSize
			End If
		End Sub

#End Region ' Internal Methods

#Region "Event Methods"

		Protected Overridable Sub OnInitializeDayView(ByVal e As InitializeDayViewEventArgs)
			RaiseEvent InitializeDayView(Me, e)
		End Sub

		Protected Overridable Sub OnInitializeWeekView(ByVal e As InitializeWeekViewEventArgs)
			RaiseEvent InitializeWeekView(Me, e)
		End Sub

		Protected Overridable Sub OnInitializeMonthViewSingle(ByVal e As InitializeMonthViewSingleEventArgs)
			RaiseEvent InitializeMonthViewSingle(Me, e)
		End Sub

		Protected Overridable Sub OnInitializeMonthViewMulti(ByVal e As InitializeMonthViewMultiEventArgs)
			RaiseEvent InitializeMonthViewMulti(Me, e)
		End Sub

		Protected Overridable Sub OnInitializeDateHeaderMonthViewMulti(ByVal e As InitializeMonthViewMultiEventArgs)
			RaiseEvent InitializeDateHeaderMonthViewMulti(Me, e)
		End Sub

		Friend Overridable Sub InternalOnScheduleControlCreated(ByVal newControl As UltraScheduleControlBase)
			Me.OnScheduleControlCreated(newControl)
		End Sub

		Protected Overridable Sub OnScheduleControlCreated(ByVal newControl As UltraScheduleControlBase)
			newControl.CalendarInfo = Me.CalendarInfo
			newControl.CalendarLook = CalendarLook
			newControl.DrawFilter = DrawFilter
			newControl.CreationFilter = CreationFilter
			newControl.PrintDocument = Me

			' Every control follows the same order: forced settings, then the template's
			' properties, then the user's Initialize event, then settings that are applied last.
			' The template and handlers can override the first step but not the last.
			If TypeOf newControl Is UltraDayView Then
				Dim dayView As UltraDayView = TryCast(newControl, UltraDayView)
				' The solid border set here comes before the template copy, so a template's
				' BorderStyle replaces it.
				InitializePrintSettings(dayView, True)
				If Nothing IsNot TemplateDayView Then
					CopyProperties(TemplateDayView, dayView)
				End If
				Me.OnInitializeDayView(New InitializeDayViewEventArgs(dayView))
				' Scrolling, scrollbar and minimum slot settings are applied after the event, so a
				' handler cannot turn them back on.
				InitializePrintSettings(dayView, False)
			ElseIf TypeOf newControl Is UltraWeekView Then
				Dim weekView As UltraWeekView = TryCast(newControl, UltraWeekView)
				InitializePrintSettings(weekView, True)
				If Nothing IsNot TemplateWeekView Then
					CopyProperties(TemplateWeekView, weekView)
				End If
				Me.OnInitializeWeekView(New InitializeWeekViewEventArgs(weekView))
				InitializePrintSettings(weekView, False)
			ElseIf TypeOf newControl Is UltraMonthViewSingle Then
				Dim monthViewSingle As UltraMonthViewSingle = TryCast(newControl, UltraMonthViewSingle)
				InitializePrintSettings(monthViewSingle, True)
				If Nothing IsNot TemplateMonthViewSingle Then
					CopyProperties(TemplateMonthViewSingle, monthViewSingle)
				End If
				Me.OnInitializeMonthViewSingle(New InitializeMonthViewSingleEventArgs(monthViewSingle))
				InitializePrintSettings(monthViewSingle, False)
			ElseIf TypeOf newControl Is UltraMonthViewMultiBase Then
				Dim monthViewMulti As UltraMonthViewMulti = TryCast(newControl, UltraMonthViewMulti)
				InitializePrintSettings(monthViewMulti, True)
				' A date header control gets TemplateDateHeaderMonthViewMulti and
				' InitializeDateHeaderMonthViewMulti, never TemplateMonthViewMulti.
				If Me.PrintManager.IsDateHeaderMonthViewMulti(monthViewMulti) Then
					If Nothing IsNot TemplateDateHeaderMonthViewMulti Then
						CopyProperties(TemplateDateHeaderMonthViewMulti, monthViewMulti)
					End If
					Me.OnInitializeDateHeaderMonthViewMulti(New InitializeMonthViewMultiEventArgs(monthViewMulti))
				Else
					If Nothing IsNot TemplateMonthViewMulti Then
						CopyProperties(TemplateMonthViewMulti, monthViewMulti)
					End If
					Me.OnInitializeMonthViewMulti(New InitializeMonthViewMultiEventArgs(monthViewMulti))
				End If
				InitializePrintSettings(monthViewMulti, False)
			End If
		End Sub

#End Region ' Event Methods

#Region "Destructor and Dispose"

		Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
			If disposing Then

				' The license was obtained in the constructor and may be Nothing if validation
				' failed there.
				If Not license Is Nothing Then
					license.Dispose()
					license = Nothing
				End If

				' Unhooking the handlers stops later appearance changes from reaching a disposed
				' document.
				Me.DisposeAppearanceHolder(Me.dateHeaderAreaAppearanceHolder)
				Me.DisposeAppearanceHolder(Me.dateHeaderDayAppearanceHolder)
				Me.DisposeAppearanceHolder(Me.memoFieldValueAppearanceHolder)
				Me.DisposeAppearanceHolder(Me.memoFieldLabelAppearanceHolder)
				Me.DisposeAppearanceHolder(Me.memoTitleAppearanceHolder)
				Me.DisposeAppearanceHolder(Me.notesAreaAppearanceHolder)
				Me.DisposeAppearanceHolder(Me.notesAreaHeaderAppearanceHolder)
				Me.DisposeAppearanceHolder(Me.calendarDetailsHeaderAppearanceHolder)
				Me.DisposeAppearanceHolder(Me.calendarDetailsDescriptionAppearanceHolder)

				' Disposing the container also disposes the CalendarInfo and CalendarLook that
				' this document created. Instances assigned from outside were never added to it,
				' so they are not disposed.
				If _componentContainer IsNot Nothing Then
					_componentContainer.Dispose()
					_componentContainer = Nothing
				End If

			End If

			MyBase.Dispose(disposing)

		End Sub

#End Region ' Destructor and Dispose

#Region "OnSubObjectPropChanged"

		Protected Overrides Sub OnSubObjectPropChanged(ByVal propChangeInfo As PropChangeInfo)
			' Changes from a holder's root appearance are reported under that holder's property
			' ID. Anything not matched here goes to the base class.
			If Me.HasDateHeaderAreaAppearance AndAlso propChangeInfo.Source Is Me.dateHeaderAreaAppearanceHolder.RootAppearance Then
				Me.NotifyPropChange(PropertyIds.DateHeaderAreaAppearance, propChangeInfo)
			ElseIf Me.HasDateHeaderDayAppearance AndAlso propChangeInfo.Source Is Me.dateHeaderDayAppearanceHolder.RootAppearance Then
				Me.NotifyPropChange(PropertyIds.DateHeaderDayAppearance, propChangeInfo)
			ElseIf Me.HasMemoFieldLabelAppearance AndAlso propChangeInfo.Source Is Me.memoFieldLabelAppearanceHolder.RootAppearance Then
				Me.NotifyPropChange(PropertyIds.MemoFieldLabelAppearance, propChangeInfo)
			ElseIf Me.HasMemoFieldValueAppearance AndAlso propChangeInfo.Source Is Me.memoFieldValueAppearanceHolder.RootAppearance Then
				Me.NotifyPropChange(PropertyIds.MemoFieldValueAppearance, propChangeInfo)
			ElseIf Me.HasMemoTitleAppearance AndAlso propChangeInfo.Source Is Me.memoTitleAppearanceHolder.RootAppearance Then
				Me.NotifyPropChange(PropertyIds.MemoTitleAppearance, propChangeInfo)
			Else
				MyBase.OnSubObjectPropChanged(propChangeInfo)
			End If
		End Sub

#End Region ' OnSubObjectPropChanged

#Region "PropChange"

		Private isPrintInProgress As Boolean = False

#End Region ' PropChange

#Region "Base Class Overrides"

		''' <summary>
		''' The base BeginPrint runs first, so its handlers can cancel the print or still change
		''' properties before they are locked.
		''' </summary>
		Protected Overrides Sub OnBeginPrint(ByVal e As System.Drawing.Printing.PrintEventArgs)
			MyBase.OnBeginPrint(e)

			If Not e.Cancel Then

				' The print in progress flag is set after MyBase.OnBeginPrint so that
				' handlers of the BeginPrint event may still change properties.
				isPrintInProgress = True

				' If the print manager cannot start, the print is cancelled and OnPrintEnded runs
				' at once. That disposes the manager and clears the in-progress flag, so
				' properties are not left locked.
				If Not PrintManager.BeginPrint() Then
					e.Cancel = True
					Me.OnPrintEnded()

				End If
			End If
		End Sub

		Protected Overrides Sub OnEndPrint(ByVal e As System.Drawing.Printing.PrintEventArgs)
			' The flag is cleared before the manager is ended and disposed, so the document can be
			' edited again even if EndPrint or Dispose throws.
			isPrintInProgress = False
			' The field is checked rather than the PrintManager property, because reading the
			' property would create a new manager after the print is over.
			If Not _printManager Is Nothing Then
				_printManager.EndPrint()

				_printManager.Dispose()
				_printManager = Nothing
			End If
			MyBase.OnEndPrint(e)
		End Sub

		Protected Overrides Sub OnPrintPageBody(ByVal e As System.Drawing.Printing.PrintPageEventArgs)
			' The field is used here, not the lazily created property, so no manager is created
			' when page events arrive outside a started print.
			If Not _printManager Is Nothing Then
				_printManager.PrintPage(e)
			End If

			MyBase.OnPrintPageBody(e)
		End Sub

		Protected Overrides Sub OnPagePrinting(ByVal e As PagePrintingEventArgs)
			MyBase.OnPagePrinting(e)

			' A page cancelled by base handlers is not started in the print manager.
			If e.Cancel Then
				Return
			End If

			If Not _printManager Is Nothing Then
				_printManager.PrintPageStart(e)
			End If
		End Sub

		Protected Overrides Sub OnPagePrinted(ByVal e As PagePrintedEventArgs)
			' The base runs first, and the print manager finishes the page after any PagePrinted
			' handlers.
			MyBase.OnPagePrinted(e)
			If Not _printManager Is Nothing Then
				_printManager.PrintPageEnd(e)
			End If

		End Sub

		Protected Overrides Sub OnPrintEnded()
			' This is reached both on normal completion and from the failed start path in
			' OnBeginPrint. Disposing here leaves _printManager as Nothing for the next print.
			MyBase.OnPrintEnded()

			If Not _printManager Is Nothing Then
				_printManager.EndPrint()

				_printManager.Dispose()
				_printManager = Nothing
			End If

			' At the end of the print process, turn off our internal print in progress flag.
			'
			Me.isPrintInProgress = False
		End Sub

		''' <summary>Overridden. Called when serialization is initiated to allow one to serialize their custom properties.</summary>
		''' <param name="streamer">An instance of the <see cref="Infragistics.Shared.Serialization.ObjectStreamer"/> class.</param>
		Protected Overrides Sub GetObjectData(ByVal streamer As ObjectStreamer)
			' Only values that differ from their defaults are written. Each key must match a Case
			' name in DeserializeProperty, or the value is lost when the layout is loaded.
			MyBase.GetObjectData(streamer)

			Dim propsDic As IDictionary = streamer.Dictionary

			'Appearance
			' Only persist the compressWeekends property when it is not the default.
			'
			If _compressWeekends <> DefaultableBoolean.Default Then propsDic.Add("CompressWeekends", Me._compressWeekends)

			'Behavior
			If Me._printRange <> PrintRangeDefault Then propsDic.Add("PrintRange", Me._printRange)
			' Date.MinValue marks an unset date and is not written. Reset also uses it as the
			' default.
			If Me._startDate <> Date.MinValue Then propsDic.Add("StartDate", Me._startDate)
			If Me._endDate <> Date.MinValue Then propsDic.Add("EndDate", Me._endDate)
			' A zero time means "unset" and is left out, which matches the 00:00:00 DefaultValue.
			If Me._startTime <> TimeDefault Then propsDic.Add("StartTime", Me._startTime)
			If Me._endTime <> TimeDefault Then propsDic.Add("EndTime", Me._endTime)
			' The stored keys are spelled TriFolderStyle..., while the properties are spelled
			' TriFoldStyle.... Renaming either side breaks layouts that were saved earlier.
			If Me.triFolderStyleCenter <> TriFolderStyleCenterDefault Then propsDic.Add("TriFolderStyleCenter", Me.triFolderStyleCenter)
			If Me.triFolderStyleLeft <> TriFolderStyleLeftDefault Then propsDic.Add("TriFolderStyleLeft", Me.triFolderStyleLeft)
			If Me.triFolderStyleRight <> TriFolderStyleRightDefault Then propsDic.Add("TriFolderStyleRight", Me.triFolderStyleRight)

			'Layout
			If Me._weeklyLayoutStyle <> WeeklyLayoutStyleDefault Then propsDic.Add("WeeklyLayoutStyle", Me._weeklyLayoutStyle)

			If Me._monthlyLayoutStyle <> MonthlyLayoutStyleDefault Then propsDic.Add("MonthlyLayoutStyle", Me._monthlyLayoutStyle)

			'Append
			If Me._printStyle <> PrintStyleDefault Then propsDic.Add("PrintStyle", Me._printStyle)

			If Me._excludeNonWorkingDays <> ExcludeNonWorkingDaysDefault Then
				propsDic.Add("ExcludeNonWorkingDays", Me._excludeNonWorkingDays)
			End If

			If Me._includeBlankNotesArea <> IncludeBlankNotesAreaDefault Then propsDic.Add("IncludeBlankNotesArea", Me._includeBlankNotesArea)
			If Me._includeLinedNotesArea <> IncludeLinedNotesAreaDefault Then propsDic.Add("IncludeLinedNotesArea", Me._includeLinedNotesArea)
			If Me._includeCalendarInfoNotesArea <> IncludeCalendarInfoNotesAreaDefault Then propsDic.Add("IncludeCalendarInfoNotesArea", Me._includeCalendarInfoNotesArea)
			If Me._includeDateHeaderArea <> IncludeDateHeaderAreaDefault Then propsDic.Add("IncludeDateHeaderArea", Me._includeDateHeaderArea)
			If Me._maximumPagesPerDay <> PagesPerDateDefault Then propsDic.Add("MaximumPagesPerDay", Me._maximumPagesPerDay)
			If Me._maximumPagesPerMonth <> PagesPerDateDefault Then propsDic.Add("MaximumPagesPerMonth", Me._maximumPagesPerMonth)
			If Me._maximumPagesPerWeek <> PagesPerDateDefault Then propsDic.Add("MaximumPagesPerWeek", Me._maximumPagesPerWeek)

			If Me._calendarDetailsBreakMode <> CalendarDetailsBreakModeDefault Then propsDic.Add("CalendarDetailsBreakMode", Me._calendarDetailsBreakMode)
			If Me._memoBreakMode <> MemoBreakModeDefault Then propsDic.Add("MemoBreakMode", Me._memoBreakMode)
			If Me._triFoldLayoutStyle <> TriFoldLayoutStyleDefault Then propsDic.Add("TriFoldLayoutStyle", Me._triFoldLayoutStyle)
			If Me._dateHeaderCaptionStyle <> Infragistics.Win.UltraWinSchedule.DateHeaderCaptionStyle.Default Then propsDic.Add("DateHeaderCaptionStyle", Me._dateHeaderCaptionStyle)

			' Holders

			If Me.ShouldSerializeDateHeaderAreaAppearance() Then propsDic.Add("DateHeaderAreaAppearance", Me.dateHeaderAreaAppearanceHolder)
			If Me.ShouldSerializeDateHeaderDayAppearance() Then propsDic.Add("DateHeaderDayAppearance", Me.dateHeaderDayAppearanceHolder)
			If Me.ShouldSerializeMemoFieldLabelAppearance() Then propsDic.Add("MemoFieldLabelAppearance", Me.memoFieldLabelAppearanceHolder)
			If Me.ShouldSerializeMemoFieldValueAppearance() Then propsDic.Add("MemoFieldValueAppearance", Me.memoFieldValueAppearanceHolder)
			If Me.ShouldSerializeMemoTitleAppearance() Then propsDic.Add("MemoTitleAppearance", Me.memoTitleAppearanceHolder)
			If Me.ShouldSerializeCalendarDetailsHeaderAppearance() Then propsDic.Add("CalendarDetailsHeaderAppearance", Me.calendarDetailsHeaderAppearanceHolder)
			If Me.ShouldSerializeCalendarDetailsDescriptionAppearance() Then propsDic.Add("CalendarDetailsDescriptionAppearance", Me.calendarDetailsDescriptionAppearanceHolder)
			If Me.ShouldSerializeNotesAreaAppearance() Then propsDic.Add("NotesAreaAppearance", Me.notesAreaAppearanceHolder)
			If Me.ShouldSerializeNotesAreaHeaderAppearance() Then propsDic.Add("NotesAreaHeaderAppearance", Me.notesAreaHeaderAppearanceHolder)
		End Sub

		''' <summary>Overridden. Called when deserialization is requested for a particular property.</summary>
		''' <param name="entry">An instance of <see cref="SerializationEntry"/> which encapsulates a serialization data of the property.</param>
		Protected Overrides Sub DeserializeProperty(ByVal entry As SerializationEntry)
			Select Case entry.Name
				'Appearance
				Case "CompressWeekends" : Me._compressWeekends = Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), Me._compressWeekends)

					'Behavior
				Case "PrintRange" : Me._printRange = Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(SchedulePrintRange), Me._printRange)

				Case "StartDate" : Me._startDate = Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Date), Me._startDate)
				Case "EndDate" : Me._endDate = Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Date), Me._endDate)
				Case "StartTime" : Me._startTime = Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(TimeSpan), Me._startTime)
				Case "EndTime" : Me._endTime = Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(TimeSpan), Me._endTime)
				Case "TriFolderStyleCenter" : Me.triFolderStyleCenter = Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(TriFoldSectionStyle), Me.triFolderStyleCenter)
				Case "TriFolderStyleLeft" : Me.triFolderStyleLeft = Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(TriFoldSectionStyle), Me.triFolderStyleLeft)
				Case "TriFolderStyleRight" : Me.triFolderStyleRight = Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(TriFoldSectionStyle), Me.triFolderStyleRight)

					'Layout
				Case "WeeklyLayoutStyle" : Me._weeklyLayoutStyle = Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(WeeklyLayoutStyle), Me._weeklyLayoutStyle)
				Case "MonthlyLayoutStyle" : Me._monthlyLayoutStyle = Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(MonthlyLayoutStyle), Me._monthlyLayoutStyle)

					'printStyle
				Case "PrintStyle" : Me._printStyle = Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(SchedulePrintStyle), Me._printStyle)

				Case "ExcludeNonWorkingDays" : Me._excludeNonWorkingDays = Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Boolean), Me._excludeNonWorkingDays)
				Case "IncludeBlankNotesArea" : Me._includeBlankNotesArea = Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Boolean), Me._includeBlankNotesArea)
				Case "IncludeLinedNotesArea" : Me._includeLinedNotesArea = Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Boolean), Me._includeLinedNotesArea)
				Case "IncludeCalendarInfoNotesArea" : Me._includeCalendarInfoNotesArea = Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Boolean), Me._includeCalendarInfoNotesArea)
				Case "IncludeDateHeaderArea" : Me._includeDateHeaderArea = Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Boolean), Me._includeDateHeaderArea)
				Case "MaximumPagesPerDay" : Me._maximumPagesPerDay = Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Integer), Me._maximumPagesPerDay)
				Case "MaximumPagesPerMonth" : Me._maximumPagesPerMonth = Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Integer), Me._maximumPagesPerMonth)
				Case "MaximumPagesPerWeek" : Me._maximumPagesPerWeek = Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Integer), Me._maximumPagesPerWeek)
				Case "CalendarDetailsBreakMode" : Me._calendarDetailsBreakMode = Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(CalendarDetailsBreakMode), Me._calendarDetailsBreakMode)
				Case "MemoBreakMode" : Me._memoBreakMode = Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(MemoBreakMode), Me._memoBreakMode)

				Case "TriFoldLayoutStyle" : Me._triFoldLayoutStyle = Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(TriFoldLayoutStyle), Me._triFoldLayoutStyle)
				Case "DateHeaderCaptionStyle" : Me._dateHeaderCaptionStyle = Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(DateHeaderCaptionStyle), Me._dateHeaderCaptionStyle)

					' AppearancesHolders
				Case "DateHeaderAreaAppearance" : DeserializeAppearancePropertyHelper(entry, dateHeaderAreaAppearanceHolder)
				Case "DateHeaderDayAppearance" : DeserializeAppearancePropertyHelper(entry, dateHeaderDayAppearanceHolder)
				Case "MemoFieldLabelAppearance" : DeserializeAppearancePropertyHelper(entry, memoFieldLabelAppearanceHolder)
				Case "MemoFieldValueAppearance" : DeserializeAppearancePropertyHelper(entry, memoFieldValueAppearanceHolder)
				Case "MemoTitleAppearance" : DeserializeAppearancePropertyHelper(entry, memoTitleAppearanceHolder)
				Case "CalendarDetailsHeaderAppearance" : DeserializeAppearancePropertyHelper(entry, calendarDetailsHeaderAppearanceHolder)
				Case "CalendarDetailsDescriptionAppearance" : DeserializeAppearancePropertyHelper(entry, calendarDetailsDescriptionAppearanceHolder)
				Case "NotesAreaAppearance" : DeserializeAppearancePropertyHelper(entry, notesAreaAppearanceHolder)
				Case "NotesAreaHeaderAppearance" : DeserializeAppearancePropertyHelper(entry, notesAreaHeaderAppearanceHolder)

				Case Else : MyBase.DeserializeProperty(entry)
			End Select
		End Sub

		Private Sub DeserializeAppearancePropertyHelper(ByVal entry As SerializationEntry, ByRef appearanceHolder As AppearanceHolder)
			' The current holder is passed as the fallback value for the deserializer.
			Dim newHolder As AppearanceHolder = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(AppearanceHolder), appearanceHolder), AppearanceHolder)

			' An existing holder is updated in place. Its instance, and the SubObjectPropChanged
			' handler already attached to it, stay the same.
			If appearanceHolder IsNot Nothing Then
				appearanceHolder.InitializeFrom(newHolder)
			Else
				' A new holder only gets a change handler when deserialization produced one. If
				' the result is Nothing, the field stays empty.
				appearanceHolder = newHolder
				If Nothing IsNot appearanceHolder Then
					AddHandler appearanceHolder.SubObjectPropChanged, SubObjectPropChangeHandler
				End If
			End If
		End Sub

		''' <summary>
		''' Resets all properties of this print document to their default values and
		''' optionally destroys all objects created at run-time.
		''' </summary>
		''' <param name="deserializing">Determines whether the component is currently being deserialized. If true, component will not destroy objects created at run-time.</param>
		''' <exception cref="NotSupportedException">Attempted method call while a print operation is in progress.</exception>
		Public Overrides Sub Reset(ByVal deserializing As Boolean)
			' A reset or a layout load cannot happen during a print, because the property setters
			' below would be changing state that the print manager reads.
			If isPrintInProgress Then
				Throw New NotSupportedException("The component cannot be reset nor can a layout be loaded while a print operation is in progress.")
			End If

			' The base class is reset first, then the appearances, then the object references, and
			' finally the plain fields.
			MyBase.Reset(deserializing)

			' appearancesHolders
			Me.ResetDateHeaderAreaAppearance()
			Me.ResetDateHeaderDayAppearance()
			Me.ResetMemoFieldLabelAppearance()
			Me.ResetMemoFieldValueAppearance()
			Me.ResetMemoTitleAppearance()
			Me.ResetCalendarDetailsHeaderAppearance()
			Me.ResetCalendarDetailsDescriptionAppearance()
			Me.ResetNotesAreaAppearance()
			Me.ResetNotesAreaHeaderAppearance()

			' Objects
			If Not deserializing Then
				' Only reset these properties if they have been set. Otherwise we'll unnecessarily
				' create these if we access the properties.
				' 
				If Me._calendarInfo IsNot Nothing Then Me.CalendarInfo = Nothing
				If Me._calendarLook IsNot Nothing Then Me.CalendarLook = Nothing
				' During deserialization the filters, templates, calendar info and look are kept,
				' so a loaded layout does not drop references set in code.
				Me.CreationFilter = Nothing
				Me.DrawFilter = Nothing
				Me.TemplateDayView = Nothing
				Me.TemplateMonthViewMulti = Nothing
				Me.TemplateWeekView = Nothing
				Me.TemplateMonthViewSingle = Nothing
				Me.TemplateDateHeaderMonthViewMulti = Nothing
			End If


			' Category Appearance
			Me._compressWeekends = DefaultableBoolean.Default

			' Category Behavior
			Me._printRange = PrintRangeDefault

			' These fields are assigned directly, without the setters. So no change notification
			' and no in-print check runs for them.
			Me._startDate = Date.MinValue
			Me._endDate = Date.MinValue
			Me._startTime = TimeDefault
			Me._endTime = TimeDefault

			Me._excludeNonWorkingDays = ExcludeNonWorkingDaysDefault
			Me._includeBlankNotesArea = IncludeBlankNotesAreaDefault
			Me._includeLinedNotesArea = IncludeLinedNotesAreaDefault
			Me._includeCalendarInfoNotesArea = IncludeCalendarInfoNotesAreaDefault
			Me._includeDateHeaderArea = IncludeDateHeaderAreaDefault
			Me._maximumPagesPerDay = PagesPerDateDefault
			Me._maximumPagesPerWeek = PagesPerDateDefault
			Me._maximumPagesPerMonth = PagesPerDateDefault

			Me._monthlyLayoutStyle = MonthlyLayoutStyleDefault
			Me._printStyle = PrintStyleDefault
			Me.triFolderStyleCenter = TriFolderStyleCenterDefault
			Me.triFolderStyleLeft = TriFolderStyleLeftDefault
			Me.triFolderStyleRight = TriFolderStyleRightDefault
			Me._weeklyLayoutStyle = WeeklyLayoutStyleDefault

			Me._dateHeaderCaptionStyle = Infragistics.Win.UltraWinSchedule.DateHeaderCaptionStyle.Default
			Me._calendarDetailsBreakMode = CalendarDetailsBreakModeDefault

			Me._memoBreakMode = MemoBreakModeDefault

			Me._triFoldLayoutStyle = TriFoldLayoutStyleDefault

		End Sub

#End Region ' Base Class Overrides

#Region "Events"
		<LocalizedDescription("LD_UltraSchedulePrintDocument_E_InitializeDayView")> _
		<LocalizedCategory("LC_Format")> _
		Public Custom Event InitializeDayView As InitializeDayViewEventHandler
			AddHandler(ByVal value As InitializeDayViewEventHandler)
				MyBase.Events.AddHandler(EVENT_INITIALIZEDAYVIEW, value)
			End AddHandler
			RemoveHandler(ByVal value As InitializeDayViewEventHandler)
				MyBase.Events.RemoveHandler(EVENT_INITIALIZEDAYVIEW, value)
			End RemoveHandler
			RaiseEvent(ByVal sender As Object, ByVal e As InitializeDayViewEventArgs)
				' Handlers are kept in the base Events list under a static key, so only subscribed
				' events hold a delegate.
				Dim handler As InitializeDayViewEventHandler = DirectCast(MyBase.Events(EVENT_INITIALIZEDAYVIEW), InitializeDayViewEventHandler)
				If handler IsNot Nothing Then
					handler.Invoke(sender, e)
				End If
			End RaiseEvent
		End Event


		<LocalizedDescription("LD_UltraSchedulePrintDocument_E_InitializeWeekView")> _
		<LocalizedCategory("LC_Format")> _
		Public Custom Event InitializeWeekView As InitializeWeekViewEventHandler
			AddHandler(ByVal value As InitializeWeekViewEventHandler)
				MyBase.Events.AddHandler(EVENT_INITIALIZEWEEKVIEW, value)
			End AddHandler
			RemoveHandler(ByVal value As InitializeWeekViewEventHandler)
				MyBase.Events.RemoveHandler(EVENT_INITIALIZEWEEKVIEW, value)
			End RemoveHandler
			RaiseEvent(ByVal sender As Object, ByVal e As InitializeWeekViewEventArgs)
				Dim handler As InitializeWeekViewEventHandler = DirectCast(MyBase.Events(EVENT_INITIALIZEWEEKVIEW), InitializeWeekViewEventHandler)
				If handler IsNot Nothing Then
					handler.Invoke(sender, e)
				End If
			End RaiseEvent
		End Event


		<LocalizedDescription("LD_UltraSchedulePrintDocument_E_InitializeMonthViewSingle")> _
		<LocalizedCategory("LC_Format")> _
		Public Custom Event InitializeMonthViewSingle As InitializeMonthViewSingleEventHandler
			AddHandler(ByVal value As InitializeMonthViewSingleEventHandler)
				MyBase.Events.AddHandler(EVENT_INITIALIZEMONTHVIEWSINGLE, value)
			End AddHandler
			RemoveHandler(ByVal value As InitializeMonthViewSingleEventHandler)
				MyBase.Events.RemoveHandler(EVENT_INITIALIZEMONTHVIEWSINGLE, value)
			End RemoveHandler
			RaiseEvent(ByVal sender As Object, ByVal e As InitializeMonthViewSingleEventArgs)
				Dim handler As InitializeMonthViewSingleEventHandler = DirectCast(MyBase.Events(EVENT_INITIALIZEMONTHVIEWSINGLE), InitializeMonthViewSingleEventHandler)
				If handler IsNot Nothing Then
					handler.Invoke(sender, e)
				End If
			End RaiseEvent
		End Event


		<LocalizedDescription("LD_UltraSchedulePrintDocument_E_InitializeMonthViewMulti")> _
		<LocalizedCategory("LC_Format")> _
		Public Custom Event InitializeMonthViewMulti As InitializeMonthViewMultiEventHandler
			AddHandler(ByVal value As InitializeMonthViewMultiEventHandler)
				MyBase.Events.AddHandler(EVENT_INITIALIZEMONTHVIEWMULTI, value)
			End AddHandler
			RemoveHandler(ByVal value As InitializeMonthViewMultiEventHandler)
				MyBase.Events.RemoveHandler(EVENT_INITIALIZEMONTHVIEWMULTI, value)
			End RemoveHandler
			RaiseEvent(ByVal sender As Object, ByVal e As InitializeMonthViewMultiEventArgs)
				Dim handler As InitializeMonthViewMultiEventHandler = DirectCast(MyBase.Events(EVENT_INITIALIZEMONTHVIEWMULTI), InitializeMonthViewMultiEventHandler)
				If handler IsNot Nothing Then
					handler.Invoke(sender, e)
				End If
			End RaiseEvent
		End Event


		''' <summary>
		''' Notifies when DateHeaderMonthViewMulti is initialized.
		''' </summary>
		<LocalizedCategory("LC_Format")> _
		<LocalizedDescription("LD_UltraSchedulePrintDocument_E_InitializeDateHeaderMonthViewMulti")> _
		Public Custom Event InitializeDateHeaderMonthViewMulti As InitializeMonthViewMultiEventHandler
			AddHandler(ByVal value As InitializeMonthViewMultiEventHandler)
				MyBase.Events.AddHandler(EVENT_INITIALIZEDATEHEADERMONTHVIEWMULTI, value)
			End AddHandler
			RemoveHandler(ByVal value As InitializeMonthViewMultiEventHandler)
				MyBase.Events.RemoveHandler(EVENT_INITIALIZEDATEHEADERMONTHVIEWMULTI, value)
			End RemoveHandler
			RaiseEvent(ByVal sender As Object, ByVal e As InitializeMonthViewMultiEventArgs)
				Dim handler As InitializeMonthViewMultiEventHandler = DirectCast(MyBase.Events(EVENT_INITIALIZEDATEHEADERMONTHVIEWMULTI), InitializeMonthViewMultiEventHandler)
				If handler IsNot Nothing Then
					handler.Invoke(sender, e)
				End If
			End RaiseEvent
		End Event


#End Region ' Events

#Region "IUltraLicensedComponent Members"

		Private ReadOnly Property IUltraLicensedComponent_License() As Infragistics.Shared.UltraLicense Implements Infragistics.Shared.IUltraLicensedComponent.License
			Get
				Return license
			End Get
		End Property

#End Region ' IUltraLicensedComponent Members

		''' <summary>
		''' Type converter for the StartTime and EndTime properties.
		''' </summary>
		Friend Class StartEndTimeTypeConverter
			Inherits System.ComponentModel.TimeSpanConverter

			''' <summary>
			''' Returns whether this object supports a standard set of values that can be picked from a list.
			''' </summary>
			''' <param name="context">The context object.</param>
			''' <returns>Always true.</returns>
			Public Overrides Function GetStandardValuesSupported(ByVal context As ITypeDescriptorContext) As Boolean
				Return True
			End Function

			''' <summary>
			''' Returns a collection of standard values.
			''' </summary>
			''' <param name="context">The context object.</param>
			''' <returns>A new TypeConverter.StandardValuesCollection containing the half-hour time values.</returns>
			Public Overrides Function GetStandardValues(ByVal context As ITypeDescriptorContext) As TypeConverter.StandardValuesCollection
				Dim arr As New ArrayList()

				Dim minTime As TimeSpan = TimeSpan.Zero
				' 864000000000 ticks is exactly one day (10,000,000 ticks per second times 86,400
				' seconds). Without limits, the list runs from 0:00 to 24:00.
				Dim maxTime As TimeSpan = New TimeSpan(864000000000)

				Dim schedulePrintDocument As UltraSchedulePrintDocument = If(context Is Nothing, Nothing, TryCast(context.Instance, UltraSchedulePrintDocument))

				If schedulePrintDocument IsNot Nothing Then
					Dim startTimeProperty As PropertyDescriptor = TypeDescriptor.GetProperties(schedulePrintDocument)("StartTime")
					Dim endTimeProperty As PropertyDescriptor = TypeDescriptor.GetProperties(schedulePrintDocument)("EndTime")

					' The property being edited is told apart by comparing descriptors. StartTime
					' is offered values up to EndTime, and EndTime is offered values from
					' StartTime, so the pair cannot be picked out of order from the list.
					If startTimeProperty.Equals(context.PropertyDescriptor) Then
						' ShouldSerializeValue is False while EndTime is at its 00:00:00 default.
						' So an unset EndTime does not cap the StartTime list at midnight.
						If endTimeProperty.ShouldSerializeValue(schedulePrintDocument) Then
							maxTime = schedulePrintDocument.EndTime
						End If

						' StartTime is capped at 23:30, the last slot start that time resolution
						' keeps.
						If maxTime > New TimeSpan(23, 30, 0) Then
							maxTime = New TimeSpan(23, 30, 0)
						End If

					ElseIf endTimeProperty.Equals(context.PropertyDescriptor) Then
						If startTimeProperty.ShouldSerializeValue(schedulePrintDocument) Then
							minTime = schedulePrintDocument.StartTime
						End If

						' EndTime choices start no earlier than 0:30, so the list never offers a
						' zero-length first slot.
						If minTime < New TimeSpan(0, 30, 0) Then
							minTime = New TimeSpan(0, 30, 0)
						End If
					End If
				End If

				' Only half-hour values are listed. A limit such as 9:15 is not listed itself, and
				' the loop moves on to the next boundary.
				Dim iter As TimeSpan = minTime
				' Both ends are inclusive. With no limits this yields 49 entries, from 0:00 to
				' 24:00.
				Do While iter <= maxTime
					If iter.TotalMinutes Mod 30 = 0 Then
						arr.Add(ConvertToString(context, Nothing, iter))
					End If
					If iter.TotalMinutes Mod 30 = 0 Then
						iter = iter.Add(New TimeSpan(0, 30, 0))
					Else
						' Rounds up to the next half hour. For 9:15 that is 555 minutes: (555 \ 30
						' + 1) * 30 = 570 minutes, which is 9:30.
						iter = New TimeSpan(0, (CInt(Fix(iter.TotalMinutes)) \ 30 + 1) * 30, 0)
					End If
				Loop

				Return New TypeConverter.StandardValuesCollection(arr)
			End Function

			''' <summary>
			''' Overrides ConvertFrom
			''' </summary>
			''' <param name="context">The context object.</param>
			''' <param name="culture">The culture information.</param>
			''' <param name="value">The object to convert.</param>
			''' <returns>String to object depending on the underlying type of property.</returns>
			Public Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object) As Object
				If TypeOf value Is String Then
					' An empty string means "unset", which is the zero default that both
					' properties treat as not given.
					If CStr(value).Length = 0 Then
						Return TimeSpan.Zero
					End If
					Try
						' Parsing uses the short time pattern of the supplied culture. With
						' NoCurrentDateDefault the date part stays at DateTime.MinValue, so
						' midnight parses to zero ticks.
						Dim dtValue As DateTime = DateTime.ParseExact(CStr(value), "t", culture, DateTimeStyles.NoCurrentDateDefault)
						' Zero ticks can only come from midnight, because the date part parsed to
						' DateTime.MinValue.
						If dtValue.Ticks = 0 Then
							' Midnight means 24:00 for EndTime and 0:00 for anything else. The
							' display of a one-day EndTime, which formats as midnight of the next
							' day, therefore converts back to one day.
							If context IsNot Nothing AndAlso context.PropertyDescriptor IsNot Nothing AndAlso context.PropertyDescriptor.Name = "EndTime" Then
								Return New TimeSpan(864000000000)
							End If
							Return TimeSpan.Zero
						End If
						Return dtValue.TimeOfDay
					Catch
					End Try
				End If
				' Text that is not a short time, or that fails to parse, falls through to the
				' TimeSpanConverter format.
				Return MyBase.ConvertFrom(context, culture, value)
			End Function
			''' <summary>
			''' Overrides ConvertTo
			''' </summary>
			''' <param name="context">The context object.</param>
			''' <param name="culture">The culture information.</param>
			''' <param name="value">The object to convert.</param>
			''' <param name="destinationType">The destination type.</param>
			''' <returns>Object converted into a String.</returns>
			Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object

				If destinationType Is GetType(String) AndAlso TypeOf value Is TimeSpan Then
					Dim timeSpanValue As TimeSpan = CType(value, TimeSpan)

					' The span is added to a real date only so it can be formatted with the short
					' time pattern. A one-day span shows as the next day's midnight, and
					' ConvertFrom maps that back to 24:00 for EndTime.
					Dim dt As Date = Date.Today
					dt = dt.AddTicks(timeSpanValue.Ticks)

					Return dt.ToString("t")
				End If

				If destinationType Is GetType(String) AndAlso TypeOf value Is String Then
					' A string is normalised by parsing it and then formatting the resulting
					' TimeSpan.
					Dim converted As Object = Me.ConvertFrom(context, culture, value)

					If converted IsNot Nothing Then
						Return converted.ToString()

					End If
				End If

				Return MyBase.ConvertTo(context, culture, value, destinationType)
			End Function

		End Class

	End Class

#End Region ' UltraSchedulePrintDocument

End Namespace
