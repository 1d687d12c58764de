' Represents one selectable span of time in a day view, identified by its owner, start and end.
' Equals, the = and <> operators and the hash code all use those three values, comparing the owner
' by reference, so two separately built slots covering the same range for the same owner are
' interchangeable. Through ISelectableItem the slot reports itself as selectable and a tab stop
' but not draggable, and asks the day view whether it is selected. OffsetTimeSlot moves both ends
' by the same number of days.
Imports System
Imports System.Runtime.CompilerServices

Imports System.ComponentModel
Imports System.Drawing

Imports Infragistics.Shared
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinSchedule

Namespace Infragistics.Win.UltraWinSchedule

#Region "SelectableTimeSlot Class"

	''' <summary>
	''' Represents a time slot in the ultraDayView that can be selected.
	''' </summary>
	Public Class SelectableTimeSlot
		Implements ISelectableItem

		#Region "Private Vars"

		''' <summary>
		''' Used only to answer IsSelected.
		''' </summary>
		Private dayView As UltraDayView

		Private _startDateTime As DateTime
		Private _endDateTime As DateTime
		Private _owner As Owner

		''' <summary>
		''' Overwritten by the constructor; the Type setter allows switching it later.
		''' </summary>
		Private _type As SelectableTimeSlotType = SelectableTimeSlotType.TimeSlotSelection

		Private _overallPosition As Integer = 0
		Private _visibleDay As VisibleDay = Nothing

		#End Region

		#Region "Constructor"

		Friend Sub New( _
			ByVal dayView As UltraDayView, _
			ByVal startDateTime As DateTime, _
			ByVal endDateTime As DateTime, _
			ByVal type As SelectableTimeSlotType, _
			ByVal overallPosition As Integer, _
			ByVal owner As Owner, _
			ByVal visibleDay As VisibleDay)

			Me.dayView = dayView

			Me._startDateTime = startDateTime
			Me._endDateTime = endDateTime
			Me._type = type
			Me._overallPosition = overallPosition
			Me._owner = owner
			Me._visibleDay = visibleDay

		End Sub

		#End Region

		#Region "Overrides Equals and GetHashCode"

		''' <summary>
		''' Requires the exact type, so a derived instance never equals a SelectableTimeSlot; the
		''' comparison itself is delegated to the = operator.
		''' </summary>
		Public Overrides Function [Equals](ByVal obj As Object) As Boolean

			If obj Is Nothing OrElse obj.GetType() IsNot GetType(SelectableTimeSlot) Then
				Return False
			End If

			Return CType(obj, SelectableTimeSlot) = CObj(Me)

		End Function

		Public Shared Operator =(ByVal a As SelectableTimeSlot, ByVal b As Object) As Boolean

			' A null right side equals only a null left side.
			If b Is Nothing Then
				Return Object.ReferenceEquals(a, Nothing)
			End If

			If b.GetType() IsNot GetType(SelectableTimeSlot) Then
				Return False
			End If

			' Owners are compared by reference, so separate owner objects never match even if they
			' look alike.
			If a._owner IsNot CType(b, SelectableTimeSlot)._owner Then
				Return False
			End If

			Return (a.StartDateTime = CType(b, SelectableTimeSlot).StartDateTime) AndAlso (a.EndDateTime = CType(b, SelectableTimeSlot).EndDateTime)

		End Operator

		Public Overrides Function GetHashCode() As Integer
			' Combines the two times with the owner's identity hash, which ignores any GetHashCode
			' override and so agrees with the reference comparison of owners; equal slots
			' therefore hash alike.
			Return Me._startDateTime.GetHashCode() Xor Me._endDateTime.GetHashCode() Xor RuntimeHelpers.GetHashCode(Me._owner)
		End Function

		''' <summary>
		''' Exact negation of the = operator, case by case.
		''' </summary>
		Public Shared Operator <>(ByVal a As SelectableTimeSlot, ByVal b As Object) As Boolean

			If b Is Nothing Then
				Return Not Object.ReferenceEquals(a, Nothing)
			End If

			If b.GetType() IsNot GetType(SelectableTimeSlot) Then
				Return True
			End If

			If a._owner IsNot CType(b, SelectableTimeSlot)._owner Then
				Return True
			End If

			Return (a.StartDateTime <> CType(b, SelectableTimeSlot).StartDateTime) OrElse (a.EndDateTime <> CType(b, SelectableTimeSlot).EndDateTime)

		End Operator

		#End Region

		' MD 4/10/07 - BR22005
		#Region "ISelectableItem Members"

		Private ReadOnly Property IsSelectable() As Boolean Implements ISelectableItem.IsSelectable

			Get
				Return True
			End Get

		End Property

		Private ReadOnly Property IsTabStop() As Boolean Implements ISelectableItem.IsTabStop

			Get
				Return True
			End Get

		End Property

		' JJD 5/16/06 - BR12666 - see comments in VisibleAppointment.IsDraggable
		Private ReadOnly Property IsDraggable() As Boolean Implements ISelectableItem.IsDraggable
			Get
				Return False
			End Get
		End Property

		Private ReadOnly Property IsSelected() As Boolean Implements ISelectableItem.IsSelected

			Get
				' Only the start time is tested against the day view's selected range for this
				' owner.
				Return Me.dayView.IsDateTimeInSelectedTimeSlotRange(Me.StartDateTime, Me._owner)
			End Get

		End Property

		#End Region

		#Region "Internal Properties"

		Friend ReadOnly Property StartDateTime() As DateTime
			Get
				Return Me._startDateTime
			End Get
		End Property

		Friend ReadOnly Property EndDateTime() As DateTime
			Get
				Return Me._endDateTime
			End Get
		End Property

		''' <summary>
		''' Gets the <see cref="SelectableTimeSlotType"></see> of this time slot element. Settable internally so we can
		''' switch between purely TimeSlotSelection and MixedTimeSlotSelection when requested.
		''' </summary>
		Friend Property Type() As SelectableTimeSlotType
			Get
				Return Me._type
			End Get
			Set(ByVal value As SelectableTimeSlotType)
				Me._type = value
			End Set
		End Property

		Friend ReadOnly Property OverallPosition() As Integer
			Get
				Return Me._overallPosition
			End Get
		End Property

		Friend ReadOnly Property Owner() As Owner
			Get
				Return Me._owner
			End Get
		End Property

		Friend ReadOnly Property VisibleDay() As VisibleDay
			Get
				Return Me._visibleDay
			End Get
		End Property

		#End Region

		#Region "Friend Methods"

		''' <summary>
		''' Both ends shift by the same amount, so the length is kept, and fractional days are
		''' allowed. Example: 1.5 moves 09:00 Monday to 21:00 Tuesday. Because equality and hashing
		''' use these fields, a shifted slot no longer equals or hashes like its former self.
		''' </summary>
		Friend Sub OffsetTimeSlot(ByVal numberOfDaysToOffset As Double)
			Me._startDateTime = Me._startDateTime.AddDays(numberOfDaysToOffset)
			Me._endDateTime = Me._endDateTime.AddDays(numberOfDaysToOffset)
		End Sub

		#End Region

	End Class

#End Region


End Namespace
