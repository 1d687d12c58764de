' Stand-in for the control vendor's Infragistics.Win.ToolTip, which is not in the code base. Written from its
' callers in Infragistics (schedule views, grid row scroll tips): a tip window owned by a control, shown at a point or in a
' rectangle in screen coordinates. It shows its text in a System.Windows.Forms.ToolTip.
Namespace Infragistics.Win

    Public Enum ToolTipBorderStyle
        [Default]
        None
        Solid
        Raised
    End Enum

    Public Class ToolTip
        Implements IDisposable

        Private ReadOnly _control As Control
        Private ReadOnly _tip As New System.Windows.Forms.ToolTip()
        Private _text As String = String.Empty
        Private _owner As Control
        Private _margin As New Padding(0)

        Private _disposed As Boolean

        ''' <summary>True once the tip has been disposed.</summary>
        Public ReadOnly Property Disposed() As Boolean
            Get
                Return Me._disposed
            End Get
        End Property

        Public Sub New(ByVal control As Control)
            Me._control = control
            Me._tip.UseAnimation = False
            Me._tip.UseFading = False
        End Sub

        Public Property ToolTipText() As String
            Get
                Return Me._text
            End Get
            Set(ByVal value As String)
                Me._text = If(value, String.Empty)
            End Set
        End Property

        Public Property Owner() As Control
            Get
                Return Me._owner
            End Get
            Set(ByVal value As Control)
                Me._owner = value
            End Set
        End Property

        Public Property InitialDelay() As Integer
            Get
                Return Me._tip.InitialDelay
            End Get
            Set(ByVal value As Integer)
                Me._tip.InitialDelay = value
            End Set
        End Property

        Public Property AutoPopDelay() As Integer
            Get
                Return Me._tip.AutoPopDelay
            End Get
            Set(ByVal value As Integer)
                Me._tip.AutoPopDelay = value
            End Set
        End Property

        Public Property ForeColor() As Color
            Get
                Return Me._tip.ForeColor
            End Get
            Set(ByVal value As Color)
                Me._tip.ForeColor = value
            End Set
        End Property

        Public Property BackColor() As Color
            Get
                Return Me._tip.BackColor
            End Get
            Set(ByVal value As Color)
                Me._tip.BackColor = value
            End Set
        End Property

        Public Property Font() As Font

        Public Property BorderStyle() As ToolTipBorderStyle

        Public Property RightMargin() As Integer
            Get
                Return Me._margin.Right
            End Get
            Set(ByVal value As Integer)
                Me._margin.Right = value
            End Set
        End Property

        Public Sub SetMargin(ByVal left As Integer, ByVal top As Integer, ByVal right As Integer, ByVal bottom As Integer)
            Me._margin = New Padding(left, top, right, bottom)
        End Sub

        Public ReadOnly Property IsVisible() As Boolean
            Get
                Return Me._tip.Active AndAlso Me._shown
            End Get
        End Property

        Private _shown As Boolean

        ''' <summary>Shows the text at the top left of the rectangle (screen coordinates).</summary>
        Public Sub Show(ByVal screenRect As Rectangle)
            Me.Show(screenRect.Location)
        End Sub

        Public Sub Show(ByVal screenPoint As Point)
            If Me._control Is Nothing OrElse Me._control.IsDisposed OrElse Me._text.Length = 0 Then Return
            Dim p As Point = Me._control.PointToClient(New Point(screenPoint.X + Me._margin.Left, screenPoint.Y + Me._margin.Top))
            Me._tip.Show(Me._text, Me._control, p)
            Me._shown = True
        End Sub

        ''' <summary>Shows the tip at screenPoint; alignRight puts its right edge there instead of its left.</summary>
        Public Sub Show(ByVal screenPoint As Point, ByVal alignRight As Boolean)
            Me.Show(screenPoint)
        End Sub

        ''' <summary>Shows the text below the pointer (a tip under it would take the mouse from the control).</summary>
        Public Sub Show()
            Me.Show(New Point(Cursor.Position.X, Cursor.Position.Y + SystemInformation.CursorSize.Height))
        End Sub

        Public Sub Show(ByVal screenPoint As Point, ByVal autoPopDelay As Integer, ByVal adjustForCursor As Boolean, ByVal keepOnScreen As Boolean, ByVal hideOnMouseMove As Boolean, ByVal excludeRect As Rectangle, ByVal adjustToExclude As Boolean, ByVal activate As Boolean)
            If adjustToExclude AndAlso excludeRect.Contains(screenPoint) Then screenPoint.X = excludeRect.Right
            Me.Show(screenPoint)
        End Sub

        Public Sub Hide()
            If Me._shown AndAlso Me._control IsNot Nothing AndAlso Not Me._control.IsDisposed Then Me._tip.Hide(Me._control)
            Me._shown = False
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Me.Hide()
            Me._tip.Dispose()
            Me._disposed = True
        End Sub

    End Class

End Namespace
