' Asks the user whether an action on a recurring appointment applies to one occurrence or to the
' whole series, with delete wording for the Delete dialog type and open wording otherwise. The
' constructor checks that the appointment belongs to a recurring series, shows its subject,
' measures the wrapped subject and grows the label and form to fit. It then moves the option
' buttons and command buttons down below the label. A button click closes the form, and the
' Closing handler turns the OK flag and the checked option into Result, which the caller reads
' afterwards.
#Region "Imports"
Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Windows.Forms.Design
Imports Infragistics.Shared
Imports Infragistics.Win
Imports Infragistics.Win.Misc
#End Region ' Imports

Namespace Infragistics.Win.UltraWinSchedule

#Region "SimpleListItem Class"

''' <summary>
''' Pairs display text with an arbitrary value; ToString returns the text, so controls that show an
''' item's ToString display the text while DataValue carries the value.
''' </summary>
Friend Class SimpleListItem

	Friend Sub New(displayString As String, dataValue As Object)
		Me.m_displayString = displayString
		Me.m_dataValue = dataValue
	End Sub

	Friend ReadOnly Property DisplayString() As String
		Get
			Return Me.m_displayString
		End Get
	End Property

	Friend ReadOnly Property DataValue() As Object
		Get
			Return Me.m_dataValue
		End Get
	End Property

	#Region "ToString"

	Public Overrides Function ToString() As String
		Return Me.DisplayString
	End Function
	#End Region

	Private m_dataValue As Object
	Private m_displayString As String = String.Empty
End Class
#End Region ' SimpleListItem Class


#Region "RecurrenceEditTypeDialog Class"

Public Class RecurrenceEditTypeDialog
    Inherits System.Windows.Forms.Form

#Region "Constants"

    ''' <summary>
    ''' Fixed width used to measure the wrapped subject, matching the 200-pixel label width set in
    ''' Construct.
    ''' </summary>
    Private Shared ReadOnly DESCRIPTION_LABEL_WIDTH As Integer = 200
    ''' <summary>
    ''' Floor for the label height: the label never gets shorter than this, and the form grows only
    ''' by any excess above it.
    ''' </summary>
    Private Shared ReadOnly DESCRIPTION_LABEL_MIN_HEIGHT As Integer = 48

