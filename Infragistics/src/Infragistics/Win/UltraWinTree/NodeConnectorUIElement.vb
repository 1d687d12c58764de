#Region "Imports"

Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Resources
Imports System.Windows.Forms
Imports System.Windows.Forms.VisualStyles


#End Region ' Imports

Namespace Infragistics.Win.UltraWinTree
	''' <summary>
	''' Custom UIElement use to draw the node connector lines for the tree.
	''' </summary>
	Public Class NodeConnectorUIElement
		Inherits UIElement


#Region "Constructor"

		''' <summary>
		''' Constructor. Initializes a new <c>NodeConnectorUIElement</c>
		''' </summary>
		''' <param name="parent">Parent UIElement</param>
		Public Sub New(ByVal parent As UIElement)
			MyBase.New(parent)
		End Sub

#End Region

#Region "Base Class Overrides"

		''' <summary>
		''' Invoked by the the infrastructure when the element should initialize
		''' its appearance.
		''' </summary>
		Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, _
		ByRef requestedProps As AppearancePropFlags)
			' Only the border color is set, and it is always taken from the tree's
			' NodeConnectorColor regardless of requestedProps.
			appearance.BorderColor = Me.TreeControl.NodeConnectorColor
		End Sub 'InitAppearance

		''' <summary>
		''' Overrides the base DrawBackColor method to provide a null implementation so
		''' the parent's back color (the header or the cell) isn't painted over using this
		''' element's backcolor.
		''' </summary>
		''' <param name="drawParams">The draw parameters.</param>
		Protected Overrides Sub DrawBackColor(ByRef drawParams As Infragistics.Win.UIElementDrawParams)
		End Sub

		''' <summary>
		''' Overrides the method with an empty implementation so the parent element's background image 
		''' (from a style or appearance) don't bleed into the rect covered by this element.
		''' </summary>
		''' <param name="drawParams"></param>
		Protected Overrides Sub DrawImageBackground(ByRef drawParams As UIElementDrawParams)
		End Sub

		''' <summary>
		''' Draws the node connector line.
		''' </summary>
		''' <param name="drawParams">Parameters used to paint the element.</param>
		Protected Overrides Sub DrawForeground(ByRef drawParams As UIElementDrawParams)
			' Skips drawing when the element lies outside the area being repainted.
			If Not drawParams.InvalidRect.IntersectsWith(Me.rectValue) Then
				Return
			End If

			Dim lineRect As Rectangle = Me.rectValue

			' The line is one pixel wide at the horizontal center. Example: Left 10 and Right 29
			' give X 19. The extra pixel of height carries the line one pixel past the element's
			' bottom edge.
			lineRect.X = (lineRect.Left + lineRect.Right) \ 2
			lineRect.Width = 1
			lineRect.Height += 1

			Dim drawBorders As Border3DSide = Border3DSide.Left
			Dim connectorBorderStyle As UIElementBorderStyle = Me.TreeControl.NodeConnectorBorderStyle

			Select Case connectorBorderStyle
				Case UIElementBorderStyle.Dotted, UIElementBorderStyle.Dashed
					' Rounding Y down and Height down to even numbers keeps the dot or dash
					' pattern aligned between separately drawn connector elements. Negative odd
					' values are left unchanged, because Mod returns a negative result.
					If lineRect.Y Mod 2 > 0 Then
						lineRect.Y -= 1
					End If
					If lineRect.Height Mod 2 > 0 Then
						lineRect.Height -= 1
					End If

					Exit Select
				Case UIElementBorderStyle.InsetSoft
					' The soft 3D styles draw a two-pixel line with left and right borders.
					' RaisedSoft also shifts it one pixel to the left.
					lineRect.Width += 1

					drawBorders = drawBorders Or Border3DSide.Right

					Exit Select
				Case UIElementBorderStyle.RaisedSoft
					lineRect.X -= 1
					lineRect.Width += 1

					drawBorders = drawBorders Or Border3DSide.Right

					Exit Select
			End Select

			drawParams.DrawBorders( _
				connectorBorderStyle, _
				drawBorders, _
				drawParams.AppearanceData.BorderColor, _
				lineRect, _
				drawParams.InvalidRect)
		End Sub
		#End Region ' Base Method Overrides

		#Region "Properties"

		''' <summary>
		''' Returns the UltraTree control to which the element belongs
		''' </summary>
		Public ReadOnly Property TreeControl() As UltraTree
			Get
				Return CType(Me.GetContext(GetType(UltraTree)), UltraTree)
			End Get
		End Property

#End Region ' Properties

	End Class 'NodeConnectorUIElement
End Namespace 'Infragistics.Win.UltraWinTree
