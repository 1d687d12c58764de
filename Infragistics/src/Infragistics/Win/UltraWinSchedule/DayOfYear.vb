#Region "Using directives"

Imports System.ComponentModel

Imports Infragistics.Shared
Imports Infragistics.Shared.Serialization
Imports System.Reflection
Imports System.ComponentModel.Design.Serialization
Imports System.ComponentModel.Design
Imports UltraCalendarInfo = Infragistics.Win.UltraWinSchedule.UltraCalendarInfo

#End Region

Namespace Infragistics.Win.UltraWinSchedule


    ''' <summary>
    '''      Represents a particular day of the year in the UltraCalendarInfo.MonthsOfTheYear.
    ''' </summary>
    ''' <remarks>
    '''   The DayOfYear object represents a particular day of the year. The <see cref="UltraCalendarInfo"/>.<see cref="UltraCalendarInfo.DaysOfYear">DaysOfYear</see> 
    '''   collection contains one instance of this object for each day of the year.
    ''' </remarks>
    <Serializable(), TypeConverter(GetType(DayOfYear.DayOfYearTypeConverter))> _
    Public Class DayOfYear
        Inherits Infragistics.Shared.SubObjectBase
        Implements System.Runtime.Serialization.ISerializable

#Region "Private Members"

        ' Private member variables
        '
        Private Const minDayNumber As Integer = 1
        ''' <summary>
        ''' The upper bound is 366 so that the extra day of a leap year is accepted. The Friend
        ''' constructor enforces the range 1 to 366 inclusive.
        ''' </summary>
        Private Const maxDayNumber As Integer = 366
        Private Const enabledDefault As Boolean = True

        '
        ' Serialization constants
        '
        Private Const _serializeTag As String = "Tag"
        Private Const serializeEnabled As String = "Enabled"
        Private Const serializeDayNumber As String = "DayNumber"


        ''' <summary>
        '''   <see cref="UltraCalendarInfo"/> object that owns this DayOfYear object.
        ''' </summary>
        Private owningCalendarInfo As UltraCalendarInfo = Nothing

        ''' <summary>
        '''   The day number that this DayOfYear object represents. 
        ''' </summary>
        Private dayNumberValue As Integer = 1

        ''' <summary>
        '''   Flag which indicates whether the property is enabled or not. When this value is set to TRUE the ultraical property 
        '''   value represented by this object will be  altered by the uiv property value set other definitions otherwise it will 
        '''   be ignored.
        ''' </summary>
        Private enabledValue As Boolean = enabledDefault

#End Region ' Private Members

#Region "Constructor"

        ''' <summary>
        ''' Creates an instance of the <see cref="DayOfYear"/> class.
        ''' </summary>
        ''' <param name="dayNumber">The day number within the year.</param>
        ''' <remarks>Day numbers range from 1 through 365, or 366 in a leap year.</remarks>
        Public Sub New(ByVal dayNumber As Integer)
            ' This constructor leaves the owner as Nothing. InitCalendarInfo attaches the owner
            ' later, and until then CalendarInfo returns Nothing.
            Me.dayNumberValue = dayNumber
        End Sub

        ''' <summary>
        ''' internal constructor used for mips scheudle
        ''' </summary>
        ''' <param name="owningCalendarInfo"></param>
        ''' <param name="dayNumber"></param>
        Friend Sub New(ByVal owningCalendarInfo As UltraCalendarInfo, ByVal dayNumber As Integer)

            ' Day 0 or day 367 throws here, before any field is assigned.
            If dayNumber < minDayNumber OrElse dayNumber > maxDayNumber Then

                Throw New ArgumentOutOfRangeException(SR.GetString("LER_Exception_365"), dayNumber, SR.GetString("LER_Exception_364", minDayNumber, maxDayNumber))
            End If

            Me.owningCalendarInfo = owningCalendarInfo
            Me.dayNumberValue = dayNumber
        End Sub ' New
#End Region ' Constructor

