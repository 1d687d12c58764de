#Region "Using directives"

Imports Infragistics.Shared
Imports System.ComponentModel

#End Region 'Using directives

Namespace Infragistics.Win.UltraWinSchedule

    ''' <summary>
    ''' This is the base for fixed-size arrays owned by an UltraCalendarInfo. It passes the owner to
    ''' each item it creates or attaches.
    ''' </summary>
    <Serializable()> Public MustInherit Class UltraScheduleInfoArray
        Inherits SubObjectsArrayBase
        Implements System.Runtime.Serialization.ISerializable

#Region "Member data"

        Private owningCalendarInfo As UltraCalendarInfo = Nothing

#End Region 'Member data

#Region "Constructor"

        Friend Sub New(ByVal owningCalendarInfo As UltraCalendarInfo, ByVal dimensions As Integer)
            MyBase.New(dimensions)
            ' All slots are still Nothing after the base constructor, so no item needs the owner
            ' at this point.
            Me.owningCalendarInfo = owningCalendarInfo
        End Sub ' New

        '
        '	Constructor used for deserialization
        '
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            ' A deserialized array has no owner until InitCalendarInfo is called. IsDesignMode is
            ' False in the meantime.
            MyBase.New(info, context)
        End Sub ' New

#End Region 'Constructor

#Region "Properties"

#Region "CalendarInfo"

        ''' <summary>
        ''' Gets the <see cref="UltraCalendarInfo "/> that owns the collection.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced), Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property CalendarInfo() As UltraCalendarInfo
            Get
                Return Me.owningCalendarInfo
            End Get
        End Property

#End Region ' CalendarInfo

#End Region 'Properties

#Region "Methods"

#Region "InitCalendarInfo"

        Friend Sub InitCalendarInfo(ByVal calendarInfo As UltraCalendarInfo)
            ' The owner is stored first so that items created later through CreateSubObject
            ' receive it. Slots that were never filled are skipped.
            Me.owningCalendarInfo = calendarInfo

            ' Initialize each of the objects in the collection.
            ' 
            For i As Integer = 0 To Me.Count - 1
                Dim subObject As SubObjectBase = Me.GetItem(i + Me.ArrayBase, False)

                If Not subObject Is Nothing Then
                    ' Deserialized items were placed straight into List and have no owner or
                    ' handler yet. This loop is where they get both.
                    Me.InitializeSubObject(subObject, calendarInfo)

                    ' Hookup the PropChange eventhandler.
                    '
                    AddHandler subObject.SubObjectPropChanged, SubObjectPropChangeHandler
                End If
            Next i

        End Sub ' InitCalendarInfo

#End Region ' InitCalendarInfo

#End Region 'Methods

        Protected Overrides Function IsDesignMode() As Boolean
            ' With no owner, the collection is treated as being outside design mode, which selects
            ' the unfiltered enumerator.
            Return Me.CalendarInfo IsNot Nothing AndAlso Me.CalendarInfo.IsDesignMode
        End Function 'IsDesignMode

        ' Added support so that the Day(x) objects can have their 
        ' owning Day subObject initialized
        '
        Protected Overrides Sub InitSubObject(ByVal subObject As SubObjectBase)
            ' Initializes the sub object if available
            If Me.CalendarInfo IsNot Nothing Then
                ' Without an owner this does nothing. The item is attached later by
                ' InitCalendarInfo.
                Me.InitializeSubObject(subObject, Me.CalendarInfo)
            End If
        End Sub

        ' Added support so that the Day(x) objects can have their 
        ' owning Day subObject initialized
        '
        Protected MustOverride Overloads Sub InitializeSubObject(ByVal subObject As SubObjectBase, ByVal owningCalendarInfo As UltraCalendarInfo)

    End Class 'UltraScheduleInfoArray
End Namespace
