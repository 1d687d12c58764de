' Paints the grip of an UltraToolbar in the style resolved from the toolbar's settings, and shows
' a move cursor over it when the toolbar may be dragged. The element keeps the toolbar and dock
' area it was built with. The toolbar supplies the manager, the orientation and the style, while
' the dock area only serves as a check in IsVertical. InitializeElement can later swap the toolbar
' so the element is reused. DrawForeground picks one of three private routines, each laying out
' its marks from RectInsideBorders.
Imports System.Drawing
Imports System.Windows.Forms

Namespace Infragistics.Win.UltraWinToolbars


    Public Class GrabHandleUIElement
        Inherits UIElement

        #Region "Member Variables"

        ''' <summary>
        ''' Set only by the constructor; when it is Nothing, IsVertical reports False.
        ''' </summary>
        Private dockArea As UltraToolbarsDockArea = Nothing
        ''' <summary>
        ''' Must be non-Nothing before the element is drawn or its cursor is read, since
        ''' ToolbarsManager reads through it directly.
        ''' </summary>
        Private toolbarValue As UltraToolbar = Nothing

        #End Region ' Member Variables

        #Region "Constructor"

        Friend Sub New(ByVal parent As UIElement, ByVal toolbar As UltraToolbar, ByVal ultraToolbarsDockArea As UltraToolbarsDockArea)
            MyBase.New(parent)
            Me.toolbarValue = toolbar

            Me.dockArea = ultraToolbarsDockArea
        End Sub

        #End Region ' Constructor

        #Region "Properties"

        #Region "BorderStyle"

        Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
            Get
                Return UIElementBorderStyle.None
            End Get
        End Property

        #End Region ' BorderStyle

        #Region "Cursor"

        Public Overrides ReadOnly Property Cursor() As System.Windows.Forms.Cursor
            Get
                ' The default cursor is kept when toolbars are locked, when the toolbar cannot be
                ' dragged or is inherited, or when the manager is disabled outside design mode. A
                ' disabled manager still shows SizeAll at design time.
                If Me.ToolbarsManager.LockToolbars OrElse Not Me.Toolbar.CanBeDragged OrElse Me.Toolbar.Inherited OrElse (Not Me.ToolbarsManager.Enabled AndAlso Not Me.ToolbarsManager.IsDesignMode) Then
                    Return MyBase.Cursor
                Else
                    Return Cursors.SizeAll
                End If
            End Get
        End Property

        #End Region 'Cursor 

        #End Region ' Properties

        #Region "Methods"

        #Region "Protected"

        #Region "DrawForeground"

        ''' <summary>
        ''' The three checks are independent, but the resolved style holds one value, so at most one
        ''' routine draws. Any other style leaves the grip blank.
        ''' </summary>
        Protected Overrides Sub DrawForeground(ByRef drawParams As UIElementDrawParams)
            ' Draw the grab handle in the resolved style.
            '
            If Me.Toolbar.SettingsResolved.GrabHandleStyleResolved = GrabHandleStyle.OfficeXP Then
                Me.DrawGrabHandleStyleOfficeXP(drawParams)
            End If

            If Me.Toolbar.SettingsResolved.GrabHandleStyleResolved = GrabHandleStyle.Office2000 Then
                Me.DrawGrabHandleStyleOffice2000(drawParams)
            End If

            If Me.Toolbar.SettingsResolved.GrabHandleStyleResolved = GrabHandleStyle.Office2003 Then
                Me.DrawGrabHandleStyleOffice2003(drawParams)
            End If
        End Sub

        #End Region ' DrawForeground

        #Region "DrawImageBackground (base class overrides)"

        ''' <summary>
        ''' Left empty so that no appearance image is painted behind the grip marks.
        ''' </summary>
        Protected Overrides Sub DrawImageBackground(ByRef drawParams As UIElementDrawParams)
        End Sub

        #End Region ' DrawImageBackground (base class overrides)

        #Region "InitAppearance (base class override)"

        ''' <summary>
        ''' Each flag is cleared right after its value is set, which marks the transparent back
        ''' color and the ControlDark fore color as already supplied by this element.
        ''' </summary>
        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            ' initialize transparent backcolor and forecolor
            appearance.BackColor = Color.Transparent
            requestedProps = requestedProps And Not AppearancePropFlags.BackColor
            appearance.ForeColor = SystemColors.ControlDark
            requestedProps = requestedProps And Not AppearancePropFlags.ForeColor
        End Sub

        #End Region ' InitAppearance

        #End Region ' Protected

        #Region "Public"

        Public ReadOnly Property Toolbar() As UltraToolbar
            Get
                Return Me.toolbarValue
            End Get
        End Property

        Public ReadOnly Property ToolbarsManager() As UltraToolbarsManager
            Get
                Return Me.toolbarValue.ToolbarsManager
            End Get
        End Property

        #End Region ' Public

        #Region "Private/Friend"

        ' This property is used to draw the grip handle. Use the IsVertical property
        ' on the toolbar to find out the orientation.
        ' 
        Private ReadOnly Property IsVertical() As Boolean
            Get
                ' Without a toolbar or a dock area this yields False, which selects the drawing
                ' branches that stack marks downward.
                If Me.toolbarValue Is Nothing OrElse Me.dockArea Is Nothing Then
                    Return False
                End If
                Return Me.toolbarValue.IsVertical
            End Get
        End Property

        #Region "InitializeElement"

        ''' <summary>
        ''' Rebinds the element to another toolbar for reuse; the dock area from construction is
        ''' kept.
        ''' </summary>
        Friend Sub InitializeElement(ByVal toolbar As UltraToolbar)
            Me.toolbarValue = toolbar
        End Sub

        #End Region ' InitializeElement

        #Region "DrawGrabHandleStyleOfficeXP"

        ''' <summary>
        ''' Draws three-pixel lines two pixels apart, across the grip when it is vertical and
        ''' stacked downward otherwise.
        ''' </summary>
        Private Sub DrawGrabHandleStyleOfficeXP(ByVal drawParams As UIElementDrawParams)
            Dim rect As Rectangle = Me.RectInsideBorders

            Dim linePen As Pen = drawParams.GetPen(DrawCache.PenType.ControlDark, SystemColors.ControlDark)
            Dim x As Integer = rect.X
            Dim y As Integer = rect.Y
            If Me.IsVertical Then
                x += 3
                Do
                    ' fill the current cell
                    '
                    drawParams.Graphics.DrawLine(linePen, New Point(x, y), New Point(x, y + 2))
                    x += 2

                    ' stop if we have reached the end
                    '
                Loop While x <= rect.Right - 5
            Else
                ' Worked example with RectInsideBorders at Y=0 and Bottom=20: y runs 3, 5, ..., 15
                ' and stops once it passes Bottom-5=15, giving seven lines. Do...Loop While always
                ' draws the first line, even in a rectangle too small for it.
                y += 3
                Do
                    ' fill the current cell
                    '
                    drawParams.Graphics.DrawLine(linePen, New Point(x, y), New Point(x + 2, y))
                    y += 2

                    ' stop if we have reached the end
                    '
                Loop While y <= rect.Bottom - 5
            End If
        End Sub

        #End Region ' DrawGrabHandleStyleOfficeXP

        #Region "DrawGrabHandleStyleOffice2000"

        ''' <summary>
        ''' Draws a raised one-pixel bevel, with light left and top edges and dark right and bottom
        ''' edges. Right-1 and Bottom-1 are used because a Rectangle's Right and Bottom lie just
        ''' outside it.
        ''' </summary>
        Private Sub DrawGrabHandleStyleOffice2000(ByVal drawParams As UIElementDrawParams)
            Dim darkPen As Pen = drawParams.GetPen(DrawCache.PenType.ControlDark, SystemColors.ControlDark)
            Dim lightPen As Pen = drawParams.GetPen(DrawCache.PenType.ControlLightLight, SystemColors.ControlLightLight)

            Dim rect As Rectangle = Me.RectInsideBorders

            drawParams.Graphics.DrawLine(lightPen, New Point(rect.Left, rect.Bottom - 1), New Point(rect.Left, rect.Top))
            drawParams.Graphics.DrawLine(lightPen, New Point(rect.Left, rect.Top), New Point(rect.Right - 1, rect.Top))

            drawParams.Graphics.DrawLine(darkPen, New Point(rect.Right - 1, rect.Top), New Point(rect.Right - 1, rect.Bottom - 1))
            drawParams.Graphics.DrawLine(darkPen, New Point(rect.Right - 1, rect.Bottom - 1), New Point(rect.Left, rect.Bottom - 1))
        End Sub

        #End Region ' DrawGrabHandleStyleOffice2000 

        #Region "DrawGrabHandleStyleOffice2003 (Friend)"

        Private Sub DrawGrabHandleStyleOffice2003(ByVal drawParams As UIElementDrawParams)
            Dim rect As Rectangle = Me.RectInsideBorders

            ' The dark square color comes from the manager's MSColors when present, otherwise from
            ' the Office2003ColorTable default. The brush is created on each call and disposed at
            ' the end, unlike the shared Brushes.White.
            Dim darkSquareBrush As Brush = If( _
                Me.ToolbarsManager.MSColors IsNot Nothing, _
                Utilities.CreateSolidBrush(Me.ToolbarsManager.MSColors.GrabHandleDarkSquare), _
                Utilities.CreateSolidBrush(Office2003ColorTable.Colors.GrabHandleDarkSquare) _
            )

            Dim lightSquareBrush As Brush = Brushes.White

            Dim x As Integer = rect.X
            Dim y As Integer = rect.Y
            Dim sizeX As Integer = 2
            Dim sizeY As Integer = 2
            If Me.IsVertical Then
                x += 4
                Do
                    ' The white square is drawn first, one pixel down and to the right, so the
                    ' dark square covers most of it and leaves a highlight along its lower right.
                    drawParams.Graphics.FillRectangle(lightSquareBrush, x + 1, y + 1, sizeX, sizeY)
                    drawParams.Graphics.FillRectangle(darkSquareBrush, x, y, sizeX, sizeY)
                    x += 4
                Loop While x <= rect.Right - 5
            Else
                ' Squares step four pixels. With Y=0 and Bottom=20 they sit at y=4, 8 and 12,
                ' because 16 exceeds Bottom-5.
                y += 4
                Do
                    drawParams.Graphics.FillRectangle(lightSquareBrush, x + 1, y + 1, sizeX, sizeY)
                    drawParams.Graphics.FillRectangle(darkSquareBrush, x, y, sizeX, sizeY)
                    y += 4
                Loop While y <= rect.Bottom - 5
            End If

            darkSquareBrush.Dispose()
        End Sub

        #End Region ' DrawGrabHandleStyleOffice2003 (Friend)

        #End Region ' Private/Friend

        #End Region ' Methods

    End Class ' GrabHandleUIElement
End Namespace
