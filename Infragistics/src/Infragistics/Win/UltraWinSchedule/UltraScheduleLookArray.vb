' Ties a fixed-size SubObjectsArrayBase to an owning UltraCalendarLook and leaves the setup of
' each item to derived classes. The owner can be given at construction or later through
' InitCalendarLook, which re-initializes every item already created and hooks its change event.
' Design-mode detection and the initialization of items added through Add both depend on the owner
' being set, and they do nothing while it is Nothing.
Imports Infragistics.Shared
Imports System.ComponentModel

Namespace Infragistics.Win.UltraWinSchedule

    <Serializable()> _
    Public MustInherit Class UltraScheduleLookArray
        Inherits SubObjectsArrayBase
        Implements System.Runtime.Serialization.ISerializable

#Region "Member data"

        ''' <summary>
        ''' After deserialization this stays Nothing until InitCalendarLook is called, because the
        ''' serialization constructor does not set it.
        ''' </summary>
        Private owningCalendarLook As UltraCalendarLook = Nothing

#End Region 'Member data

#Region "Constructor"

        ''' <summary>
        ''' dimensions is the fixed slot count. For example, DaysOfMonthLookCollection passes 31 and
        ''' then sets ArrayBase to 1, so indexes 1 to 31 map to slots 0 to 30.
        ''' </summary>
        Friend Sub New(ByVal owningCalendarLook As UltraCalendarLook, ByVal dimensions As Integer)
            MyBase.New(dimensions)
            Me.owningCalendarLook = owningCalendarLook
        End Sub ' New

        '
        '	Constructor used for deserialization
        '
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub ' New

#End Region 'Constructor 

#Region "Properties"

#Region "CalendarLook"

        ' <summary>
        ' Gets the <see cref="UltraCalendarLook">UltraCalendarLook</see> that owns this collection.
        ' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
            EditorBrowsable(EditorBrowsableState.Advanced), _
            Browsable(False)> _
        Public ReadOnly Property CalendarLook() As UltraCalendarLook
            Get
                Return Me.owningCalendarLook
            End Get
        End Property

#End Region ' CalendarLook

#End Region 'Properties

#Region "Methods"

#Region "InitCalendarLook"

        Friend Sub InitCalendarLook(ByVal calendarLook As UltraCalendarLook)
            Me.owningCalendarLook = calendarLook

            ' Initialize each of the DayLook objects in the collection.
            ' This is used to find the calendar look appearance.
            ' 
            For i As Integer = 0 To Me.Count - 1
                ' Passing False keeps empty slots empty. Adding ArrayBase turns the zero-based
                ' loop counter into the collection's own index, which GetItem then maps back to a
                ' slot.
                Dim subObject As SubObjectBase = Me.GetItem(i + Me.ArrayBase, False)

                If Not subObject Is Nothing Then
                    Me.InitializeSubObject(subObject, calendarLook)

                    ' Hookup the PropChange eventhandler.
                    '
                    AddHandler subObject.SubObjectPropChanged, SubObjectPropChangeHandler
                End If
            Next i

        End Sub ' InitCalendarLook

#End Region

#End Region 'Methods

        Protected Overrides Function IsDesignMode() As Boolean
            ' This returns False while no owner is set. In that case the base IEnumerable uses the
            ' plain enumerator, not the one that skips items that don't need serialization.
            Return Me.CalendarLook IsNot Nothing AndAlso Me.CalendarLook.IsDesignMode
        End Function 'IsDesignMode

        Protected Overrides Sub InitSubObject(ByVal subObject As SubObjectBase)
            ' Initializes the sub object if available
            If Me.CalendarLook IsNot Nothing Then
                ' The base Add calls this after storing the item. Without an owner the item is
                ' stored but left uninitialized.
                Me.InitializeSubObject(subObject, Me.CalendarLook)
            End If
        End Sub

        Protected MustOverride Overloads Sub InitializeSubObject(ByVal subObject As SubObjectBase, ByVal owningCalendarLook As UltraCalendarLook)

    End Class 'UltraScheduleLookArray

End Namespace
