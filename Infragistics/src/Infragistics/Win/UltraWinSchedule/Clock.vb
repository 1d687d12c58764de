' Draws a small analog clock face showing a given time into a new square Bitmap. Each
' GetClockImage overload fills in defaults (16-pixel size, window or highlight system colors, or
' colors set on an AppearanceData) and forwards to the four-argument version, which does all the
' drawing. Hours from 12 onward swap the face and hand colors, so afternoon times render inverted.
' The returned Bitmap is not disposed here and belongs to the caller.
Option Strict On
Imports Microsoft.VisualBasic.ControlChars
Imports System.Drawing.Design
Imports System
Imports System.Drawing.Drawing2D

Namespace Infragistics.Win.UltraWinSchedule
    Class Clock

#Region "Variables"

		Private Const DEFAULT_SIZE As Integer = 16

		Private Shared color_am_face As Color = SystemColors.Window
		Private Shared color_am_hands As Color = SystemColors.WindowText

		Private Shared color_am_face_selected As Color = SystemColors.Highlight
		Private Shared color_am_hands_selected As Color = SystemColors.HighlightText
#End Region

#Region "Methods"
		Public Shared Function GetClockImage(ByVal time As Date, ByVal appearance As AppearanceData) As Image

			Dim colorAmFace As Color = Clock.color_am_face
			Dim colorAmHands As Color = Clock.color_am_hands
			' Only colors explicitly set on the appearance replace the defaults.
			If appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) Then
				colorAmFace = appearance.BackColor
			End If
			If appearance.HasPropertyBeenSet(AppearancePropFlags.ForeColor) Then
				colorAmHands = appearance.ForeColor
			End If

			Return GetClockImage(time, colorAmFace, colorAmHands)

		End Function
		Public Shared Function GetClockImage(ByVal time As Date) As Image

			Return GetClockImage(time, Clock.DEFAULT_SIZE, Clock.color_am_face, Clock.color_am_hands)

		End Function

		Public Shared Function GetClockImage(ByVal time As Date, ByVal selected As Boolean) As Image

			Return GetClockImage(time, Clock.DEFAULT_SIZE, selected)

		End Function

		Public Shared Function GetClockImage(ByVal time As Date, ByVal colorAmFace As Color, ByVal colorAmHands As Color) As Image

			Return GetClockImage(time, Clock.DEFAULT_SIZE, colorAmFace, colorAmHands)

		End Function

		''' <summary>
		''' selected switches to the highlight color pair instead of the window pair.
		''' </summary>
		Public Shared Function GetClockImage(ByVal time As Date, ByVal size As Integer, ByVal selected As Boolean) As Image

			If selected = False Then
				Return GetClockImage(time, size, Clock.color_am_face, Clock.color_am_hands)
			Else
				Return GetClockImage(time, size, Clock.color_am_face_selected, Clock.color_am_hands_selected)
			End If

		End Function

		Public Shared Function GetClockImage(ByVal time As Date, ByVal size As Integer, ByVal colorAmFace As Color, ByVal colorAmHands As Color) As Image

			' Integer division: sizes 16 through 31 give 1, 32 gives 2, and sizes under 16 are
			' raised to 1.
			Dim sizeMultiplier As Double = Math.Max(size \ Clock.DEFAULT_SIZE, 1)
			Dim clockBitmap As New Bitmap(size, size)
			Dim backBrushAm As SolidBrush = Nothing
			Dim handsPen As Pen = Nothing
			Dim grBitmap As Graphics = Graphics.FromImage(clockBitmap)
			' Radius: size 16 gives 8 - 0.5 = 7.5, and size 15 gives 7.5 - 0 = 7.5, so the circle
			' spans 15 pixels in both cases.
			Dim r As Double = CDbl(size) / 2D - CDbl((size + 1) Mod 2) / 2D

			If time.Hour < 12 Then

				backBrushAm = Utilities.CreateSolidBrush(colorAmFace)
				handsPen = Utilities.CreatePen(colorAmHands)

			Else

				backBrushAm = Utilities.CreateSolidBrush(colorAmHands)
				handsPen = Utilities.CreatePen(colorAmFace)

			End If
			grBitmap.PixelOffsetMode = PixelOffsetMode.HighQuality
			grBitmap.FillEllipse(backBrushAm, 0, 0, CInt(Fix(r * 2)), CInt(Fix(r * 2)))

			' The outline always uses colorAmHands, so on afternoon faces it matches the fill
			' color.
			Dim outlinePen As Pen = Utilities.CreatePen(colorAmHands, 1.0F)
			grBitmap.DrawEllipse(outlinePen, 0, 0, CInt(Fix(r * 2)), CInt(Fix(r * 2)))
			outlinePen.Dispose()

			Dim centerX As Integer = CInt(Fix(r))
			Dim centerY As Integer = CInt(Fix(r))

			' Shrinks the radius by one so tick marks and hands fall inside the outline.
			r -= 1

			Dim x As Integer
			Dim y As Integer
			Dim pX As Integer
			Dim pY As Integer
			Dim angle As Double

			For i As Integer = 1 To 12


				' draw small segments, cos & sin
				' are interchanged to affect a
				' clockwise rotation
				'
				angle = CDbl(i) / 6.0

				' The angle is in half-turns: i = 3 gives 0.5, so sin is 1 and cos is 0, placing
				' the tick at 3 o'clock. y is subtracted below because screen y grows downward.
				x = CInt(Fix(r * Math.Sin(angle * Math.PI)))
				y = CInt(Fix(r * Math.Cos(angle * Math.PI)))

				' From size 32 up, each tick is a short line of length sizeMultiplier pointing
				' toward the center; smaller clocks get a single pixel.
				If sizeMultiplier > 1.5 Then

					pX = CInt(Fix((r - sizeMultiplier) * Math.Sin(angle * Math.PI)))
					pY = CInt(Fix((r - sizeMultiplier) * Math.Cos(angle * Math.PI)))
					grBitmap.DrawLine(handsPen, centerX + pX, centerY - pY, centerX + x, centerY - y)

				Else

					clockBitmap.SetPixel(centerX + x, centerY - y, handsPen.Color)

				End If

			Next i


			' draw minutes hands
			'
			angle = time.Minute / 30.0

			' On small clocks, both hands start one pixel right of and below the tick center.
			If sizeMultiplier < 1.5 Then

				centerX = centerX + 1
				centerY = centerY + 1

			End If
			x = CInt(Fix(r * Math.Sin(angle * Math.PI)))
			y = CInt(Fix(r * Math.Cos(angle * Math.PI)))

			grBitmap.DrawLine(handsPen, centerX, centerY, centerX + x, centerY - y)

			' draw hour hand
			'
			angle = time.Hour / 6.0

			' The hour hand is 0.7 of the radius and uses the 24-hour value, so hour 15 gives 2.5
			' half-turns, the same direction as 3.
			x = CInt(Fix(r * 0.7 * Math.Sin(angle * Math.PI)))
			y = CInt(Fix(r * 0.7 * Math.Cos(angle * Math.PI)))

			grBitmap.DrawLine(handsPen, centerX, centerY, centerX + x, centerY - y)

			' The Graphics, brush and pen are released here, but the bitmap is not.
			grBitmap.Dispose()
			backBrushAm.Dispose()
			handsPen.Dispose()

			Return clockBitmap

		End Function
#End Region

	End Class 'Clock

End Namespace
