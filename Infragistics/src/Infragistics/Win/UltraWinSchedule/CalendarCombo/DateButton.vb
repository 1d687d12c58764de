#Region "Using directives"

Imports Infragistics.Win.UltraWinSchedule.CalendarCombo
Imports System.ComponentModel
Imports System.ComponentModel.Design.Serialization
Imports System.Drawing
Imports System.Reflection
Imports System.Runtime.Serialization
Imports Infragistics.Shared
Imports Infragistics.Shared.Serialization

#End Region ' Using directives

#Region "Infragistics Code"

Namespace Infragistics.Win.UltraWinSchedule.CalendarCombo

	''' <summary>
	''' Represents a button in a control's 
	''' <see cref="DateButtonsCollection"/>.
	''' </summary>
	''' <remarks>
	''' <para>A <see cref="DateButton"/> controls the placement and behavior of 
	''' a button placed in the date button area to the left of the 
	''' <see cref="UltraCalendarCombo"/>'s month view calendar. The <see cref="DateButton"/> 
	''' determines the caption of the button and the date that clicking on that 
	''' button will take the month view to.</para>
	''' <para>A <see cref="DateButton"/> instance gets added to the 
	''' <see cref="DateButtonsCollection"/> via the <b>DateButtons</b> property of the 
	''' <see cref="UltraCalendarCombo"/>. An existing <see cref="DateButton"/> can be accessed 
	''' from the <see cref="DateButtonsCollection"/> via the index operator.</para>
	''' <para>A <see cref="DateButton"/>is considered to be initialized whenever its <b>Owner</b> 
	''' property is not <b>Nothing</b>.</para>
	''' </remarks>
	<Serializable(), TypeConverter(GetType(DateButton.DateButtonTypeConverter))> _
	Public Class DateButton
		Inherits KeyedSubObjectBase
		Implements ISerializable

		' Default values

		' rather than have a hard-coded caption, we need to pick it based on
		' the type. This value is used to signify using the default caption
		' for a given type.
		'
		Private Shared ReadOnly captionDefault As String = Nothing
		Private Const typeDefault As DateButtonType = DateButtonType.Today
		Private Const actionDefault As DateButtonAction = DateButtonAction.SelectDay
		''' <summary>
		''' This is evaluated once, when the type is first initialized. ShouldSerializeDate and
		''' ResetDate compare against that fixed day, not against the current day.
		''' </summary>
		Private Shared ReadOnly dateDefault As DateTime = DateTime.Today
		Private Shared ReadOnly toolTipDefault As String = String.Empty
		Private Const visibleDefault As Boolean = True

		' serialization names
		Private Const serializeCaption As String = "Caption"
		Private Const serializeAction As String = "Action"
		Private Const serializeType As String = "Type"
		Private Const serializeDate As String = "Date"
		Private Const serializeToolTip As String = "ToolTip"
		Private Const _serializeTag As String = "Tag"
		Private Const serializeVisible As String = "Visible"

#Region "Private Variables"
		Private _caption As String = DateButton.captionDefault
		Private _type As DateButtonType = DateButtonType.Today
		Private _action As DateButtonAction = DateButtonAction.SelectDay
		Private _date As DateTime = DateButton.dateDefault
		Private _toolTip As String = DateButton.toolTipDefault
		Private _visible As Boolean = DateButton.visibleDefault
		' private variables
		Private monthViewControl As UltraMonthViewMultiBase = Nothing
#End Region ' Private Variables

#Region "Constructors"
		Private Sub InitControlProps(ByVal owningControl As UltraMonthViewMultiBase, ByVal type As DateButtonType, ByVal caption As String)
			Debug.Assert(owningControl IsNot Nothing)
			' A Nothing owner throws ArgumentNullException in every build. The assert fires only
			' in debug builds.
			If owningControl Is Nothing Then Throw New ArgumentNullException()
			Me.monthViewControl = owningControl
			Me._type = type
			Me._caption = caption
		End Sub ' InitControlProps

		''' <summary>
		''' Initializes a new <see cref="DateButton"/>
		''' </summary>
		Public Sub New()
		End Sub ' New

		''' <summary>
		''' Initializes a new <see cref="DateButton"/>
		''' </summary>
		''' <param name="key">Initial value for the <see cref="Key"/> property, or Nothing.</param>
		''' <param name="owningControl"> The instance of <see cref="UltraMonthViewMultiBase"/>-derived class
		''' for which objects of this type are used.</param>
		''' <param name="type"> Specifies the type of <see cref="DateButton"/> to add. </param>
		''' <remarks>
		''' <p>For type parameters, see the <see cref="DateButton.Type"/> property. </p>
		''' For information regarding the other parameters, see the  
		''' <see cref="DateButtonsCollection.Add(String,DateButtonType, String)">Add</see> method of the 
		''' <see cref="DateButtonsCollection"/> class.  
		''' </remarks>
		Friend Sub New(ByVal key As String, ByVal owningControl As UltraMonthViewMultiBase, ByVal type As DateButtonType)
			MyBase.New(key)
			InitControlProps(owningControl, type, DateButton.captionDefault)
		End Sub ' New

		''' <summary>
		''' Initializes a new <see cref="DateButton"/>
		''' </summary>
		''' <param name="key">Initial value for the <see cref="Key"/> property, or Nothing.</param>
		''' <param name="owningControl"> The instance of <see cref="UltraMonthViewMultiBase"/>-derived class
		''' for which objects of this type are used.</param>
		''' <param name="type"> Specifies the type of <see cref="DateButton"/> to add. </param>
		''' <param name="caption">The caption to be displayed inside the 
		''' <see cref="DateButton"/>.</param>
		''' <remarks>
		''' <p>For type parameters, see the <see cref="DateButton.Type"/> property. </p>
		''' <p>For the caption parameter, see the <see cref="DateButton.Caption"/> property. </p> 
		''' For information regarding the other parameters, see the  
		''' <see cref="DateButtonsCollection.Add(String,DateButtonType,String)">Add</see> method of the 
		''' <see cref="DateButtonsCollection"/> class.  
		''' </remarks>
		Friend Sub New(ByVal key As String, ByVal owningControl As UltraMonthViewMultiBase, ByVal type As DateButtonType, ByVal caption As String)
			MyBase.New(key)
			InitControlProps(owningControl, type, caption)
		End Sub ' New

		''' <summary>
		''' Initializes a new <see cref="DateButton"/>
		''' </summary>
		''' <param name="owningControl"> The instance of <see cref="UltraMonthViewMultiBase"/>-derived class
		''' for which objects of this type are used.</param>
		''' <param name="type"> Specifies the type of <see cref="DateButton"/> to add. </param>
		''' <remarks>
		''' <p>For type parameters, see the <see cref="DateButton.Type"/> property. </p>
		''' <p>For information regarding the other parameters, see the  
		''' <see cref="DateButtonsCollection.Add(DateButtonType)">Add</see> method of the 
		''' <see cref="DateButtonsCollection"/> class.  </p>
		''' </remarks>
		Friend Sub New(ByVal owningControl As UltraMonthViewMultiBase, ByVal type As DateButtonType)
			MyBase.New()
			InitControlProps(owningControl, type, DateButton.captionDefault)
		End Sub ' New

		''' <summary>
		''' Initializes a new <see cref="DateButton"/>
		''' </summary>
		''' <param name="owningControl"> The instance of <see cref="UltraMonthViewMultiBase"/>-derived class
		''' for which objects of this type are used.</param>
		''' <param name="type"> Specifies the type of <see cref="DateButton"/> to add. </param>
		''' <param name="caption">The caption to be displayed inside the 
		''' DateButton.</param>
		''' <remarks>
		''' <p>For type parameters, see the <see cref="DateButton.Type"/> property. </p>
		''' <p>For the caption parameter, see the <see cref="DateButton.Caption"/> property. </p> 
		''' <p>For information regarding the other parameters, see the  
		''' <see cref="DateButtonsCollection.Add(DateButtonType,String)">Add</see> method of the 
		''' <see cref="DateButtonsCollection"/> class.  </p>
		''' </remarks>
		Friend Sub New(ByVal owningControl As UltraMonthViewMultiBase, ByVal type As DateButtonType, ByVal caption As String)
			MyBase.New()
			InitControlProps(owningControl, type, caption)
		End Sub ' New

		''' <summary>
		''' Initializes a new <see cref="DateButton"/>
		''' </summary>
		''' <param name="info">The <see cref="SerializationInfo"/> object.</param>
		''' <param name="context">The <see cref="StreamingContext"/> object.</param>
		''' <remarks>
		''' <p>The constructor implements the ISerializabe interface for the <see cref="DateButton"/>.</p>
		''' </remarks>
		Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			' Entries are matched by name and unknown names are ignored. Fields that are not
			' present keep their initializers. The owner stays Nothing until InitOwningControl is
			' called.
			Dim e As SerializationEntry

			Dim enumerator As SerializationInfoEnumerator = info.GetEnumerator()

			While enumerator.MoveNext()
				e = enumerator.Current

				Select Case e.Name
					Case DateButton.serializeCaption
						Me._caption = CStr(Utils.DeserializeProperty(e, GetType(String), Me._caption))
						Exit Select
					Case DateButton.serializeType
						Me._type = CType(Utils.DeserializeProperty(e, GetType(DateButtonType), Me._type), DateButtonType)
						Exit Select
					Case DateButton.serializeAction
						Me._action = CType(Utils.DeserializeProperty(e, GetType(DateButtonAction), Me._action), DateButtonAction)
						Exit Select
					Case DateButton.serializeDate
						Me._date = CType(Utils.DeserializeProperty(e, GetType(DateTime), Me._date), DateTime)
						Exit Select
					Case DateButton.serializeToolTip
						Me._toolTip = CStr(Utils.DeserializeProperty(e, GetType(String), Me._toolTip))
						Exit Select
					Case DateButton._serializeTag
						DeserializeTag(e)
						Exit Select
					Case DateButton.serializeVisible
						Me._visible = CBool(Utils.DeserializeProperty(e, GetType(Boolean), Me._visible))
						Exit Select
					' This literal must match the name written in GetObjectData.
					Case "Key"
						Me.Key = CStr(Utils.DeserializeProperty(e, GetType(String), Me.Key))
						Exit Select

				End Select
			End While

		End Sub ' New
