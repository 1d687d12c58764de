' Draws a small 20 by 8 pixel indicator bitmap: a filled, outlined box with a filled triangle
' pointing down or up and three dots beside it. Each of the three public overloads picks a
' background brush, a foreground brush and a foreground pen, then passes them to the one private
' drawing routine. The overloads take colors from an appearance's explicitly set values, from
' explicit colors, or from shared defaults. Brushes and pens made for a single call are disposed
' after drawing, but the shared default objects are never disposed. Images in the default colors
' are drawn once per direction and cached, so every caller asking for that direction gets the same
' Image instance.
Option Strict On

Imports System
Imports System.Drawing
Imports System.Drawing.Drawing2D

Namespace Infragistics.Win.UltraWinSchedule

Friend Class MoreActivityIndicator

#Region "Member Variables"

    ''' <summary>
    ''' Cached default-colored images, Nothing until the Boolean-only overload first requests that
    ''' direction; callers share these instances, so disposing one affects all of them.
    ''' </summary>
    Private Shared DefaultUpIndicatorImage As Image = Nothing
    Private Shared DefaultDownIndicatorImage As Image = Nothing
    ''' <summary>
    ''' Shared stock objects used as fallbacks; the overloads compare against them by reference to
    ''' avoid disposing them.
    ''' </summary>
    Private Shared DefaultBackColorBrush As Brush = Brushes.LightYellow
    Private Shared DefaultForeColorBrush As Brush = Brushes.Black
    Private Shared DefaultForeColorPen As Pen = Pens.Black

#End Region  'Member Variables

#Region "Methods"

#Region "Static Methods"

