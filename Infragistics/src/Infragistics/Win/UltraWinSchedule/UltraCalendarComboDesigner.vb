#Region "Using directives"

Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Windows.Forms
Imports System.Windows.Forms.Design
Imports Infragistics.Win.UltraWinSchedule.CalendarCombo
Imports System.ComponentModel.Design.Serialization
Imports Infragistics.Win.UltraWinSchedule.ScheduleDesigners

#End Region ' Using directives

#Region "Infragistics Code"
Namespace Infragistics.Win.UltraWinSchedule

	''' <summary>
	''' Designer for the <see cref="UltraCalendarCombo"/> control.
	''' </summary>
	Public Class UltraCalendarComboDesigner
		Inherits UltraControlDesigner

		''' <summary>
		''' Overridden. Provides to the access to the selection rules.
		''' </summary>
		Public Overrides ReadOnly Property SelectionRules() As SelectionRules
			Get

				Dim calendarCombo As UltraCalendarCombo = TryCast(Control, UltraCalendarCombo)

				' With AutoSize on, the control sets its own height, so the top and bottom handles
				' are removed and only width stays resizable.
				If Not calendarCombo Is Nothing AndAlso calendarCombo.AutoSize Then
                    Return MyBase.SelectionRules And Not System.Windows.Forms.Design.SelectionRules.TopSizeable And Not System.Windows.Forms.Design.SelectionRules.BottomSizeable
                End If
                Return MyBase.SelectionRules
			End Get
		End Property
	End Class

	''' <summary>
	''' Implements a DateTime Editor that allows editing of a DBNull.
	''' </summary>
	''' <remarks>
	''' <para class="body">Any attempt to edit a DBNull using the <see cref="DateTimeEditor"/> would result in an editor whose initial value was DateTime.Now AND an edited value of DateTime.Now. Since DateTime.Now represents the current time, it is dynamic and any attempts to check for equality between these values would fail. To workaround this limitation, the NullableDateTimeEditor tests for equality between the current time and the value returned by the <see cref="DateTimeEditor"/> with a truncated milliseconds.</para>
	''' <para class="note"><b>Note:</b> The NullableDateTimeEditor does NOT support editing on the millisecond level, only second level. Milliseconds will always be 0.</para>
	''' </remarks>
	Public Class NullableDateTimeEditor
		Inherits System.ComponentModel.Design.DateTimeEditor

		Public Overrides Function EditValue(ByVal context As ITypeDescriptorContext, ByVal provider As IServiceProvider, ByVal value As Object) As Object
			
			' Nothing, an empty string and DBNull start the editor at the current time. If the
			' user returns that same instant, the original empty value is returned. Any other
			' value goes straight to the base editor.
			If value Is Nothing OrElse (TypeOf (value) Is String AndAlso CType(value, String).Length = 0) OrElse DirectCast(value, Object) Is DBNull.Value Then

                ' The time is captured once, so the seed and the comparison use the same instant.
                Dim now As DateTime = DateTime.Now
                now = now.AddTicks(-(now.Ticks Mod TimeSpan.TicksPerSecond))

                Dim oldValue As Object = value

                ' The newValue can be the value returned by the DateTimeEditor (Not the value entered by the user)
                ' Therefore we compare against the value passed in to the function which could be DBNull
                '
                Dim newValue As Object = MyBase.EditValue(context, provider, now)

                ' A string result is parsed with the current culture before it is compared with
                ' the seed.
                If TypeOf (newValue) Is String AndAlso now = DateTime.Parse(CType(newValue, String), System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat, System.Globalization.DateTimeStyles.AllowWhiteSpaces) Then
                    newValue = oldValue
                ElseIf TypeOf (newValue) Is DateTime AndAlso DirectCast(newValue, DateTime) = now Then
                    newValue = oldValue
                End If

                Return newValue

			End If

			Return MyBase.EditValue(context, provider, value)
		End Function
	End Class 'NullableDateTimeEditor


End Namespace
#End Region ' Infragistics Code