#End Region ' Constructors

#Region "ISerializable Methods"

		''' <summary>
		''' Only values that differ from their defaults are written. A missing entry therefore
		''' reloads as the field initializer, so those initializers must stay equal to the defaults.
		''' Action is written as an Integer, while Type is written as the enum.
		''' </summary>
		Private Sub System_Runtime_Serialization_ISerializable_GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData

			If ShouldSerializeAction() Then Utils.SerializeProperty(info, DateButton.serializeAction, CInt(Me._action))
			If ShouldSerializeType() Then Utils.SerializeProperty(info, DateButton.serializeType, Me._type)
			If ShouldSerializeCaption() Then Utils.SerializeProperty(info, DateButton.serializeCaption, Me._caption)
			If ShouldSerializeDate() Then Utils.SerializeProperty(info, DateButton.serializeDate, Me._date)
			Me.SerializeTag(info)
			If ShouldSerializeToolTip() Then Utils.SerializeProperty(info, DateButton.serializeToolTip, Me._toolTip)
			If ShouldSerializeVisible() Then Utils.SerializeProperty(info, DateButton.serializeVisible, Me.Visible)
			If ShouldSerializeKey() Then Utils.SerializeProperty(info, "Key", Me.Key)

			' The overridable hook runs last, so derived classes can only add entries, not replace
			' the ones above.
			Me.GetObjectData(info, context)

		End Sub ' GetObjectData

		''' <summary>
		''' Adds additional data to the serialization info in derived classes.
		''' </summary>
		Protected Overridable Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
		End Sub ' GetObjectData

#End Region ' ISerializable Methods

#Region "Methods"

		Friend Sub InitOwningControl(ByVal owningControl As UltraMonthViewMultiBase)
			Me.monthViewControl = owningControl

		End Sub

#Region "ShouldSerialize/Reset"
		''' <summary>
		''' Invoked by the designer to determine whether to serialize a <see cref="DateButton"/>.
		''' </summary>
		<EditorBrowsableAttribute(EditorBrowsableState.Never)> _
		Public Function ShouldSerialize() As Boolean
			' Every button in the collection is written, even when all of its values are defaults.
			Return True

		End Function ' ShouldSerialize

		''' <summary>
		''' Restores the <see cref="DateButton"/> to its default state.
		''' </summary>
		Public Sub Reset()

			' Caption is reset before Type, and each setter raises its own notification when a
			' value changes.
			Me.ResetAction()
			Me.ResetCaption()
			Me.ResetDate()
			Me.ResetTag()
			Me.ResetToolTip()
			Me.ResetVisible()
			Me.ResetType()
			Me.ResetKey()

		End Sub

#End Region ' ShouldSerialize/Reset

#Region "DefaultCaption"


		''' <summary>
		''' Texts come from localized resources. Case Else also handles values that never went
		''' through the Type setter's check, such as ones read by the deserializing constructor.
		''' </summary>
		Private Function DefaultCaption(ByVal type As DateButtonType) As String

			Select Case type

				Case DateButtonType.ActiveDay
					Return SR.GetString("LDR_DateButton_DefCaption_Active")

				Case DateButtonType.Custom
					Return SR.GetString("LDR_DateButton_DefCaption_Custom")

				Case DateButtonType.MaxDate
					Return SR.GetString("LDR_DateButton_DefCaption_Max")

				Case DateButtonType.MinDate
					Return SR.GetString("LDR_DateButton_DefCaption_Min")

				Case DateButtonType.NullDate
					Return SR.GetString("LDR_DateButton_DefCaption_None")

				Case Else
					Debug.Assert(type = DateButtonType.Today)
					Return SR.GetString("LDR_DateButton_DefCaption_Today")

			End Select

		End Function ' DefaultCaption
#End Region ' DefaultCaption

#End Region ' Methods

