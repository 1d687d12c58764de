' Abstract base for day view column headers that keeps three flags: group header, first visible
' and last visible. The flags are set by the constructor, or by Initialize when a layout pass
' reuses an existing element. BorderSides and DrawBorders read them to decide which edges a header
' shows and how they are painted. Group headers and flat mode use the base border drawing. All
' other headers draw their left and right edges by hand.
Imports Infragistics.Win
Imports System.Drawing

Imports System.Windows.Forms


Namespace Infragistics.Win.UltraWinSchedule.DayView

    ''' <summary>
    ''' Represents the ui element header for a day.
    ''' </summary>
    Public MustInherit Class GroupColumnHeaderUIElementBase
        Inherits UIElement

#Region "Private Members"

        ''' <summary>
        ''' These flags are written only by the constructor and Initialize. BorderSides and
        ''' DrawBorders read them, and the read-only properties expose them.
        ''' </summary>
        Private isFirstVisibleHeader_ As Boolean
        Private isLastVisibleHeader_ As Boolean

        Private isGroupHeader_ As Boolean

#End Region 'Private Members

#Region "Constructor"

        Public Sub New(ByVal parent As UIElement, ByVal isGroupHeader As Boolean, ByVal isFirstVisibleHeader As Boolean, ByVal isLastVisibleHeader As Boolean)
            MyBase.New(parent)
            Me.isFirstVisibleHeader_ = isFirstVisibleHeader
            Me.isLastVisibleHeader_ = isLastVisibleHeader
            Me.isGroupHeader_ = isGroupHeader
        End Sub

#End Region 'Constructor

#Region "Base Class Overrides"

        ''' <summary>
        ''' Example: outside flat mode, a header that is neither a group header nor last visible
        ''' returns Left Or Right. In flat mode, a first visible header that is not a group header
        ''' returns no sides at all.
        ''' </summary>
        Public Overrides ReadOnly Property BorderSides() As System.Windows.Forms.Border3DSide
            Get
                Dim sides As System.Windows.Forms.Border3DSide = 0
                Dim view As UltraDayView = Me.DayView

                ' A group header gets a top edge only outside flat mode, and a bottom edge only
                ' when the view resolves owner headers as shown.
                If Me.isGroupHeader_ Then
                    If Not view.FlatMode Then
                        sides = sides Or Border3DSide.Top
                    End If
                    If view.ShowOwnerHeaderResolved Then
                        sides = sides Or Border3DSide.Bottom
                    End If
                End If

                ' If in flat mode only draw left border unless
                ' this header is the first one visiable in the day
                ' Otherwise draw a left and right line
                If view.FlatMode Then

                    If Not (Me.isFirstVisibleHeader_) Then
                        sides = sides Or Border3DSide.Left
                    End If
                Else
                    ' Outside flat mode every header gets a left edge, and only the last visible
                    ' one omits its right edge.
                    sides = sides Or Border3DSide.Left
                    If Not (Me.isLastVisibleHeader_) Then
                        sides = sides Or Border3DSide.Right
                    End If
                End If

                Return sides
            End Get
        End Property

        Public Overrides ReadOnly Property BorderStyle() As Infragistics.Win.UIElementBorderStyle
            Get
                Dim schedule As UltraDayView = Me.DayView

                If schedule.FlatMode Then
                    Return UIElementBorderStyle.Solid
                End If

                Return UIElementBorderStyle.RaisedSoft
            End Get
        End Property

        ''' <summary>
        ''' The hand-drawn path paints the left edge in ControlLightLight and the right edge in
        ''' ControlDark. Both lines are inset two pixels from the top and bottom.
        ''' </summary>
        Protected Overrides Sub DrawBorders(ByRef drawParams As Infragistics.Win.UIElementDrawParams)

            ' if we are printing draw borders like in flat mode
            Dim schedule As UltraDayView = Me.DayView

            If Me.isGroupHeader_ OrElse schedule.FlatMode Then
                MyBase.DrawBorders(drawParams)
                Return
            End If

            Dim borderRectangle As Rectangle = Me.Rect
            Dim sides As System.Windows.Forms.Border3DSide = Me.BorderSides

            If (sides And Border3DSide.Left) = Border3DSide.Left Then
                Dim linePen As Pen = drawParams.GetPen(DrawCache.PenType.ControlLightLight, SystemColors.ControlLightLight)
                drawParams.Graphics.DrawLine(linePen, New Point(borderRectangle.Left, borderRectangle.Top + 2), New Point(borderRectangle.Left, borderRectangle.Bottom - 2))
            End If

            If (sides And Border3DSide.Right) = Border3DSide.Right Then
                ' Right - 1 keeps the line on the last pixel inside the element, because
                ' Rectangle.Right is exclusive.
                Dim linePen As Pen = drawParams.GetPen(DrawCache.PenType.ControlDark, SystemColors.ControlDark)
                drawParams.Graphics.DrawLine(linePen, New Point(borderRectangle.Right - 1, borderRectangle.Top + 2), New Point(borderRectangle.Right - 1, borderRectangle.Bottom - 2))
            End If

        End Sub

#End Region 'Base Class Overrides

#Region "Methods"

        ''' <summary>
        ''' note: always call this if reusing existing objects rather than
        ''' a new object
        ''' </summary>
        Protected Friend Sub Initialize(ByVal isGroupHeader As Boolean, ByVal isFirstVisibleHeader As Boolean, ByVal isLastVisibleHeader As Boolean)
            Me.isFirstVisibleHeader_ = isFirstVisibleHeader
            Me.isLastVisibleHeader_ = isLastVisibleHeader
            Me.isGroupHeader_ = isGroupHeader
        End Sub

#End Region 'Methods


#Region "Properties"

        Public ReadOnly Property IsFirstVisibleHeader() As Boolean
            Get
                Return Me.isFirstVisibleHeader_
            End Get
        End Property ' IsFirstVisibleHeader

        Public ReadOnly Property IsGroupHeader() As Boolean
            Get
                Return Me.isGroupHeader_
            End Get
        End Property ' IsGroupHeader

        Public ReadOnly Property IsLastVisibleHeader() As Boolean
            Get
                Return Me.isLastVisibleHeader_
            End Get
        End Property ' IsLastVisibleHeader

        ''' <summary>
        ''' DirectCast throws InvalidCastException if the owning control is not an UltraDayView.
        ''' </summary>
        Friend ReadOnly Property DayView() As UltraDayView
            Get
                Return DirectCast(Me.Control, UltraDayView)
            End Get
        End Property

#End Region 'Properties

    End Class
End Namespace
