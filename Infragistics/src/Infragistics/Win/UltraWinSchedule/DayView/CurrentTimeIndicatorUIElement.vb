' Draws the current-time indicator strip in the day view's time slot descriptor area, but only
' when themes are active and the view style is Office2003 or VisualStudio2005; in every other case
' it paints nothing of its own. InitAppearance starts from the descriptor area's resolved
' appearance and adds an opaque vertical gradient, which DrawBackColor paints through the base
' class. DrawForeground then adds a one-pixel horizontal border line. The parent sets the
' element's rectangle, and the element draws no border.
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Design
Imports System.Drawing.Drawing2D

Namespace Infragistics.Win.UltraWinSchedule.DayView

    Public Class CurrentTimeIndicatorUIElement
        Inherits UIElement

#Region "Constructors"

        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub

#End Region

#Region "Overridden Methods"

#Region "InitAppearance"
        ''' <summary>
        ''' In the two themed styles the descriptor area's appearance is resolved first, so the
        ''' strip shares the descriptor background; only the gradient's second color, alpha and
        ''' style are filled in here.
        ''' </summary>
        Protected Overrides Sub InitAppearance(ByRef appearance As Infragistics.Win.AppearanceData, ByRef requestedProps As Infragistics.Win.AppearancePropFlags)
            Dim office2003 As Boolean = Me.IsViewStyleOffice2003
            Dim visualStudio2005 As Boolean = Me.IsViewStyleVisualStudio2005

            ' 2007 Vol 2 & BR24689
            If Not office2003 AndAlso Not visualStudio2005 Then
                ' Outside the two themed styles the base resolution is used unchanged.
                MyBase.InitAppearance(appearance, requestedProps)
                Return
            End If

            ' Resolve the descriptors appearance so that we get the backcolors for to draw the
            ' current time indicator in the same as descriptor area backcolor.
            '
            Me.DayView.ResolveTimeSlotDescriptorAppearance(appearance, requestedProps)

            ' Set the backcolor2 si that the existing gradient code takes over and uses the 
            ' gradient.
            '
            If (0 <> (requestedProps And AppearancePropFlags.BackColor2)) Then
                If visualStudio2005 Then
                    appearance.BackColor2 = VisualStudio2005ColorTable.Colors.HighlightNotPressedGradientLight
                Else
                    appearance.BackColor2 = Outlook2003Colors.GetTodayHeaderBackColor2(appearance.BackColor)
                End If

                ' Each flag is cleared once its value is set, so the caller sees the property as
                ' already resolved.
                requestedProps = requestedProps And Not AppearancePropFlags.BackColor2
            End If

            If (0 <> (requestedProps And AppearancePropFlags.BackColorAlpha)) Then
                appearance.BackColorAlpha = Alpha.Opaque
                requestedProps = requestedProps And Not AppearancePropFlags.BackColorAlpha
            End If

            If (0 <> (requestedProps And AppearancePropFlags.BackGradientStyle)) Then
                appearance.BackGradientStyle = GradientStyle.Vertical
                requestedProps = requestedProps And Not AppearancePropFlags.BackGradientStyle
            End If
        End Sub
#End Region 'InitAppearance

#Region "DrawText"

        ''' <summary>
        ''' Draws one line across the full inner width in the style's border color: the Outlook 2003
        ''' today border color for Office2003, the tool border color otherwise.
        ''' </summary>
        Protected Overrides Sub DrawForeground(ByRef drawParams As Infragistics.Win.UIElementDrawParams)
            Dim rect As Rectangle = Me.RectInsideBorders

            Dim office2003 As Boolean = Me.IsViewStyleOffice2003
            Dim visualStudio2005 As Boolean = Me.IsViewStyleVisualStudio2005

            If Not office2003 AndAlso Not visualStudio2005 Then
                Return
            End If

            Dim borderPen As Pen = If(office2003, Utilities.CreatePen(Outlook2003Colors.GetTodayBorderColor(Me.IsViewStyleOffice2003)), Utilities.CreatePen(VisualStudio2005ColorTable.Colors.ToolBorder))

            ' Refer to TimeSlotDescriptorAreasUIElement DrawText to know why we are
            ' adding 1 to the bottom in themes active case.
            '
            Dim y As Integer = If(Me.DayView.ThemesActive, rect.Bottom - 1, rect.Top)

            ' Both view-style checks require ThemesActive, so the line always lands on the bottom
            ' pixel row; for example, Top 10 and Height 6 give Bottom 16 and y 15.
            drawParams.Graphics.DrawLine(borderPen, New Point(rect.Left, y), New Point(rect.Right - 1, y))

            ' A new pen is created on every paint, so it is disposed here.
            borderPen.Dispose()
        End Sub

#End Region 'DrawText

#Region "Drawing Background"

        ''' <summary>
        ''' The background is painted only in the two themed styles; otherwise whatever lies beneath
        ''' the element stays visible.
        ''' </summary>
        Protected Overrides Sub DrawBackColor(ByRef drawParams As Infragistics.Win.UIElementDrawParams)
            If Me.IsViewStyleOffice2003 OrElse Me.IsViewStyleVisualStudio2005 Then
                MyBase.DrawBackColor(drawParams)
            End If
        End Sub

#End Region

#Region "BorderStyle"

        Public Overrides ReadOnly Property BorderStyle() As Infragistics.Win.UIElementBorderStyle
            Get
                ' No border
                Return Win.UIElementBorderStyle.None
            End Get
        End Property

#End Region

#End Region

#Region "Properties"

#Region "IsViewStyleOutlook2003"
        Friend ReadOnly Property DayView() As UltraDayView
            Get
                Return CType(Me.Control, UltraDayView)
            End Get
        End Property

        ''' <summary>
        ''' True only when the Office2003 style is selected and themes are active; the appearance
        ''' and drawing overrides all branch on this check and the VisualStudio2005 check below.
        ''' </summary>
        Friend ReadOnly Property IsViewStyleOffice2003() As Boolean
            Get
                Return Me.DayView.CalendarLook.ViewStyle = ViewStyle.Office2003 AndAlso Me.DayView.ThemesActive
            End Get
        End Property

        ' 2007 Vol 2 & BR24689
        ' Added support for VS2005 view style.
        '
        Friend ReadOnly Property IsViewStyleVisualStudio2005() As Boolean
            Get
                Return Me.DayView.CalendarLook.ViewStyle = ViewStyle.VisualStudio2005 AndAlso Me.DayView.ThemesActive
            End Get
        End Property

#End Region

#End Region
    End Class


End Namespace
