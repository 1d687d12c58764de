Namespace Infragistics.Win.UltraWinSchedule
	''' <summary>
	''' EventArgs passed to the <see cref="AppointmentRecurrenceDialog.ValidateOccurrences"/> event.
	''' </summary>
	Public Class ValidateAppointmentRecurrenceEventArgs
		Inherits EventArgs

		''' <summary>
		''' Instantiates the <see cref="ValidateAppointmentRecurrenceEventArgs"/>.
		''' </summary>
		''' <param name="recurrence">The modified <see cref="AppointmentRecurrence"/></param>
		''' <param name="originalRecurrence">The original <see cref="AppointmentRecurrence"/></param>
		Public Sub New(ByVal recurrence As AppointmentRecurrence, ByVal originalRecurrence As AppointmentRecurrence)
			' Only the modified recurrence is required. originalRecurrence may be Nothing and is
			' stored as is.
			If recurrence Is Nothing Then
				Throw New ArgumentNullException()
			End If

			Me._recurrence = recurrence
			Me._originalRecurrence = originalRecurrence
		End Sub

		''' <summary>
		''' When set to true, changes made to the <see cref="AppointmentRecurrence"/> will be applied to the recurrence.
		''' </summary>
		''' <value>Boolean</value>
		Public Property SaveChanges() As Boolean
			Get
				Return Me._saveChanges
			End Get
			Set(ByVal value As Boolean)
				Me._saveChanges = value
			End Set
		End Property

		''' <summary>
		''' When set to true, the dialog will close on valid input.
		''' </summary>
		''' <value>Boolean</value>
		Public Property CloseDialog() As Boolean
			Get
				Return Me._closeDialog
			End Get
			Set(ByVal value As Boolean)
				Me._closeDialog = value
			End Set
		End Property

		''' <summary>
		''' Retrieves the <see cref="AppointmentRecurrence"/> before changes were made in the <see cref="AppointmentRecurrenceDialog"/>.
		''' </summary>
		Public ReadOnly Property OriginalRecurrence() As AppointmentRecurrence
			Get
				Return Me._originalRecurrence
			End Get
		End Property

		''' <summary>
		''' Retrieves the <see cref="AppointmentRecurrence"/> after changes were made in the <see cref="AppointmentRecurrenceDialog"/>.
		''' </summary>
		Public ReadOnly Property Recurrence() As AppointmentRecurrence
			Get
				Return Me._recurrence
			End Get
		End Property

		''' <summary>
		''' Gets and sets a string of messages that will be displayed to the user if saveChanges is false.
		''' </summary>
		Public Property Message() As String
			Get
				Return Me._message
			End Get
			Set(ByVal value As String)
				Me._message = value
			End Set
		End Property

		Dim _recurrence As AppointmentRecurrence
		Dim _originalRecurrence As AppointmentRecurrence
		''' <summary>
		''' Both flags start True, so by default the changes are applied and the dialog closes. A
		''' handler rejects the input by setting SaveChanges to False and supplying a Message.
		''' </summary>
		Dim _saveChanges As Boolean = True
		Dim _closeDialog As Boolean = True
		''' <summary>
		''' Starts empty rather than Nothing. A handler can still assign Nothing.
		''' </summary>
		Dim _message As String = String.Empty
	End Class
End Namespace