#Region "Properties"

		'
		' Type
		'
		''' <summary>
		''' Specifies the type of <see cref="DateButton"/>.
		''' </summary>
		''' <remarks>
		''' <p class="body">The <b>Type</b> property is used to specify the type of <see cref="DateButton"/> instance.
		''' <br>The following constants are used to set the the <b>Type</b> property:</br>
		''' <ul type="disc">
		''' <li><b>ActiveDay</b> - sets the month view's active day to the date specified in DateButton.Date.</li>
		''' <li><b>Custom</b> - allows you to create your own type of <see cref="DateButton"/>. This is the type to use when 
		''' adding a new <see cref="DateButton"/> whose functionality is not covered by any of the standard instances of 
		''' <see cref="DateButtonType"/>.</li>
		''' <li><b>MaxDate</b> - sets the month displayed in the month view to the maximum date available. If there is no 
		''' maximum date then no month will be displayed.</li>
		''' <li><b>MinDate</b> - sets the month displayed in the month view to the minimum date available. If there is no 
		''' minimum date then no month will be displayed.</li>
		''' <li><b>NullDate</b> - sets the month view's active day to Nothing (null DateTime).</li>
		''' <li><b>Today</b> - sets the month view's active day to Today's date (wherever that is set based on 
		''' DateTimeInfo.Today (default DateTime.Now)).</li></ul>
		''' The following code sample shows how to add a new <i>Today</i> <b>DateButton</b> to the <b>DateButtons</b> 
		''' collection of the <b>UltraCalendarCombo</b>:
		''' <p class="code">
		''' [Visual Basic]<br>UltraCalendarCombo1.DateButtons.Add( DateButtonType.Today, "All-Time High" )</BR>
		''' [C#]<br>this.ultraCalendarCombo1.DateButtons.Add( DateButtonType.Today, "All-Time High" );</br>
		''' </p>
		''' </p>
		''' </remarks>
		<LocalizedDescription("LD_DateButton_P_Type")> _
		<LocalizedCategory("LC_Behavior")> _
		Public Property Type() As DateButtonType
			Get
				Return Me._type
			End Get
			Set(ByVal value As DateButtonType)

				' Assigning the current value returns before validation and raises no
				' notification. A new value is checked against the defined DateButtonType members.
				' A change of Type also changes what Caption returns while the caption is Nothing,
				' but only the type notification is raised.
				If value <> Me._type Then

					If Not System.Enum.IsDefined(GetType(DateButtonType), value) Then
						Throw New ArgumentException()
					End If

					Me._type = value

					Me.NotifyPropChange(PropertyIds.DateButtonType)
				End If

			End Set
		End Property ' Type

		Protected Function ShouldSerializeType() As Boolean
			' Today is the default type, the same as typeDefault and the field initializer.
			Return Me._type <> DateButtonType.Today
		End Function ' ShouldSerializeType

		<EditorBrowsableAttribute(EditorBrowsableState.Advanced)> _
		Public Sub ResetType()
			Me.Type = DateButtonType.Today
		End Sub ' ResetType

		'
		'Action
		'
		''' <summary>
		''' Specifies the action to be executed by the <see cref="DateButton"/>.
		''' </summary>
		''' <remarks>
		''' <p class="body">The <b>Action</b> property is used to specify the action to be 
		''' executed by the <see cref="DateButton"/> when it is clicked.
		''' The following constants can be used to set the <b>Action</b> property:</p>
		''' <p class="body">
		''' <ul type="disc">
		''' <li><b>SelectDay</b> -  sets the active day based on date the date and type parameters.</li>
		''' <li><b>TodaysDate</b> - sets the active day based on the date information stored in DateTimeInfo.Today.</li>
		''' <li><b>UseAsDate</b> - if the type of <see cref="DateButton"/> is ActiveDay then the active day is set 
		''' based on the <see cref="DateButton.Date">DateButton.Date</see> property. Otherwise the current date for the given type
		'''  of <see cref="DateButton"/> is determined and the active day is set based on that DateTime.</li></ul></p>
		''' <p class="body">
		''' The following code sample shows how modify the <b>Action</b> property:
		''' <p class="code">
		'''[Visual Basic]<br>Dim button As DateButton = 
		'''UltraCalendarCombo1.DateButtons("todayButton")
		'''<BR>button.Action = DateButtonAction.SelectDay</BR>
		'''[C#]<br>DateButton button = 
		'''this.ultraCalendarCombo1.DateButtons["todayButton"];</br>
		'''<br>button.Action = DateButtonAction.SelectDay;</br></p>
		''' </remarks>
		<LocalizedDescription("LD_DateButton_P_Action")> _
		<LocalizedCategory("LC_Behavior")> _
		Public Property Action() As DateButtonAction
			Get
				Return Me._action
			End Get
			Set(ByVal value As DateButtonAction)

				' Same rule as Type: an equal value is a no-op, and an undefined value throws
				' ArgumentException.
				If value <> Me._action Then

					If Not System.Enum.IsDefined(GetType(DateButtonAction), value) Then
						Throw New ArgumentException()
					End If

					Me._action = value

					Me.NotifyPropChange(PropertyIds.DateButtonAction)
				End If

			End Set
		End Property ' Action

		Protected Function ShouldSerializeAction() As Boolean
			' SelectDay is the default action, matching the field initializer.
			Return Me._action <> DateButtonAction.SelectDay
		End Function ' ShouldSerializeAction

		<EditorBrowsableAttribute(EditorBrowsableState.Advanced)> _
		Public Sub ResetAction()
			Me.Action = DateButtonAction.SelectDay
		End Sub ' ResetAction

		'
		' Caption
		'
		''' <summary>
		''' Specifies the text or caption displayed in the <see cref="DateButton"/>.
		''' </summary>
		''' <remarks>
		''' <p class="body">Specifies the text or caption displayed in the <see cref="DateButton"/>. If the Caption property is empty then the 
		''' default caption is used based on the <see cref="DateButton.Type">DateButton.Type</see> property. 
		''' If a value is assigned to the Caption property then the <see cref="DateButton"/>'s caption will 
		''' display the value regardless of the 
		''' <see cref="DateButton.Type">DateButton.Type</see>. (See <see cref="DateButtonType"/> 
		''' for more information.) The default caption values are:
		'''<ul type="disc">
		''' <li><b>ActiveDay</b> - "Active Day"</li>
		''' <li><b>Custom</b> - "New Button"</li>
		''' <li><b>MaxDate</b> - "Max Date"</li>
		''' <li><b>MinDate</b> - "Min Date"</li>
		''' <li><b>NullDate</b> - "None"</li>
		''' <li><b>Today</b> - "Today"</li></ul></p>
		''' </remarks>
		<LocalizedDescription("LD_DateButton_P_Caption")> _
		<LocalizedCategory("LC_Appearance")> _
		Public Property Caption() As String
			Get

				' Only Nothing selects the type's default text. An empty string is shown as an
				' empty caption.
				If String.Equals(Me._caption, DateButton.captionDefault) Then
					Return DefaultCaption(Me.Type)
				Else
					Return Me._caption
				End If

			End Get

			Set(ByVal Value As String)
				' Setting the caption to Nothing switches it back to following Type.
				If Not String.Equals(Me._caption, Value) Then
					Me._caption = Value
					Me.NotifyPropChange(PropertyIds.DateButtonCaption)
				End If
			End Set
		End Property ' Caption

		Protected Function ShouldSerializeCaption() As Boolean
			' The caption is not written when it is Nothing or when it equals the current type's
			' default text. For example, a Today button whose caption was set to the Today text
			' saves no caption and reloads as Nothing, so it follows the default text from then
			' on.
			Return (Not String.Equals(Me._caption, DateButton.captionDefault) AndAlso Not String.Equals(Me._caption, Me.DefaultCaption(Me.Type)))
		End Function ' ShouldSerializeCaption

		<EditorBrowsableAttribute(EditorBrowsableState.Advanced)> _
		Public Sub ResetCaption()
			Me.Caption = DateButton.captionDefault
		End Sub ' ResetCaption

		'
		' Date
		'
		''' <summary>
		''' Specifies a target <b>DateTime</b> for a given <see cref="DateButton"/>.
		''' </summary>
		''' <remarks>
		''' <p class="body">The <b>Date</b> property of a <see cref="DateButton"/> specifies the target date for the action to be executed. If
		''' the <see cref="DateButton.Action">DateButton.Action</see> property is set to UseAsDate then the target date is set to 
		''' the date stored in the DateButton's <b>Date</b> property whatever the <see cref="DateButton.Type">DateButton.Type </see>. 
		''' If the <b>Action</b> property is not set
		''' to UseAsDate then the Type determines the target date as follows: 
		'''<ul type="disc">
		''' <li><b>ActiveDay</b> - the target date is set to the date in the <b>Date</b> property.</li>
		''' <li><b>Custom</b> - the target date is set to the date in the <b>Date</b> property.</li>
		''' <li><b>MaxDate</b> - the target date is set to the maximum date available. If there is no 
		''' maximum date then no month will be displayed.</li>
		''' <li><b>MinDate</b> - the target date is set to the minimum date available. If there is no 
		''' maximum date then no month will be displayed.</li>
		''' <li><b>NullDate</b> - the target date is set to the the active day based on Nothing (null 
		''' DateTime).</li>
		''' <li><b>Today</b> - the target date is set to the date information stored in the DateTimeInfo.Today 
		''' property.</li></ul></p>
		''' <p class="body">
		''' The following code sample shows how modify the date of a <see cref="DateButton"/>:
		''' <p class="code">
		'''[Visual Basic]<br>Dim button As DateButton = 
		'''UltraCalendarCombo1.DateButtons("todayButton")
		'''<BR>button.Action = DateButtonAction.UseAsDate
		'''button.Type = DateButtonType.ActiveDay;</BR>
		'''button.Date = New Date(2010, 27, 05)</p>
		'''[C#]<br>DateButton button = 
		'''this.ultraCalendarCombo1.DateButtons["todayButton"];</br>
		'''<br>button.Action = DateButtonAction.UseAsDate;
		'''button.Type = DateButtonType.ActiveDay;</br>
		'''button.Date = new Date(2010, 27, 05);</p>
		''' </remarks>
		<LocalizedDescription("LD_DateButton_P_Date")> _
		<LocalizedCategory("LC_Data")> _
		Public Property [Date]() As DateTime
			Get
				Return Me._date
			End Get

			Set(ByVal Value As DateTime)
				If Me._date <> Value Then
					Me._date = Value
					Me.NotifyPropChange(PropertyIds.[Date])
				End If
			End Set

		End Property ' Date

		Protected Function ShouldSerializeDate() As Boolean
			' A date equal to the day captured in dateDefault is not saved.
			Return Me._date <> DateButton.dateDefault
		End Function ' ShouldSerializeDate

		<EditorBrowsableAttribute(EditorBrowsableState.Advanced)> _
		Public Sub ResetDate()
			Me.Date = DateButton.dateDefault
		End Sub ' ResetDate

		'
		' ToolTip
		'
		''' <summary>
		''' Specifies the tooltip displayed in the <see cref="DateButton"/>.
		''' </summary>
		<LocalizedDescription("LD_DateButton_P_ToolTip")> _
		<LocalizedCategory("LC_Appearance")> _
		Public Property ToolTip() As String
			Get
				Return Me._toolTip
			End Get

			Set(ByVal Value As String)
				If Not String.Equals(Me._toolTip, Value) Then
					Me._toolTip = Value
					Me.NotifyPropChange(PropertyIds.ToolTip)
				End If
			End Set

		End Property ' ToolTip

		Protected Function ShouldSerializeToolTip() As Boolean
			Return Not String.Equals(Me._toolTip, DateButton.toolTipDefault)
		End Function ' ShouldSerializeToolTip

		<EditorBrowsableAttribute(EditorBrowsableState.Advanced)> _
		Public Sub ResetToolTip()
			Me.ToolTip = DateButton.toolTipDefault
		End Sub

		'
		' Visible
		'
		''' <summary>
		''' Specifies the visibility of the <see cref="DateButton"/>.
		''' </summary>
		''' <remarks>
		''' <p class="note">If the control's date button area is too small to display all of the <see cref="DateButton"/>s, 
		''' only those that will fit are displayed.</p>
		''' </remarks>
		<LocalizedDescription("LD_DateButton_P_Visible")> _
		<LocalizedCategory("LC_Appearance")> _
		Public Property Visible() As Boolean
			Get
				Return Me._visible
			End Get

			Set(ByVal Value As Boolean)
				If Value <> Me._visible Then
					Me._visible = Value
					Me.NotifyPropChange(PropertyIds.Visible)
				End If
			End Set

		End Property ' Visible

		Protected Function ShouldSerializeVisible() As Boolean
			Dim defaultValue As Boolean
			defaultValue = DateButton.visibleDefault

			Return Me._visible <> defaultValue
		End Function ' ShouldSerializeVisible

		<EditorBrowsableAttribute(EditorBrowsableState.Advanced)> _
		Public Sub ResetVisible()
			Me.Visible = DateButton.visibleDefault
		End Sub ' ResetVisible

		''' <summary>
		''' For internal use only.
		''' </summary>
		Public ReadOnly Property UIElement() As DateButtonUIElement
			Get
				' This throws when there is no owner. It returns Nothing when no element exists
				' for this button, which includes hidden buttons, since they get no element.
				Return TryCast(Me.monthViewControl.CalendarControlUIElement().GetDescendant(GetType(DateButtonUIElement), Me), DateButtonUIElement)
			End Get
		End Property ' UIElement

		''' <summary>
		''' Returns an <see cref="AccessibleObject"/> instance that represents the Date Button.
		''' </summary>
		Friend ReadOnly Property AccessibilityObject() As System.Windows.Forms.AccessibleObject
			Get
				' This depends on UIElement not being Nothing.
				Return Me.UIElement.AccessibilityInstance
			End Get
		End Property ' AccessibilityObject

		''' <summary>
		''' Returns a reference to the <see cref="UltraCalendarCombo"/> control instance that owns the MonthViewMulti.
		''' </summary>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		<Browsable(False)> _
		Public ReadOnly Property OwningControl() As UltraMonthViewMultiBase
			Get
				Return Me.monthViewControl
			End Get
		End Property ' OwningControl

#End Region ' Properties

#Region "Base Class Overrides"

		''' <summary>
		''' Returns a copy of this object.
		''' </summary>
		''' <returns>Returns a copy of this <see cref="DateButton"/>.</returns>
		''' <remarks>
		''' <p class="body">This method returns a copy of this <see cref="DateButton"/>. The owning control will be Nothing. 
		''' </p>
		''' </remarks>
		Public Function Clone() As DateButton
			' The copy keeps every field of this button, including the owner reference. Callers
			' that add the copy set its owner with InitOwningControl afterwards.
			Return DirectCast(Me.MemberwiseClone(), DateButton)
		End Function ' Clone

		''' <summary>
		''' Returns a string that represents the current <see cref="DateButton"/>.
		''' </summary>
		''' <returns>A string that represents the current <see cref="DateButton"/>.</returns>
		''' <remarks>
		''' <p class="body">This method returns a <b>String</b> that specifies 
		''' the <see cref="DateButton">DateButton's</see> <see cref="DateButton.Type"/> and <see cref="DateButton.Action"/>
		'''  The following code sample shows what this string will contain:
		''' <p class="body">
		''' <p class="code">
		'''[Visual Basic]<br>"DateButton Type=ActiveDay, Action=UseAsDate"</br>
		'''[C#]<br>"DateButton Type=ActiveDay, Action=UseAsDate"</br></p>
		'''</p>
		''' </remarks>
		Public Overrides Function ToString() As String
			Return String.Format("DateButton Type={0}, Action={1}", _
					Me.Type, Me.Action)
		End Function ' ToString

#End Region ' Base Class Overrides

#Region "DateButtonTypeConverter Class"

		''' <summary>
		''' Code generation uses the public parameterless constructor and marks the descriptor
		''' incomplete. Properties are then emitted as separate assignments.
		''' </summary>
		Public NotInheritable Class DateButtonTypeConverter
			Inherits TypeConverter

			Public Overrides Function CanConvertTo(ByVal context As ITypeDescriptorContext, ByVal destinationType As System.Type) As Boolean
				If destinationType Is GetType(InstanceDescriptor) Then
					Return True
				End If
				Return MyBase.CanConvertTo(context, destinationType)
			End Function ' CanConvertTo

			Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object
				If destinationType Is Nothing Then
					Throw New ArgumentNullException(SR.GetString("LE_ArgumentNullException_28"))
				End If

				If destinationType Is GetType(InstanceDescriptor) AndAlso TypeOf value Is DateButton Then
					Dim qic As DateButton = CType(value, DateButton)
					Dim t As System.Type = value.GetType()
					' Without a public parameterless constructor on the runtime type, the base
					' converter handles the conversion.
					Dim ctor As ConstructorInfo = t.GetConstructor((New System.Type() {}))
					If ctor IsNot Nothing Then
						Return New InstanceDescriptor(ctor, (New Object() {}), False)
					End If
				End If

				Return MyBase.ConvertTo(context, culture, value, destinationType)


			End Function ' ConvertTo

		End Class ' DateButtonTypeConverter


#End Region ' DateButtonTypeConverter Class

	End Class ' DateButton


#Region "DateButtonsCollection Class"

	''' <summary>
	''' A collection of class <see cref="DateButton"/> objects.
	''' </summary>
	''' <remarks>
	''' <para>The <see cref="DateButtonsCollection"/> is available through the 
	''' <b>DateButtons</b> property of the <see cref="UltraCalendarCombo"/> 
	''' and <see cref="UltraMonthViewMulti"/> controls.</para>
	''' <para>Use the <b>Add</b> method to add a <see cref="DateButton"/> to the collection.</para>
	''' </remarks>
	<Serializable(), ListBindable(False)> _
	Public Class DateButtonsCollection
		Inherits KeyedSubObjectsCollectionBase
		Implements ISerializable, IList, ICollection, IEnumerable

		''' <summary>
		''' This is the starting capacity reported to the base collection.
		''' </summary>
		Private Const defaultInitialCapacity As Integer = 2

		Private monthViewControl As UltraMonthViewMultiBase = Nothing

#Region "Constructor"

		Friend Sub New(ByVal owningControl As UltraMonthViewMultiBase)

			Debug.Assert(owningControl IsNot Nothing)
			If owningControl Is Nothing Then Throw New ArgumentNullException()

			Me.monthViewControl = owningControl

		End Sub ' New

		''' <summary>
		''' Initializes a new <see cref="DateButtonsCollection"/>.
		''' </summary>
		''' <param name="info">The <see cref="SerializationInfo"/> object.</param>
		''' <param name="context">The <see cref="StreamingContext"/> object.</param>
		''' <remarks>
		''' <p class="body">The constructor implements the ISerializabe interface for the <see cref="DateButtonsCollection"/>.</p>
		''' </remarks>
		Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			' Entries are read in order. DateButton values are added, the tag entry ends reading,
			' and any other entry stops the loop. This relies on GetObjectData writing every
			' button before the tag. The buttons come back without an owner until
			' InitOwningControl is called.
			MyBase.New()
			Dim e As SerializationEntry
			Dim dateButton As DateButton
			Dim enumerator As SerializationInfoEnumerator = info.GetEnumerator()

			While enumerator.MoveNext()
				e = enumerator.Current

				If TypeOf e.Value Is DateButton Then
					dateButton = CType(Utils.DeserializeProperty(e, GetType(DateButton), Nothing), DateButton)
					Me.InternalAddHelper(dateButton)
				ElseIf e.Name = TagSerializationName Then
					DeserializeTag(e)
					Return
				Else
					Exit While

				End If

			End While

		End Sub ' New

#End Region ' Constructor

#Region "Base Class Overrides"

		Public Overrides ReadOnly Property IsReadOnly() As Boolean
			Get
				Return False
			End Get

		End Property

		Protected Overrides ReadOnly Property InitialCapacity() As Integer
			Get
				Return DateButtonsCollection.defaultInitialCapacity
			End Get
		End Property ' InitialCapacity

		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
		Public Overrides Property All() As Object()
			Get
				Return MyBase.All
			End Get
			Set(ByVal value() As Object)
				' The content cannot be replaced in bulk. It is also hidden from designer
				' serialization, so only the buttons themselves are written.
				Throw New NotSupportedException()
			End Set
		End Property ' All

#End Region ' Base Class Overrides 

#Region "ISerializable Interface"

		''' <summary>
		''' Buttons are written under the names "0", "1" and so on, in index order, which fixes the
		''' reload order. The tag must come after them, because the deserializing constructor stops
		''' at the tag.
		''' </summary>
		Private Sub System_Runtime_Serialization_ISerializable_GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
			Dim i As Integer
			For i = 0 To Me.Count - 1
				Utils.SerializeProperty(info, i.ToString(), Me(i))
			Next i

			Me.SerializeTag(info)

		End Sub ' GetObjectData

