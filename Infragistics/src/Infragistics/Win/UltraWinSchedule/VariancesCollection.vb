Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Infragistics.Shared.Serialization

Namespace Infragistics.Win.UltraWinSchedule

	''' <summary>
	''' A read-only collection of Variance <see cref="Appointment"/>s, which are <see cref="Appointment"/>s in the <see cref="AppointmentRecurrence"/> that differ from 
	''' the base recurring <see cref="Appointment"/>.
	''' </summary>
	''' <remarks>
	''' The <see cref="VariancesCollection"/> provides readonly access to a collection of Variance <see cref="Appointment"/>s.  The collection of Variance
	''' <see cref="Appointment"/>s is automatically populated when a Variance is created in the <see cref="AppointmentsCollection"/>.  
	''' 
	''' You may not directly add a <see cref="Appointment"/> into this collection.
	''' </remarks>
	<Serializable()> _
	Public Class VariancesCollection

		Inherits Infragistics.Shared.SubObjectsCollectionBase
		Implements ISerializable

		''' <summary>
		''' Initializes a new instance of <b>VariancesCollection</b> for the supplied <see cref="AppointmentRecurrence"/>.
		''' </summary>
		Friend Sub New(ByVal owningRecurrence As AppointmentRecurrence)
			' Every lookup goes through the owner's root appointment, so an owner is required
			' here. The serialization constructor skips this check, and InitRecurrence can replace
			' the owner later.
			If owningRecurrence Is Nothing Then
				Throw New Exception("Null AppointmentRecurrence specified in VariancesCollection constructor.")
			End If
			Me.owningRecurrence = owningRecurrence
		End Sub

#Region "Variances Synchronization Logic"

		''' <summary>
		''' Updates the number of variances to appear consistent with the variances that exist on the appointments.appointments collection.
		''' </summary>
		Private Sub VerifyCollectionIsUpToDate()
			' Re-entrant calls return at once so a rebuild in progress is not started again. The
			' Finally block clears the flag even when the scan throws or returns early.
			If Me.isVerifyingCollection = True Then
				Return
			End If

			Try
				Me.isVerifyingCollection = True
				' With no root appointment in a calendar there is nothing to sync against, so the
				' items already in the list are left unchanged.
				If Me.CalendarInfo Is Nothing Then
					Return
				End If

				' The list is a cache that is rebuilt only when the calendar's Appointments
				' version differs from the one last stored. A variance is any appointment whose
				' RecurringAppointmentRoot is this recurrence's root by reference, not by
				' equality.
				If Me.appointmentsCollectionVersion <> Me.CalendarInfo.Appointments.Version Then
					Me.InternalClear()

					Dim apt As Appointment
					Dim i As Integer
					For i = 0 To Me.CalendarInfo.Appointments.Count - 1
						apt = Me.CalendarInfo.Appointments(i)
						If apt.RecurringAppointmentRoot Is Me.owningRecurrence.RootAppointment Then
							Me.InternalAdd(apt)
						End If
					Next i

					Me.appointmentsCollectionVersion = Me.CalendarInfo.Appointments.Version
				End If
			Finally
				Me.isVerifyingCollection = False
			End Try
		End Sub

		''' <summary>
		''' Gets the <see cref="UltraCalendarInfo"/> of the root appointment, or Nothing when there is no root appointment.
		''' </summary>
		Friend ReadOnly Property CalendarInfo() As UltraCalendarInfo
			Get
				If Me.owningRecurrence Is Nothing OrElse Me.owningRecurrence.RootAppointment Is Nothing Then
					Return Nothing
				End If
				Return Me.owningRecurrence.RootAppointment.CalendarInfo
			End Get
		End Property

		''' <summary>
		''' Unlike CalendarInfo, this does not guard against a missing owner.
		''' </summary>
		Friend ReadOnly Property RootAppointment() As Appointment
			Get
				Return Me.owningRecurrence.RootAppointment
			End Get
		End Property

#End Region