#Region "Methods"

        ''' <summary>
        ''' Resets the specified DayOfYear object's properties to the default.
        ''' </summary>
        ''' <remarks>
        '''   All property values of the DayOfYear object will be set to the default value.
        ''' </remarks>
        Public Sub Reset()
            ' ResetEnabled goes through the Enabled setter, so a change notification is raised
            ' only when Enabled was not already at its default.
            Me.ResetTag()

            Me.ResetEnabled()
        End Sub ' Reset

        ''' <summary>
        ''' Initializes the associated <see cref="UltraCalendarInfo"/>
        ''' </summary>
        ''' <param name="calendarInfo"></param>
        Friend Sub InitCalendarInfo(ByVal calendarInfo As UltraCalendarInfo)

            ' This replaces any owner set by the constructor. The collections call it through
            ' InitializeSubObject when they are attached to an owner.
            Me.owningCalendarInfo = calendarInfo
        End Sub ' InitCalendarInfo     

#End Region ' Methods


#Region "Properties"

#Region "CalendarInfo"

        ''' <summary>
        ''' Gets the <see cref="UltraCalendarInfo "/> that owns this collection.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public ReadOnly Property CalendarInfo() As UltraCalendarInfo
            Get
                Return Me.owningCalendarInfo
            End Get
        End Property

#End Region ' CalendarInfo

#Region "Key"

        'Returns a key that is 
        'unique for this DayOfYear
        Public Overrides Function GetHashCode() As Integer
            ' The hash is the day number itself, so day 60 hashes to 60. Two DayOfYear objects for
            ' the same day give the same hash.
            Return Me.dayNumberValue
        End Function

#End Region ' Key

#Region "DayNumber"

        ''' <summary>
        ''' Gets the day number that this DayOfYear object represents.
        ''' </summary>
        ''' <remarks>
        ''' <para class="body">This property identifies the particular day of 
        ''' the year that is represented.  Day numbers range from 1 through 365, 
        ''' or 366 in a leap year.</para>
        ''' </remarks>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property DayNumber() As Integer
            Get
                Return Me.dayNumberValue
            End Get
        End Property

#End Region ' DayNumber

#End Region 'Properties

#Region "Serialization Info"


        ''' <summary>
        ''' DayNumber alone never makes this True. A day whose Tag and Enabled are at their defaults
        ''' is therefore skipped by a collection's ShouldSerializeSubObject.
        ''' </summary>
        Public Function ShouldSerialize() As Boolean

            Return Me.ShouldSerializeTag() OrElse _
                Me.ShouldSerializeEnabled()
        End Function

#End Region ' Serialization Info

#Region "Serialization Constructor"

        '
        '	Constructor used for deserialization
        '
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)

            ' Set defaults
            '
            Me.Reset()

            '
            '	Get the serialized data as SerializationInfo
            '
            Dim entry As System.Runtime.Serialization.SerializationEntry

            '	Loop through the entries and populate accordingly
            '
            For Each entry In info

                ' Entries are matched by name and unknown names are ignored. Any entry that is
                ' absent keeps the default set by Reset above.
                Select Case entry.Name
                    '	Tag
                    '
                    Case DayOfYear._serializeTag
                        ' Load the localized text
                        '
                        Me.DeserializeTag(entry)

                        '	Enabled
                        '
                    Case serializeEnabled
                        ' The current value is passed as the fallback, so an entry that cannot be
                        ' read leaves Enabled at its default of True.
                        Me.enabledValue = CType(Utils.DeserializeProperty(entry, GetType(Boolean), Me.enabledValue), Boolean)

                    Case serializeDayNumber
                        ' DayNumber is always written by GetObjectData, so deserialization
                        ' restores which day this object stands for.
                        Me.dayNumberValue = CType(Utils.DeserializeProperty(entry, GetType(Integer), Me.dayNumberValue), Integer)

                End Select
            Next

        End Sub ' New
#End Region ' Serialization Constructor

#Region "Serialization Methods"