#End Region ' ISerializable Interface

#Region "Methods"

		''' <summary>
		''' This must run after deserialization so that the collection and every button share the
		''' new owner.
		''' </summary>
		Friend Sub InitOwningControl(ByVal owningControl As UltraMonthViewMultiBase)
			Me.monthViewControl = owningControl

			For Each boundButton As DateButton In Me
				boundButton.InitOwningControl(owningControl)
			Next
		End Sub


#Region "Type Safe Accessors"

		''' <summary>
		''' The <see cref="DateButton"/> at the specified index.
		''' </summary>
		Public Default ReadOnly Property Item(ByVal index As Integer) As DateButton
			Get
				Return TryCast(Me.GetItem(index), DateButton)
			End Get
		End Property ' Item


		''' <summary>
		''' The <see cref="DateButton"/> with the specified key.
		''' </summary>
		Public Default ReadOnly Property Item(ByVal key As String) As DateButton
			Get
				Return DirectCast(Me.GetItem(key), DateButton)
			End Get
		End Property ' Item

#End Region ' Type Safe Accessors

#Region "Add"

		''' <summary>
		''' Adds a <see cref="DateButton"/> to the collection.
		''' </summary>
		''' <param name="key">A <b>String</b> that uniquely identifies the <see cref="DateButton"/> 
		''' within the collection.</param>
		''' <param name="type">Specifies the type of <see cref="DateButton"/> to add</param>
		''' <param name="caption">Specifies the caption to be displayed inside 
		''' the <see cref="DateButton"/></param>
		''' <returns>A reference to the newly added date button.</returns>
		''' <remarks>
		''' <p class="body">The <see cref="DateButton"/> is added to both the Infrared.Date.UltraMonthViewMulti and 
		''' the <see cref="CalendarCombo.UltraCalendarCombo"/> <b>DateButtons</b> collection.</p>
		''' <p class="body">The following example shows how to use this method to add a DateButton to the 
		''' UltraCalendarCombo's <b>DateButtons</b> collection:
		''' <p class="code">
		''' [Visual Basic]<br>UltraCalendarCombo1.DateButtons.Add( "myTodayButton", DateButtonType.Today, "All-Time High" )</br>
		''' [C#]<br>this.ultraCalendarCombo1.DateButtons.Add( "myTodayButton ", DateButtonType.Today, "All-Time High" );</br></p>
		'''</p>
		''' <p class="body">The following example shows how to use this method to add a DateButton to the 
		''' UltraMonthViewMulti's <b>DateButtons</b> collection:
		''' <p class="code">
		''' [Visual Basic]<br>UltraMonthViewMulti1.DateButtons.Add( "myTodayButton", DateButtonType.Today, "All-Time High" )</br>
		''' [C#]<br>this.ultraMonthViewMulti1.DateButtons.Add( "myTodayButton ", DateButtonType.Today, "All-Time High" );</br></p>
		'''</p>
		''' </remarks>
		Public Function Add(ByVal key As String, ByVal type As DateButtonType, ByVal caption As String) As DateButton

			' The key is checked before the button is created. The overloads without a key skip
			' this check.
			Me.ValidateKeyDoesNotExist(key)

			Dim dateButton As DateButton = New DateButton(key, Me.monthViewControl, type, caption)

			Me.InternalAddHelper(dateButton)

			Return dateButton

		End Function ' Add


		''' <summary>
		''' Adds a <see cref="DateButton"/> to the collection.
		''' </summary>
		''' <param name="type">Specifies the type of <see cref="DateButton"/> to add</param>
		''' <param name="caption">Specifies the caption to be displayed inside 
		''' the <see cref="DateButton"/></param>
		''' <returns>A reference to the newly added date button.</returns>
		''' <remarks>
		''' <p class="body">The <see cref="DateButton"/> is added to both the Infrared.Date.UltraMonthViewMulti and 
		''' the CalendarCombo <b>DateButtons</b> collection.</p>
		''' <p class="body">The following example shows how to use this method to add a DateButton to the 
		''' UltraCalendarCombo's <b>DateButtons</b> collection:
		''' <p class="code">
		''' [Visual Basic]<br>UltraCalendarCombo1.DateButtons.Add( DateButtonType.Today, "All-Time High" )</br>
		''' [C#]<br>this.ultraCalendarCombo1.DateButtons.Add( DateButtonType.Today, "All-Time High" );</br></p>
		'''</p>
		''' <p class="body">The following example shows how to use this method to add a DateButton to the 
		''' UltraMonthViewMulti's <b>DateButtons</b> collection:
		''' <p class="code">
		''' [Visual Basic]<br>MonthViewMulti1.DateButtons.Add( DateButtonType.Today, "All-Time High" )</br>
		''' [C#]<br>this.ultraMonthViewMulti1.DateButtons.Add( DateButtonType.Today, "All-Time High" );</br></p>
		'''</p>
		''' </remarks>
		Public Function Add(ByVal type As DateButtonType, ByVal caption As String) As DateButton

			Dim dateButton As DateButton = New DateButton(Me.monthViewControl, type, caption)

			Me.InternalAddHelper(dateButton)
			Return dateButton

		End Function ' Add

		''' <summary>
		''' Adds a <see cref="DateButton"/> to the collection.
		''' </summary>
		''' <param name="type">Specifies the type of <see cref="DateButton"/> to add</param>
		''' <returns>A reference to the newly added date button.</returns>
		''' <remarks>
		''' <p class="body">The <see cref="DateButton"/> will be added to both the Infrared.Date.UltraMonthViewMulti and 
		''' the CalendarCombo <see cref="DateButtons"/> collection.
		''' If you want to set the caption of the current button, you can do so by accessing the 
		''' new button from the <see cref="DateButtonsCollection"/> and then setting the Caption.</p>
		''' <p class="body">The following example shows how add a new <see cref="DateButton"/> to the 
		''' automatically generated key and then set the caption after its creation:
		''' <p class="code">
		''' [Visual Basic]<br>Dim dateButton As DateButton = UltraCalendarCombo1.DateButtons.Add( DateButtonType.Today )</BR><BR>
		''' dateButton.Caption = "All-Time High"</BR>
		''' [C#]<br>DateButton dateButton = this.ultraCalendarCombo1.DateButtons.Add( DateButtonType.Today );</BR><BR>
		''' dateButton.Caption = "All-Time High";</br></p>
		'''</p>
		''' <p class="body">The following example shows how add a new <see cref="DateButton"/> to the 
		''' automatically generated key and then set the caption after its creation for the UltraMonthViewMulti:
		''' <p class="code">
		'''[Visual Basic]<br>Dim dateButton As DateButton = UltraMonthViewMulti1.DateButtons.Add( DateButtonType.Today )</BR><BR>
		''' dateButton.Caption = "All-Time High"</BR>
		'''[C#]<br>DateButton dateButton = this.ultraMonthViewMulti1.DateButtons.Add( DateButtonType.Today );</BR><BR>
		''' dateButton.Caption = "All-Time High";</br></p>
		'''</p>
		''' </remarks>
		Public Function Add(ByVal type As DateButtonType) As DateButton

			Dim dateButton As DateButton = New DateButton(Me.monthViewControl, type)

			Me.InternalAddHelper(dateButton)
			Return dateButton

		End Function ' Add

		''' <summary>
		''' Adds a <see cref="DateButton"/> to the collection.
		''' </summary>
		''' <param name="dateButton">The <see cref="DateButton"/> to add.</param>
		''' <remarks>
		''' <p class="body">The <see cref="DateButton"/> will be added to both the Infrared.Date.UltraMonthViewMulti and 
		''' the CalendarCombo <see cref="DateButtons"/> collection.
		''' If the given <see cref="DateButton"/> is already added to another control's
		''' <see cref="DateButtonsCollection">DateButtons collection</see>, then a copy of it will be added the <b>DateButtons</b>
		''' collection.</p>
		''' </remarks>
		Public Sub Add(ByVal dateButton As DateButton)
			If dateButton Is Nothing Then Throw New ArgumentNullException(SR.GetString("LE_ArgumentNullException_36"))

			' A button owned by another control is cloned, and the copy is added. A button that is
			' already in this collection is left where it is by InternalAddHelper.
			If dateButton.OwningControl IsNot Nothing AndAlso dateButton.OwningControl IsNot Me.monthViewControl Then
				dateButton = dateButton.Clone()
			End If

			dateButton.InitOwningControl(Me.monthViewControl)

			Me.InternalAddHelper(dateButton)
		End Sub ' Add

#End Region ' Add

#Region "Insert"

		''' <summary>
		''' Inserting a button that is already here moves it. The same index is a no-op. Otherwise
		''' the button is removed first and the index applies to the shortened list. For example,
		''' inserting A at 2 into A,B,C gives B,C,A. A move raises two DateButton notifications.
		''' </summary>
		Public Sub Insert(ByVal index As Integer, ByVal dateButton As DateButton)
			If dateButton Is Nothing Then Throw New ArgumentNullException(SR.GetString("LE_ArgumentNullException_36"))

			If Me.Contains(dateButton) Then
				If Me.IndexOf(dateButton) = index Then
					Return
				Else
					Me.Remove(dateButton)
				End If
			End If

			' A button owned by another control is cloned, and the copy is inserted in its place.
			' A button with no owner or the same owner is inserted as is.
			If dateButton.OwningControl IsNot Nothing AndAlso dateButton.OwningControl IsNot Me.monthViewControl Then
				dateButton = dateButton.Clone()
			End If

			dateButton.InitOwningControl(Me.monthViewControl)

			Me.InternalInsertHelper(index, dateButton)

		End Sub ' Insert

#End Region ' Insert

#Region "Remove(s)"

		''' <summary>
		''' Removes a <see cref="DateButton"/> from the collection.
		''' </summary>
		''' <param name="dateButton">The <see cref="DateButton"/> to remove</param>
		Public Sub Remove(ByVal dateButton As DateButton)

			' A button that is not in the collection is ignored, with no notification.
			If Not Me.Contains(dateButton) Then
				Return

			End If

			' unhook the <see cref="DateButton">DateButtons</see> property changed listener
			'
			RemoveHandler dateButton.SubObjectPropChanged, Me.SubObjectPropChangeHandler

			Me.InternalRemove(dateButton)

			' to re-init all the buttons
			Me.NotifyPropChange(PropertyIds.DateButton)

		End Sub ' Remove 

		''' <summary>
		''' Removes the <see cref="DateButton"/> with the given key from the collection.
		''' </summary>
		''' <param name="key">The key of the <see cref="DateButton"/> to remove.</param>
		Public Sub Remove(ByVal key As String)

			Me.Remove(Me(key))

		End Sub ' Remove

		''' <summary>
		''' Removes the <see cref="DateButton"/> at the specified index from the collection.
		''' </summary>
		''' <param name="index">Index of the <see cref="DateButton"/> to remove.</param>
		Public Sub RemoveAt(ByVal index As Integer)

			Me.Remove(Me(index))

		End Sub ' RemoveAt

#End Region ' Remove(s)

#Region "Clear"
		''' <summary>
		''' Removes all the <see cref="DateButton">DateButtons</see> from the collection.
		''' </summary>
		Public Sub Clear()

			' Every handler is unhooked before the list is emptied, and a single notification
			' covers the whole clear.
			For Each dateButton As DateButton In Me
				RemoveHandler dateButton.SubObjectPropChanged, Me.SubObjectPropChangeHandler
			Next

			Me.InternalClear()

			' to re-init all the buttons
			Me.NotifyPropChange(PropertyIds.DateButton)

		End Sub ' Clear
#End Region ' Clear

#Region "OnSubObjectPropChanged"

		''' <summary>
		''' The child's change is forwarded as a DateButton change that carries the original change
		''' info, so listeners can re-lay out all buttons.
		''' </summary>
		Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As Infragistics.Shared.PropChangeInfo)

			' to re-init all the buttons
			Me.NotifyPropChange(PropertyIds.DateButton, propChange)

		End Sub ' OnSubObjectPropChanged

#End Region ' OnSubObjectPropChanged

#Region "ShouldSerialize/Reset"
		''' <summary>
		''' Invoked by the designer to determine whether to serialize the collection.
		''' </summary>
		<EditorBrowsableAttribute(EditorBrowsableState.Never)> _
		Public Function ShouldSerialize() As Boolean

			' An empty collection is not written at all.
			Return (Me.Count > 0)

		End Function ' ShouldSerialize

		''' <summary>
		''' Resets the collection to its default state.
		''' </summary>
		''' <remarks>
		''' <p class="body">This is not particularly useful since the collection is empty by default.</p>
		''' </remarks>
		Public Sub Reset()
			Me.Clear()
		End Sub 

#End Region ' ShouldSerialize/Reset

#Region "InternalAddHelper"

		''' <summary>
		''' All add paths go through here. A duplicate returns its existing index without a second
		''' handler, so change events are not doubled.
		''' </summary>
		Private Function InternalAddHelper(ByVal db As DateButton) As Integer
			If Me.Contains(db) Then
				Return Me.IndexOf(db)
			End If

			AddHandler db.SubObjectPropChanged, Me.SubObjectPropChangeHandler

			Dim i As Integer = Me.InternalAdd(db)

			' to re-init all the buttons
			Me.NotifyPropChange(PropertyIds.DateButton)

			Return i
		End Function ' InternalAddHelper

		''' <summary>
		''' There is no duplicate check here. Both insert paths check Contains before calling this.
		''' </summary>
		Private Sub InternalInsertHelper(ByVal index As Integer, ByVal db As DateButton)
			AddHandler db.SubObjectPropChanged, Me.SubObjectPropChangeHandler

			Me.InternalInsert(index, db)

			' to re-init all the buttons
			Me.NotifyPropChange(PropertyIds.DateButton)
		End Sub ' InternalInsertHelper
#End Region ' InternalAddHelper

#Region "Enumerator"

		Public Shadows Function GetEnumerator() As DateButtonEnumerator

			Return New DateButtonEnumerator(Me)

		End Function ' GetEnumerator

#End Region ' Enumerator

#End Region ' Methods 

#Region "IList Interface"

#Region "Non-Browsable"

		''' <summary>
		''' Adds the specified object to the collection.
		''' </summary>
		Private Function System_Collections_IList_Add(ByVal value As Object) As Integer Implements IList.Add

			If value Is Nothing Then Throw New ArgumentNullException()

			Dim item As DateButton = TryCast(value, DateButton)

			If item Is Nothing Then Throw New ArgumentException(SR.GetString("LE_ArgumentException_36"))

			If Me.Contains(item) Then
				Return Me.IndexOf(item)
			End If


			' Unlike Add(DateButton), this copies any button that has an owner, even one owned by
			' this control.
			If item.OwningControl Is Nothing = False Then
				item = TryCast(DisposableObject.CloneSerializableObject(item, New Infragistics.Win.UltraWinSchedule.Serialization.Binder()), DateButton)

			End If

			item.InitOwningControl(Me.monthViewControl)

			Return Me.InternalAddHelper(item)

		End Function ' IList_Add

		''' <summary>
		''' Inserts the object into the list at the specified index.
		''' </summary>
		Private Sub System_Collections_IList_Insert(ByVal index As Integer, ByVal value As Object) Implements IList.Insert

			If value Is Nothing Then Throw New ArgumentNullException()

			Dim item As DateButton = TryCast(value, DateButton)

			If item Is Nothing Then Throw New ArgumentException(SR.GetString("LE_ArgumentException_36"))
			' Unlike Insert, a button that is already present is not moved.
			If Me.Contains(item) Then
				Return
			End If

			If item.OwningControl Is Nothing = False Then
				item = TryCast(DisposableObject.CloneSerializableObject(item, New Infragistics.Win.UltraWinSchedule.Serialization.Binder()), DateButton)
			End If

			item.InitOwningControl(Me.monthViewControl)

			Me.InternalInsertHelper(index, item)

		End Sub ' IList_Insert

		''' <summary>
		''' Returns true if the member can be removed from the collection.
		''' </summary>
		''' <value>False</value>
		Private ReadOnly Property System_Collections_IList_IsFixedSize() As Boolean Implements IList.IsFixedSize
			Get
				Return False
			End Get
		End Property ' IList_IsFixedSize

		''' <summary>
		''' Gets/sets the item at the specified index in the collection
		''' </summary>
		''' <remarks>This Property is not available for this collection.</remarks>
		Private Property System_Collections_IList_Item(ByVal index As Integer) As Object Implements IList.Item
			Get
				Return MyBase.GetItem(index)
			End Get
			Set(ByVal Value As Object)
				Throw New NotSupportedException()
			End Set
		End Property ' IList_Item

		''' <summary>
		''' Removes the object from the collection.
		''' </summary>
		Private Sub System_Collections_IList_Remove(ByVal value As Object) Implements IList.Remove
			Dim dateButton As DateButton = TryCast(value, DateButton)

			If Not Me.Contains(dateButton) Then
				Return
			End If

			Me.Remove(dateButton)

			' The owner is cleared after removal.
			dateButton.InitOwningControl(Nothing)
		End Sub ' IList_Remove


#End Region ' Non-Browsable


#End Region ' IList Interface 

	End Class ' DateButtonsCollection

#End Region ' DateButtonsCollection Class 

#Region "DateButtonEnumerator Class"

	''' <summary>
	''' Enumerates the <see cref="DateButton"/> objects of a <see cref="DateButtonsCollection"/>.
	''' </summary>

	Public Class DateButtonEnumerator
		Inherits DisposableObjectEnumeratorBase

#Region "Constructor"

		''' <summary>
		''' Initializes a new <see cref="DateButtonEnumerator"/> instance.
		''' </summary>
		Public Sub New(ByVal dateButtons As DateButtonsCollection)
			MyBase.New(dateButtons)
		End Sub 'New 

#End Region ' Constructor

#Region "Properties"

		''' <summary>
		''' Returns the current <see cref="DateButton"/> in the collection.
		''' </summary>
		Public Shadows ReadOnly Property Current() As DateButton
			Get
				Return DirectCast(DirectCast(Me, IEnumerator).Current, DateButton)
			End Get
		End Property ' Current 

#End Region ' Properties 

	End Class ' DateButtonEnumerator 

#End Region ' DateButtonEnumerator Class

#Region "DateButtonAreaUIElement Class"

	Public Class DateButtonAreaUIElement
		Inherits UIElement
		Private owningControl As UltraCalendarCombo = Nothing

#Region "Constructor"
		Public Sub New(ByVal parent As UIElement)
			MyBase.New(parent)
			' DirectCast fails for any control that is not an UltraCalendarCombo, so this element
			' belongs only to that control.
			Me.owningControl = DirectCast(Me.ControlElement.UltraControl, UltraCalendarCombo)
		End Sub

#End Region ' Constructor

#Region "Overrides"

		Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
			Get
				Return UIElementBorderStyle.Solid
			End Get
		End Property

		''' <summary>
		''' Only the top border is drawn, which makes it a single separator line above the buttons.
		''' </summary>
		Public Overrides ReadOnly Property BorderSides() As System.Windows.Forms.Border3DSide
			Get
				Return System.Windows.Forms.Border3DSide.Top
			End Get
		End Property

		Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
			Me.owningControl.ResolveDateButtonAreaAppearance(appearance, requestedProps)
		End Sub

		Protected Overrides Sub PositionChildElements()
			Dim existingElements As UIElementsCollection = Me.ChildElements
			' The old children are kept aside so they can be pulled out and reused below. The
			' child collection is cleared before any element is added back.
			Me.childElementsCollection = Nothing

			Dim rect As Rectangle = RectInsideBorders
			Dim info As UltraCalendarCombo.ComboMetricsClass = Me.owningControl.ComboMonthSizeInfo

			' Padding is removed from both sides. For example, an inside height of 30 with a
			' padding of 3 gives Y + 3 and a height of 24.
			rect.Y += info.DateButtonAreaPadding.Height
			rect.Height -= (info.DateButtonAreaPadding.Height * 2)

			rect.X += info.DateButtonAreaPadding.Width
			rect.Width -= (info.DateButtonAreaPadding.Width * 2)

			' With no room left after padding, nothing is added back, so the area ends up with no
			' buttons.
			If rect.Height <= 0 OrElse rect.Width <= 0 Then
				Return
			End If

			' ok, we need to lay out all the DateButtons
			Dim tooSmall As Boolean = info.IsDateButtonAreaTooSmall
			Dim spacing As Integer = info.InterButtonSpacing

			' When the area is too small, each of the first InterButtonSpacingExtra visible
			' buttons gets one extra pixel of width. Otherwise, each of those buttons starts one
			' pixel further right. For example, with an extra of 2 and three visible buttons in a
			' roomy area, the first two buttons shift by a pixel and the third keeps the normal
			' gap.
			Dim expandSpacing As Integer = If(tooSmall, info.InterButtonSpacingExtra, 0)
			Dim expandButton As Integer = If(tooSmall, 0, info.InterButtonSpacingExtra)

			Dim size As Size = info.DateButtonSizeActual

			For i As Integer = 0 To Me.owningControl.DateButtons.Count - 1
				Dim db As DateButton = Me.owningControl.DateButtons(i)

				' Hidden or Nothing entries get no element and take no space, so later visible
				' buttons close up.
				If db Is Nothing = False AndAlso db.Visible Then
					' Existing DateButtonUIElements are reused in order and rebound with Reset.
					' New ones are created only when none are left to reuse.
					Dim buttonUI As DateButtonUIElement = TryCast(UIElement.ExtractExistingElement(existingElements, GetType(DateButtonUIElement), True), DateButtonUIElement)

					If buttonUI Is Nothing Then
						buttonUI = New DateButtonUIElement(Me, db)
					Else
						buttonUI.Reset(db)
					End If

					' Each button starts `spacing` pixels after the previous right edge, or after
					' the left padding for the first one. The height comes from
					' DateButtonSizeActual, not from the area's height.
					Dim buttonRect As New Rectangle(rect.Location.X + spacing, rect.Location.Y, size.Width, size.Height)

					If tooSmall AndAlso expandSpacing > 0 Then
						buttonRect.Width += 1
						expandSpacing -= 1
					ElseIf tooSmall = False AndAlso expandButton > 0 Then
						buttonRect.X += 1
						expandButton -= 1
					End If

					buttonUI.Rect = buttonRect

					' The next button starts from this button's right edge, so any pixel added to
					' width or position carries forward to every later button.
					rect.X = buttonRect.Right

					buttonUI.Enabled = Me.owningControl.IsDateButtonEnabled(db)

					Me.ChildElements.Add(buttonUI)
				End If
			Next

		End Sub
#End Region ' Overrides
	End Class

#End Region ' DateButtonAreaUIElement Class

End Namespace

#End Region ' Infragistics Code