#Region "Overrides"

		''' <summary>
		''' Gets the number of <see cref="Appointment"/> objects contained by this collection.
		''' </summary>
		''' <remarks>
		''' <note type="note">If this <see cref="VariancesCollection"/> is not associated with a <see cref="Appointment"/> in a list, this <b>Count</b> property will always be 0.</note>
		''' </remarks>
		Public Overrides ReadOnly Property Count() As Integer
			Get
				' Returns 0 before any sync, so an unattached collection reports no items even if
				' items were deserialized into its list.
				If Me.CalendarInfo Is Nothing Then
					Return 0
				End If

				Me.VerifyCollectionIsUpToDate()
				Return MyBase.Count
			End Get
		End Property

		Public Overrides Property All() As Object()
			Get
				Me.VerifyCollectionIsUpToDate()
				Return MyBase.All
			End Get
			Set(ByVal Value As Object())
				' The collection is read-only, so the item array cannot be replaced.
				Throw New NotSupportedException()
			End Set
		End Property

		''' <summary>
		''' Returns true indicating the collection is read only.
		''' </summary>
		Public Overrides ReadOnly Property IsReadOnly() As Boolean
			Get
				Return True
			End Get
		End Property

		Friend Overloads Sub Add(ByVal appointment As Appointment)
			' By default the variance is also added to the calendar's Appointments.
			Me.Add(appointment, True)
		End Sub

		''' <summary>
		''' Method for adding appointments to the collections. 
		''' </summary>
		Friend Overloads Sub Add(ByVal appointment As Appointment, ByVal addToAppointmentsCollection As Boolean)
			' A duplicate add is ignored. Contains returns False for an unattached collection
			' because IndexOf returns -1.
			If Me.Contains(appointment) Then
				Return
			End If

			' False skips the calendar entirely. Only this list is updated, and no CalendarInfo is
			' needed.
			If addToAppointmentsCollection Then
				If Me.CalendarInfo Is Nothing Then
					Throw New Exception("Can't add an Appointment to the Variances collection when the associated AppointmentRecurrence does not have a RootAppointment assigned.")
				End If

				' The sync runs before the calendar add, so the InternalAdd below is the only
				' place this call inserts the appointment into the list.
				Me.VerifyCollectionIsUpToDate()

				Me.CalendarInfo.Appointments.Add(appointment)
			End If

			Me.InternalAdd(appointment)

			' cause the recurrence to be regenerated
			If Me.RootAppointment Is Nothing = False Then
				Me.RootAppointment.Recurrence.BumpVariancesVersion()
			End If
		End Sub

		''' <summary>
		''' Method for removing appointments from the collection.
		''' </summary>
		Friend Sub Remove(ByVal appointment As Appointment)
			If Me.CalendarInfo Is Nothing Then
				Throw New Exception("Can't remove an Appointment from the Variances collection when the associated AppointmentRecurrence does not have a RootAppointment assigned.")
			End If

			' Unlike Add, there is no Contains check, and the variances version is not bumped.
			Me.VerifyCollectionIsUpToDate()

			' make sure the appointment is removed from the main list of appointments.
			Me.CalendarInfo.Appointments.RemoveHelper(appointment, False)

			' Remove the appointment from the collection.
			Me.InternalRemove(appointment)
		End Sub

		''' <summary>
		''' Method for clearing the collection.
		''' </summary>
		Friend Sub Clear()
			If Me.CalendarInfo Is Nothing Then
				Throw New Exception("Can't clear the Variances collection when it is not associated with a RootAppointment.")
			End If

			Me.VerifyCollectionIsUpToDate()

			Dim itemCount As Integer = Me.Count
			' Walks backwards by index over the synced list. Each variance is detached from its
			' root before it is removed from the calendar.
			For i As Integer = itemCount - 1 To 0 Step -1
				Dim variance As Appointment = TryCast(Me.List(i), Appointment)

				variance.RemoveRecurringAppointmentRoot()

				Me.CalendarInfo.Appointments.Remove(variance)
			Next i
			Me.InternalClear()
			' The stored version is set one past the calendar's current version, so it no longer
			' matches and the next read rebuilds. For example, a current version of 7 stores 8.
			Me.appointmentsCollectionVersion = Me.CalendarInfo.Appointments.Version + 1
		End Sub

		''' <summary>
		''' Returns an <see cref="Appointment"/> at the given index in the collection.
		''' </summary>
		Default Public Overloads ReadOnly Property Item(ByVal index As Integer) As Appointment
			Get
				Me.VerifyCollectionIsUpToDate()
				Return CType(Me.GetItem(index), Appointment)
			End Get
		End Property

		''' <summary>
		''' Returns an <see cref="Appointment"/> at the given <see cref="Appointment.OriginalStartDateTime"/>.  
		''' </summary>
		''' <param name="originalStartDate">The original <see cref="Appointment.StartDateTime"/>.</param>
		''' <remarks>This method will verify whether the given <see cref="Appointment"/> matches the provided original start date and compare their dates.  
		''' The time portions will be ignored when comparing.</remarks>
		Default Public Overloads ReadOnly Property Item(ByVal originalStartDate As Date) As Appointment
			Get
				' Matching uses the calendar date only. A variance originally at 9:00 is found by
				' midnight of that day. If two variances share a date, the first in list order
				' wins. If none matches, the result is Nothing.
				Me.VerifyCollectionIsUpToDate()

				For i As Integer = 0 To Me.Count - 1
					Dim apt As Appointment = CType(Me.GetItem(i), Appointment)
					If apt Is Nothing = False Then
						If apt.OriginalStartDateTime.Date = originalStartDate.Date Then
							Return apt
						End If
					End If
				Next

				' if we didn't find one, return null.
				Return Nothing
			End Get
		End Property

		''' <summary>
		''' Initial capacity of the collection.
		''' </summary>
		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Protected Overrides ReadOnly Property InitialCapacity() As Integer
			Get
				Return Me._initialCapacity
			End Get
		End Property

		''' <summary>
		''' Returns the <see cref="AppointmentRecurrence"/> that owns this <see cref="VariancesCollection"/>.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
		Public ReadOnly Property AppointmentRecurrence() As AppointmentRecurrence
			Get
				Return Me.owningRecurrence
			End Get
		End Property

		''' <summary>
		''' Returns a <see cref="VariancesEnumerator"/> object used to enumerate the Variance <see cref="Appointment"/>s within this <see cref="VariancesCollection"/>.
		''' </summary>
		''' <returns>A <see cref="VariancesEnumerator"/> object which is used to enumerate the Variance <see cref="Appointment"/>s within this <see cref="VariancesCollection"/>.</returns>
		Public Function GetEnumerator() As VariancesEnumerator

			Me.VerifyCollectionIsUpToDate()

			Return New VariancesEnumerator(Me)
		End Function

		''' <summary>
		''' Returns -1 for an unattached collection, consistent with Count returning 0.
		''' </summary>
		Public Overrides Function IndexOf(ByVal obj As Object) As Integer
			If Me.CalendarInfo Is Nothing Then
				Return -1
			End If
			Me.VerifyCollectionIsUpToDate()
			Return Me.List.IndexOf(obj)
		End Function

		''' <summary>
		''' Serialization constructor.
		''' </summary>
		''' <param name="info">A <see cref="SerializationInfo"/> instance.</param>
		''' <param name="context">The <see cref="StreamingContext"/> instance.</param>
		Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)

			' Entries are told apart by type. Any Appointment value becomes an item whatever its
			' name, and all other entries are matched by name. Items that deserialize to Nothing
			' are skipped.
			For Each entry As SerializationEntry In info

				If entry.ObjectType Is GetType(Appointment) OrElse entry.ObjectType.IsSubclassOf(GetType(Appointment)) OrElse _
					TypeOf entry.Value Is Appointment Then
					Dim o As Appointment = CType(Utils.DeserializeProperty(entry, GetType(Appointment), Nothing), Appointment)

					If Not o Is Nothing Then
						Me.List.Add(o)
					End If
				Else

					Select Case entry.Name
						Case "OwningRecurrence"
							Me.owningRecurrence = CType(Utils.DeserializeProperty(entry, GetType(AppointmentRecurrence), Me.owningRecurrence), AppointmentRecurrence)
						Case "Count"
							' Count can only raise the capacity, never lower it below 50. A stored
							' count of 12 keeps 50, and 80 gives 80.
							Me._initialCapacity = Math.Max(Me._initialCapacity, CType(Utils.DeserializeProperty(entry, GetType(Integer), Me._initialCapacity), Integer))
						Case TagSerializationName
							Me.DeserializeTag(entry)
					End Select
				End If
			Next 
		End Sub