#Region "ISerializable.GetObjectData"

        '
        ' Serialization method used to serialize the control's state.
        '
        Private Sub System_Runtime_Serialization_ISerializable_GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
            ' Enabled is written only when it is False. A default day writes only its DayNumber,
            ' plus its Tag when that needs saving.
            If Me.ShouldSerializeEnabled() Then
                Utils.SerializeProperty(info, serializeEnabled, Me.enabledValue)
            End If

            Me.SerializeTag(info)

            ' DayNumber is written unconditionally so that the restored object keeps its position
            ' even when nothing else changed.
            Utils.SerializeProperty(info, serializeDayNumber, Me.dayNumberValue)
        End Sub ' ISerializable.GetObjectData    

#End Region ' ISerializable.GetObjectData

#End Region ' Serialization Methods

#Region "Enabled Property"

        ''' <summary>
        ''' Gets or sets a value indicating if the <b>Ultraical</b> property setting represented
        ''' by this object will be used instead of <b>Uiv</b> properties.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property Enabled() As Boolean
            Get
                Return Me.enabledValue
            End Get
            Set(ByVal Value As Boolean)

                ' Assigning the current value does nothing, so no change notification is raised
                ' for it.
                If Value <> Me.enabledValue Then

                    Me.enabledValue = Value


                    Me.NotifyPropChange(PropertyIds.Enabled)
                End If
            End Set
        End Property ' Enabled

        Protected Function ShouldSerializeEnabled() As Boolean
            ' The default is True, so only a False value counts as a change worth persisting.
            Return Me.enabledValue <> enabledDefault
        End Function 'ShouldSerializeEnabled

        '
        '	Reset the Enabled property to
        '	the default value.
        '
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetEnabled()
            ' This goes through the property rather than the field so that listeners are notified
            ' when the value actually changes.
            Me.Enabled = enabledDefault
        End Sub ' ResetEnabled

#End Region ' Enabled

#Region "ToString Override"

        Public Overrides Function ToString() As String
            ' The runtime type name is used, and the number is padded to width 3. Day 7 gives
            ' "DayOfYear[  7]" and day 60 gives "DayOfYear[ 60]".
            Return Me.GetType().Name & "[" & Me.dayNumberValue.ToString().PadLeft(3) & "]"
        End Function

#End Region ' ToString Override

        ''' <summary>
        ''' The type converter for the DayOfYear properties.
        ''' </summary>
        ''' <exclude/>
        Public NotInheritable Class DayOfYearTypeConverter
            Inherits ExpandableObjectConverter

            Public Overrides Function CanConvertTo(ByVal context As ITypeDescriptorContext, ByVal destinationType As Type) As Boolean

                ' We will generate the code or serialize this particular object only if it will
                ' have a value different than the default.
                '
                If destinationType Is GetType(InstanceDescriptor) Then
                    ' This is True for any value. Whether code is actually produced is decided in
                    ' ConvertTo.
                    Return True
                End If

                Return MyBase.CanConvertTo(context, destinationType)
            End Function 'CanConvertTo

            Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
                ' A missing destination type is rejected before any type comparison is made.
                If destinationType Is Nothing _
                    Then Throw New ArgumentNullException(SR.GetString("LE_ArgumentNullException_28"))

                ' Generate InstanceDescriptor to represent the construction code for creating 
                ' an instance of the DayOfYear class.    
                '
                If destinationType Is GetType(InstanceDescriptor) AndAlso TypeOf value Is DayOfYear Then

                    ' Get the constructor that takes the day number
                    '
                    Dim defConstructor As ConstructorInfo = GetType(DayOfYear).GetConstructor(New Type() {GetType(Integer)})

                    ' GetConstructor with a single Integer type matches only the public day number
                    ' constructor. When none is found, the base converter handles the conversion.
                    If defConstructor IsNot Nothing Then
                        Return New InstanceDescriptor(defConstructor, New Object() {CType(value, DayOfYear).DayNumber}, False)
                    End If
                End If

                ' Every other destination type, and any value that is not a DayOfYear, goes to
                ' ExpandableObjectConverter.
                Return MyBase.ConvertTo(context, culture, value, destinationType)
            End Function 'ConvertTo

        End Class 'DayOfYearTypeConverter

    End Class ' DayOfYear

End Namespace