#Region "GetMoreActivityIndicator"

    Public Shared Function GetMoreActivityIndicator(ByVal appearance As AppearanceData, ByVal down As Boolean) As Image
        Dim backColorBrush As Brush
        Dim foreColorPen As Pen
        Dim foreColorBrush As Brush

        ' -----------------------------------------------------------------------------
        If appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) Then

            ' An unset BackColor falls back to the shared default brush, which must never be
            ' disposed here.
            backColorBrush = Utilities.CreateSolidBrush(appearance.BackColor)
        Else
            backColorBrush = DefaultBackColorBrush
        End If

        ' -----------------------------------------------------------------------------
        If appearance.HasPropertyBeenSet(AppearancePropFlags.ForeColor) Then

            foreColorBrush = Utilities.CreateSolidBrush(appearance.ForeColor)
            foreColorPen = Utilities.CreatePen(appearance.ForeColor)
        Else
            foreColorBrush = DefaultForeColorBrush
            foreColorPen = DefaultForeColorPen
        End If

        Dim indicatorImage As Image = MoreActivityIndicator.GetMoreItemsImage(backColorBrush, foreColorBrush, foreColorPen, down)

        ' -----------------------------------------------------------------------------
        If Not backColorBrush.Equals(DefaultBackColorBrush) Then

            ' Brush does not override Equals, so this is a reference check: only a brush created
            ' in this call is disposed, and the shared default survives.
            backColorBrush.Dispose()
        End If

        ' -----------------------------------------------------------------------------
        If Not foreColorBrush.Equals(DefaultForeColorBrush) Then

            foreColorBrush.Dispose()
        End If

        ' -----------------------------------------------------------------------------
        If Not foreColorPen.Equals(DefaultForeColorPen) Then

            foreColorPen.Dispose()
        End If

        Return indicatorImage
    End Function

    ''' <summary>
    ''' Always creates its own brushes and pen, so it disposes all three unconditionally after
    ''' drawing.
    ''' </summary>
    Public Shared Function GetMoreActivityIndicator(ByVal forecolor As Color, ByVal backcolor As Color, ByVal down As Boolean) As Image
        Dim backColorBrush As Brush = Utilities.CreateSolidBrush(backcolor)
        Dim foreColorBrush As Brush = Utilities.CreateSolidBrush(forecolor)
        Dim foreColorPen As Pen = Utilities.CreatePen(forecolor)

        Dim indicatorImage As Image = MoreActivityIndicator.GetMoreItemsImage(backColorBrush, foreColorBrush, foreColorPen, down)

        ' -----------------------------------------------------------------------------
        backColorBrush.Dispose()
        foreColorBrush.Dispose()
        foreColorPen.Dispose()

        Return indicatorImage
    End Function

    Public Shared Function GetMoreActivityIndicator(ByVal down As Boolean) As Image
        Dim indicatorImage As Image = Nothing

        ' -----------------------------------------------------------------------------
        If down Then

            If DefaultDownIndicatorImage Is Nothing Then

                ' Drawn only on the first request for this direction; later calls reuse the cached
                ' bitmap.
                DefaultDownIndicatorImage = MoreActivityIndicator.GetMoreItemsImage(DefaultBackColorBrush, DefaultForeColorBrush, DefaultForeColorPen, down)
            End If

            indicatorImage = DefaultDownIndicatorImage
        Else
            If DefaultUpIndicatorImage Is Nothing Then

                DefaultUpIndicatorImage = MoreActivityIndicator.GetMoreItemsImage(DefaultBackColorBrush, DefaultForeColorBrush, DefaultForeColorPen, down)
            End If

            indicatorImage = DefaultUpIndicatorImage
        End If

        Return indicatorImage
    End Function

    Private Shared Function GetMoreItemsImage(ByVal backColorBrush As Brush, ByVal foreColorBrush As Brush, ByVal foreColorPen As Pen, ByVal down As Boolean) As Image
        Dim moreIndicatorRect As Rectangle = New Rectangle(0, 0, 20, 8)
        Dim moreIndicatorImage As New Bitmap(moreIndicatorRect.Width, moreIndicatorRect.Height)

        Dim imageGraphics As Graphics = Graphics.FromImage(moreIndicatorImage)

        imageGraphics.FillRectangle(backColorBrush, moreIndicatorRect)
        ' A pen-drawn rectangle covers width plus one pixels, so 19 by 7 puts the border exactly
        ' on the last column (19) and last row (7) of the 20 by 8 bitmap.
        imageGraphics.DrawRectangle(foreColorPen, 0, 0, 19, 7)

        'Draw an arrow indicator to signify the button's state (up/down)
        Dim y As Int32 = 0
        Dim trianglePts() As Point
        If down Then
            ' A 1 by 1 rectangle drawn with a pen covers 2 by 2 pixels, so dots at y = 2 fill rows
            ' 2 and 3, beside the down triangle's flat top edge at row 2. For up, y = 4 fills rows
            ' 4 and 5, matching the flat bottom edge at row 5.
            y = 2
            trianglePts = New Point() {New Point(2, 2), New Point(8, 2), New Point(5, 5)}
        Else
            y = 4
            trianglePts = New Point() {New Point(2, 5), New Point(8, 5), New Point(5, 2)}
        End If

        ' The fill is followed by an outline with the same points, so the triangle's edge pixels
        ' are also drawn.
        imageGraphics.FillPolygon(foreColorBrush, trianglePts)
        imageGraphics.DrawPolygon(foreColorPen, trianglePts)

        'Draw three dots
        imageGraphics.DrawRectangle(foreColorPen, 10, y, 1, 1)
        imageGraphics.DrawRectangle(foreColorPen, 13, y, 1, 1)
        imageGraphics.DrawRectangle(foreColorPen, 16, y, 1, 1)

        ' Only the Graphics object is released; the bitmap is returned to the caller, who owns it
        ' unless it is one of the cached defaults.
        imageGraphics.Dispose()

        Return moreIndicatorImage
    End Function

#End Region  'GetMoreActivityIndicator

#End Region  'Static Methods

#End Region  'Methods

End Class  ' MoreActivityIndicator

End Namespace
