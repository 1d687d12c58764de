Imports System.Drawing

Namespace Infragistics.Win.UltraWinTabbedMdi
	''' <summary>
	''' The event arguments when the splitter has moved.
	''' </summary>
	''' <remarks>Note: This object does have a corresponding public constructor which is why there are public states with private sets.
	''' The user should not be able to modify a state value of an initialized instance of this class.</remarks>
	Public Class SplitterDraggedEventArgs
		Inherits EventArgs

		#Region "Private Members"
		
		''' <summary>
		''' All state is fixed by the constructor and has no setters, so handlers cannot change the
		''' outcome of the drag.
		''' </summary>
		Private mousePositionValue As Point = Point.Empty
		Private originalMousePositionValue As Point = Point.Empty
		Private cancelledValue As Boolean = False

		#End Region

		#Region "Constructor"

		''' <summary>
		''' Constructs the splitter dragged event arguments
		''' </summary>
		''' <param name="mousePosition">The ending mouse position</param>
		''' <param name="originalMousePosition">The original mouse position</param>
		''' <param name="cancelled">Cancelled flag</param>
		''' <remarks>The splitter dragged event argument indicates that the splitter has been dragged and the mouse was released at the
		''' current mouse position. The original mouse position indicates the starting point.</remarks>
		Public Sub New(ByVal mousePosition As Point, ByVal originalMousePosition As Point, ByVal cancelled As Boolean)
			' Positions are stored even when cancelled is True; check Cancelled before relying on
			' the ending position.
			Me.mousePositionValue = mousePosition
			Me.cancelledValue = cancelled
			Me.originalMousePositionValue = originalMousePosition

			Return
		End Sub

		#End Region ' Constructor

		#Region "Public Properties"

        ''' <summary>
		''' Indicates whether the drag operation has been cancelled.
        ''' </summary>
        Public ReadOnly Property Cancelled() As Boolean
            Get
                Return Me.cancelledValue
            End Get
        End Property

        ''' <summary>
        ''' Returns the mouse position where the dragging operation has ended.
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
