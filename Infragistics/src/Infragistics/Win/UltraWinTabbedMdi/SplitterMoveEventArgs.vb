Imports System.Drawing
Imports System.Windows.Forms

Namespace Infragistics.Win.UltraWinTabbedMdi
	''' <summary>
	''' The event arguments when the splitter is about to move.
	''' </summary>
	Public Class SplitterMoveEventArgs
		Inherits EventArgs

		' We'll just expose the state as public properties so the developer can change them.

		#Region "Private Members"
		
		''' <summary>
		''' Handlers may replace SplitRectangle and DragCursor; the two mouse positions are set only
		''' by the constructor.
		''' </summary>
		Private splitterRect As Rectangle = Rectangle.Empty
		Private dragCursorValue As Cursor = Nothing

		Private mousePositionValue As Point = Point.Empty
		Private originalMousePositionValue As Point = Point.Empty

		#End Region

		#Region "Constructor"

		''' <summary>
		''' Constructs the splitter move event arguments.
		''' </summary>
		''' <param name="splitterRect">The splitter rectangle.</param>
		''' <param name="mousePosition">The current mouse position.</param>
		''' <param name="originalMousePosition">The mouse position when the splitter drag was started.</param>
		''' <remarks>
		''' These event args indicate that the splitter has been clicked and is about to be dragged. It provides the developer the option
		''' of specifying the <see cref="SplitRectangle">split rectangle</see> and/or <see cref="DragCursor">cursor</see>
		''' </remarks>
		''' <seealso cref="SplitRectangle"/>
		''' <seealso cref="DragCursor"/>
		''' <seealso cref="UltraTabbedMdiManager.BeforeSplitterDrag"/>
		Public Sub New(ByVal splitterRect As Rectangle, ByVal mousePosition As Point, ByVal originalMousePosition As Point)
			' Values are stored as given with no checks; an empty rectangle is kept as is.
			Me.splitterRect = splitterRect
			Me.mousePositionValue = mousePosition
			Me.originalMousePositionValue = originalMousePosition

			Return
		End Sub

		#End Region ' Constructor

		#Region "Public Properties"

        ''' <summary>
        ''' Returns or sets the current rectangle being resized while dragging.
        ''' </summary>
        ''' <remarks>
        ''' This rectangle should be in the immediate parent's coordinates. The rectangle height or widh can be zero. 
        ''' Zero height or width would be treated as horizontal or vertical dragging respectively.
        ''' </remarks>
        ''' <seealso cref="UltraTabbedMdiManager.BeforeSplitterDrag"/>
		Public Property SplitRectangle() As Rectangle
			Get
				' Returns whatever was last assigned, so a handler's change is seen by anything
				' that reads these args after the event.
				Return Me.splitterRect
			End Get
			Set(ByVal value As Rectangle)
				Me.splitterRect = value
			End Set
		End Property

        ''' <summary>
		''' Returns or sets the cursor to display while dragging.
        ''' </summary>
        ''' <remarks>
        ''' This is especially useful in indicating whether a tab can be dropped in the current location or not. The cursor can be left as null
        ''' in which case no custom cursor will be applied.
        ''' </remarks>
        ''' <seealso cref="UltraTabbedMdiManager.BeforeSplitterDrag"/>
        Public Property DragCursor() As Cursor
            Get
                Return Me.dragCursorValue
            End Get
            Set(ByVal value As Cursor)
                Me.dragCursorValue = value
            End Set
        End Property

        ''' <summary>
		''' Returns the current mouse position.
        ''' </summary>
        Public ReadOnly Property MousePosition() As Point
            Get
                Return Me.mousePositionValue
            End Get
        End Property

        ''' <summary>
		''' Returns the mouse position when the dragging operation was initiated.
        ''' </summary>
        Public ReadOnly Property OriginalMousePosition() As Point
            Get
                Return Me.originalMousePositionValue
            End Get
        End Property

		#End Region ' Public Properties

	End Class
End Namespace
