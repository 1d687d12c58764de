' A scroll bar element that is tied to one RowScrollRegion. It is built with a parent and scroll
' info, and then Initialize stores the region, makes it the PrimaryContext and resets the bar with
' the given scroll info.
Imports System.Windows.Forms
Imports Infragistics.Win.UltraWinScrollBar

Namespace Infragistics.Win.UltraWinGrid
	''' <summary>
	''' Scrollbar element that belongs to a row scroll region.
	''' </summary>
	Public Class RowScrollbarUIElement
		Inherits Infragistics.Win.UltraWinScrollBar.ScrollBarUIElement

		Private scrollRegion As RowScrollRegion

		Friend Overloads Sub Initialize(ByVal rowScrollRegion As RowScrollRegion, ByVal scrollInfo As ScrollBarInfo)
			Me.scrollRegion = rowScrollRegion
			Me.PrimaryContext = rowScrollRegion
			Me.Reset(scrollInfo)
		End Sub

		Friend Sub New(ByVal parent As UIElement, ByVal scrollInfo As ScrollBarInfo)
			MyBase.New(parent, scrollInfo)
		End Sub

		''' <summary>
		''' Returns Nothing until Initialize has run.
		''' </summary>
		Public ReadOnly Property RowScrollRegion() As RowScrollRegion
			Get
				Return Me.scrollRegion
			End Get
		End Property
	End Class
End Namespace