#End Region

		''' <summary>
		''' Implements ISerializable.GetObjectData.
		''' </summary>
		''' <param name="info"> - Object to be serialized. </param>
		''' <param name="context"> - Serialization context </param>
		Private Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
			Utils.SerializeProperty(info, "OwningRecurrence", Me.owningRecurrence)
			' Count and the items both use the synced view, so an unattached collection serializes
			' with Count 0 and no items. Items are written under the index names "0", "1" and so
			' on.
			Utils.SerializeProperty(info, "Count", Me.Count)

			' we have to serialize each individual item since we cannot track
			' the state of the Appointment's VariancesCollection. If we only
			' serialized the owning recurrence, then when we deserialize the
			' appointment we would not have lost the variances if we had
			' deleted all the variances in the variances collection.
			'
			For i As Integer = 0 To Me.Count - 1
				Utils.SerializeProperty(info, i.ToString(), Me(i))
			Next i

			Me.SerializeTag(info)
		End Sub

		''' <summary>
		''' Replaces the owner without the null check the constructor makes.
		''' </summary>
		Friend Sub InitRecurrence(ByVal recurrence As AppointmentRecurrence)
			Me.owningRecurrence = recurrence
		End Sub

		''' <summary>
		''' Contains a reference to the <see cref="AppointmentRecurrence"/> that owns this <see cref="VariancesCollection"/>.
		''' </summary>
		Private owningRecurrence As AppointmentRecurrence = Nothing


		Private _initialCapacity As Integer = 50
		''' <summary>
		''' Holds the calendar's Appointments version as of the last rebuild, or the value set by
		''' Clear.
		''' </summary>
		Private appointmentsCollectionVersion As Integer = 0
		Private isVerifyingCollection As Boolean = False
	End Class
End Namespace
