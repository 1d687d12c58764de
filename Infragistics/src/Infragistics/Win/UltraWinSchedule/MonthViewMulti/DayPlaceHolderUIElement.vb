' Fills a day column of a week row when the date in that column is not shown as a day;
' DayAreaUIElement lays it out with its column position and row index. It draws only a border, in
' the control's resolved day border style, and uses those two indexes to choose which sides to
' draw.
#Region "Imports"

Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports Infragistics.Win
Imports System.Drawing
Imports System.Windows.Forms

#End Region

Namespace Infragistics.Win.UltraWinSchedule.MonthViewMulti


	Public Class DayPlaceHolderUIElement
		Inherits UIElement

		Private monthViewMulti As UltraMonthViewMultiBase = Nothing
		Private position As Integer = 0
		Private visibleWeek As Integer = 0

		Public Sub New(ByVal parent As UIElement, ByVal position As Integer, ByVal visibleWeek As Integer)
			MyBase.New(parent)

			Me.monthViewMulti = DirectCast(Me.ControlElement.UltraControl, UltraMonthViewMultiBase)

			Me.position = position
			Me.visibleWeek = visibleWeek
		End Sub

		''' <summary>
		''' Called by DayAreaUIElement when it reuses this placeholder for another column or row.
		''' </summary>
		Friend Sub Reset(ByVal position As Integer, ByVal visibleWeek As Integer)
			Me.position = position
			Me.visibleWeek = visibleWeek
		End Sub

		Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
			Get
				Return Me.monthViewMulti.BorderStyleDayResolved
			End Get
		End Property

		Public Overrides ReadOnly Property BorderSides() As Border3DSide
			Get
				Return Me.CalculateBorderSides()
			End Get
		End Property


		Private Function CalculateBorderSides() As Border3DSide
			If Not Me.monthViewMulti.MonthSizeInfo.IsPartialDayBorder Then
				' no changes - keep what was default
				Return Border3DSide.All
			Else
				' Under partial day borders each cell draws its right and bottom sides. The top is
				' added only in row 0 when the month has no day-of-week header, and the left only
				' in column 0 when week numbers are hidden. For example, row 0 and column 0 with
				' no header and no week numbers gives all four sides.
				Dim sides As Border3DSide = Border3DSide.Right
				Dim currentMonth As VisibleMonth = Me.VisibleMonth

				If Me.visibleWeek = 0 AndAlso Not currentMonth.HasDayOfWeekHeader Then
					sides = sides Or Border3DSide.Top
				End If
				If Not Me.monthViewMulti.WeekNumbersVisible AndAlso Me.position = 0 Then
					sides = sides Or Border3DSide.Left
				End If
				Return sides Or Border3DSide.Bottom
			End If
		End Function

		Private ReadOnly Property VisibleMonth() As VisibleMonth
			Get
				Return TryCast(Me.GetContext(GetType(VisibleMonth), True), VisibleMonth)
			End Get
		End Property


	End Class
End Namespace