#End Region ' Constants

    #Region "ctor"

    ''' <summary>
    ''' Reuses the caller's label instead of creating one, so the caller keeps a reference to it,
    ''' but Construct still overwrites its position, size, text and parent.
    ''' </summary>
    Public Sub New(appointment As Appointment, dialogType As RecurrenceEditTypeDialogType, subjectLabel As Label)
        Me.lblDescription = subjectLabel
        Me.Construct(appointment, dialogType)
    End Sub

    Public Sub New(appointment As Appointment, dialogType As RecurrenceEditTypeDialogType)
        Me.Construct(appointment, dialogType)
    End Sub


    Private Overloads Sub Construct(appointment As Appointment, dialogType As RecurrenceEditTypeDialogType)

        ' If extenders need access to the labels, they should be a part of the component
        If Me.lblDescription Is Nothing Then
            Me.lblDescription = New Label()
        End If

        Me.lblDescription.BackColor = Color.Transparent
        Me.lblDescription.Location = New System.Drawing.Point(56, 8)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(200, 48)
        Me.lblDescription.TabIndex = 1
        Me.lblDescription.Text = "lblDescription"
        Me.lblDescription.Parent = Me


        ' Throws unless the appointment exists and has a recurring root.
        If appointment Is Nothing OrElse appointment.RecurringAppointmentRoot Is Nothing Then
            Throw New System.Exception(SR.GetString("RecurrenceEditTypeDialog_Exception_InvalidAppointment"))
        End If
        Me.appointment = appointment
        Me.dialogType = dialogType
        InitializeComponent()

        ' Uses the first image in the image list if there is one, otherwise the system warning
        ' icon.
        pictWarning.Image = If(imageList1.Images.Count > 0, imageList1.Images(0), SystemIcons.Warning.ToBitmap())

        Dim delete As Boolean = Me.dialogType = RecurrenceEditTypeDialogType.Delete

		Dim subject As String
		' Subjects over 80 characters are cut to their first 80 plus "...", so a 100-character
		' subject shows as 83 characters.
		If Me.appointment.Subject.Length > 80 Then
			subject = Me.appointment.Subject.Substring(0, 80) & "..."
		Else
			subject = Me.appointment.Subject
		End If

        Me.Text = If(delete, SR.GetString("RecurrenceEditTypeDialog_DeleteTitle"), SR.GetString("RecurrenceEditTypeDialog_OpenTitle"))
        Me.lblDescription.Text = If(delete, subject, subject)
        Me.optOccurrence.Text = If(delete, SR.GetString("RecurrenceEditTypeDialog_optOccurrence_DeleteText"), SR.GetString("RecurrenceEditTypeDialog_optOccurrence_OpenText"))
        Me.optSeries.Text = If(delete, SR.GetString("RecurrenceEditTypeDialog_optSeries_DeleteText"), SR.GetString("RecurrenceEditTypeDialog_optSeries_OpenText"))

        Me.cmdOk.Text = SR.GetString("RecurrenceEditTypeDialog_cmdOk_Text")
        Me.cmdCancel.Text = SR.GetString("RecurrenceEditTypeDialog_cmdCancel_Text")

        ' Example: a measured height of 64 makes the label 64 high and the form 16 taller; a
        ' measured height of 30 leaves the label at 48 and the form unchanged.
        Dim labelHeight As Integer = RecurrenceEditTypeDialog.DESCRIPTION_LABEL_MIN_HEIGHT
        Dim g As System.Drawing.Graphics = Me.CreateGraphics()

        If Not g Is Nothing Then
            Try
                Using format As New StringFormat()
                    format.Trimming = StringTrimming.Word
                    ' Measuring at the fixed width with word trimming makes the height reflect how
                    ' many lines the subject wraps to.
                    Dim textSize As Size = DrawUtility.MeasureString(g, Me.lblDescription.Text, Me.Font, RecurrenceEditTypeDialog.DESCRIPTION_LABEL_WIDTH, format).ToSize()

                    If textSize.Height > labelHeight Then
                        labelHeight = textSize.Height
                    End If
                End Using
            Finally
                ' The Graphics is released in Finally even if measuring throws.
                g.Dispose()
            End Try
        End If

        Me.lblDescription.Height = labelHeight
        ' Each control is placed relative to the bottom of the one above, so a taller label pushes
        ' everything below it down.
        optOccurrence.Top = lblDescription.Bottom + 10
        optSeries.Top = optOccurrence.Bottom + 2
        Me.cmdCancel.Top = optSeries.Bottom + 10
        Me.cmdOk.Top = Me.cmdCancel.Top

        If labelHeight > RecurrenceEditTypeDialog.DESCRIPTION_LABEL_MIN_HEIGHT Then
            Me.Height += labelHeight - DESCRIPTION_LABEL_MIN_HEIGHT
        End If

        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent

        Me.MaximizeBox = True
        Me.MinimizeBox = True
        Me.ControlBox = False
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ControlBox = True
    End Sub 'Construct

#End Region ' ctor

#Region "Properties"

    Private lblDescription As Label = Nothing

    Public ReadOnly Property Result() As RecurrenceEditTypeDialogResult
        Get
            Return Me.m_result
        End Get
    End Property

    Private appointment As Appointment = Nothing
    ''' <summary>
    ''' Starts as Cancel, so closing without pressing OK reports Cancel.
    ''' </summary>
    Private m_result As RecurrenceEditTypeDialogResult = RecurrenceEditTypeDialogResult.Cancel
    ''' <summary>
    ''' Set only by the OK button and read when the form closes.
    ''' </summary>
    Private applyChanges As Boolean = False
    Private dialogType As RecurrenceEditTypeDialogType = RecurrenceEditTypeDialogType.Open

#End Region ' Properties

#Region "Event Handlers"

    ''' <summary>
    ''' Any button closes the form, but only OK sets applyChanges; any other button leads to a
    ''' Cancel result.
    ''' </summary>
    Private Sub cmd_Click(sender As Object, e As EventArgs)
        Dim cmd As Button = TryCast(sender, Button)

        If cmd Is Me.cmdOk Then
            Me.applyChanges = True
        End If

        Me.Close()
    End Sub 'cmd_Click

    ''' <summary>
    ''' Result is fixed at close: with applyChanges set, a checked optOccurrence gives Occurrence
    ''' and otherwise Series; without it, closing by any means gives Cancel.
    ''' </summary>
    Private Sub RecurrenceEditTypeDialog_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs)

        If applyChanges Then
            Me.m_result = If(Me.optOccurrence.Checked, RecurrenceEditTypeDialogResult.Occurrence, RecurrenceEditTypeDialogResult.Series)
        Else
            Me.m_result = RecurrenceEditTypeDialogResult.Cancel
        End If
    End Sub 'RecurrenceEditTypeDialog_Closing

#End Region ' Event Handlers
End Class 'RecurrenceEditTypeDialog

#End Region ' RecurrenceEditTypeDialog Class


End Namespace
