' Draws the close button on a floating toolbar caption and shows its tooltip. Initialize must be
' called with the toolbars manager before drawing, since style, colors, image and tooltip text are
' all read from it. In XP, 2003 and VS2005 styles the button is flat and borderless and
' highlighted on hover and press; otherwise it is a raised 3D button on the control color. The
' image is centered and its magenta pixels repainted in the resolved fore color. Hover switches
' the manager to immediate tooltips and shows the tooltip, later moves show it if it is not yet
' shown, and mouse down or leave hide it.
Imports System
Imports System.ComponentModel
Imports System.Drawing
Imports Infragistics.Win.Utilities

Namespace Infragistics.Win.UltraWinToolbars

    ''' <summary>
    ''' FloatingToolbarCloseButtonUIElement class
    ''' </summary>
    Public Class FloatingToolbarCloseButtonUIElement
        Inherits ButtonUIElement

#Region "Private variables"

		''' <summary>
		''' Set by Initialize; Nothing until then, and every drawing and tooltip member reads it.
		''' </summary>
		Private manager As UltraToolbarsManager

        ' Tooltips
        ' 
        Private toolTipDisplayed As Boolean = False

#End Region ' Private variables

		Friend Sub New(ByVal parent As UIElement)
			MyBase.New(parent)
		End Sub

#Region "Base Class Overrides"

        ' Stores the toolbars manager used by this element
		Protected Friend Sub Initialize(ByVal manager As UltraToolbarsManager)
            Me.manager = manager
        End Sub

		Public Overrides ReadOnly Property ButtonStyle() As Infragistics.Win.UIElementButtonStyle
			Get

				Dim mgr As UltraToolbarsManager = Me.manager

				' Flat styles get a borderless button that shows only its highlight; other styles
				' get a raised 3D button.
				If mgr.IsXpOr2003OrVS2005Style Then
					Return UIElementButtonStyle.FlatBorderless
				End If

				Return UIElementButtonStyle.Button3D
			End Get
		End Property

		Protected Overrides Sub DrawImage(ByRef drawParams As UIElementDrawParams)

			' With no bitmap from the manager nothing is drawn.
			Dim closeImage As Image = Me.manager.FloatingToolbarCloseButtonBitmap

			If Not closeImage Is Nothing Then
				Dim imageRect As Rectangle = Me.RectInsideButtonBorders

				Dim mgr As UltraToolbarsManager = Me.manager

				' Flat styles shift the image one pixel right and down; the 3D style shifts it one
				' left, and back by (1,1) while pressed so the image looks pushed in.
				If (mgr.IsXpOr2003OrVS2005Style) Then
					imageRect.Offset(1, 1)
				Else
					imageRect.Offset(-1, 0)
					If (Me.ButtonState And UIElementButtonState.MouseDownAndOver) = UIElementButtonState.MouseDownAndOver Then
						imageRect.Offset(1, 1)
					End If
				End If

                Using attr As System.Drawing.Imaging.ImageAttributes = New System.Drawing.Imaging.ImageAttributes()

                ' Map all pink pixels to the foreground color.
                '
                Dim foreColor As Color = drawParams.AppearanceData.ForeColor

                ' Magenta pixels in the bitmap are remapped to the fore color; when the fore color
                ' is magenta no remap is needed.
                If Not foreColor = Color.Magenta Then
                    Dim remapTable() As System.Drawing.Imaging.ColorMap = New System.Drawing.Imaging.ColorMap(0) {}
                    remapTable(0) = New System.Drawing.Imaging.ColorMap()
                    remapTable(0).NewColor = foreColor
                    remapTable(0).OldColor = Color.Magenta
                    attr.SetRemapTable(remapTable)
                End If

                Dim srcRect As Rectangle = New Rectangle(New Point(0, 0), closeImage.Size)
                Dim destRect As Rectangle = srcRect

                ' Centers the image: a 10x10 image in a 16x16 area is offset (3,3) from the area's
                ' top-left corner.
                destRect.Offset(imageRect.Left + ((imageRect.Width - closeImage.Width) \ 2), imageRect.Top + ((imageRect.Height - closeImage.Height) \ 2))

                drawParams.DrawImage(closeImage, destRect, srcRect, attr)
                End Using
            End If
        End Sub

		Protected Overrides Function DrawTheme(ByRef drawParams As UIElementDrawParams) As Boolean
			' Reports that no theme drawing took place, so the button is drawn by the non-themed
			' path.
			Return False
		End Function

        Protected Overrides Sub InitAppearance(ByRef appearance As Infragistics.Win.AppearanceData, ByRef requestedProps As Infragistics.Win.AppearancePropFlags)

            If CBool(requestedProps And AppearancePropFlags.BackColor) AndAlso Not appearance.HasPropertyBeenSet(Infragistics.Win.AppearancePropFlags.BackColor) Then
                Dim mgr As UltraToolbarsManager = Me.manager

                If (mgr.IsXpOr2003OrVS2005Style) Then

                    ' When every bit of MouseDownAndOver is set the pressed highlight is used;
                    ' when only some are, the hover highlight is used; with none set the back
                    ' color is left to other resolution.
                    If (Me.ButtonState And UIElementButtonState.MouseDownAndOver) = UIElementButtonState.MouseDownAndOver Then
                        If Me.manager.Style = ToolbarStyle.OfficeXP Then
                            appearance.BackColor = Infragistics.Shared.XPItemColor.HighlightMouseDown
                        Else
                            appearance.BackColor = ToolbarsManager.MSColors.AddRemoveHighlight
                        End If

                        requestedProps = requestedProps And Not AppearancePropFlags.BackColor
                    ElseIf (Me.ButtonState And UIElementButtonState.MouseDownAndOver) <> 0 Then

                        ' Highlight the close button in a floating toolbar while moused-over
                        If Me.manager.Style = ToolbarStyle.OfficeXP Then
                            appearance.BackColor = Infragistics.Shared.XPItemColor.HighlightMouseOver
                        Else
                            appearance.BackColor = ToolbarsManager.MSColors.HighlightQuickCustomizeFloating
                        End If

                        requestedProps = requestedProps And Not AppearancePropFlags.BackColor
                    End If
                Else
                    ' Non-flat styles take the control color in every button state.
                    appearance.BackColor = SystemColors.Control

                    requestedProps = requestedProps And Not AppearancePropFlags.BackColor
                End If
            End If

			Dim mgr2 As UltraToolbarsManager = Me.manager

			If mgr2.Style = ToolbarStyle.Office2000 Then
				If CBool(requestedProps And AppearancePropFlags.ForeColor) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.ForeColor) Then
					appearance.ForeColor = SystemColors.ControlText

					requestedProps = requestedProps And Not AppearancePropFlags.ForeColor
				End If
			ElseIf mgr2.IsXpOr2003OrVS2005Style Then
				If CBool(requestedProps And AppearancePropFlags.ForeColor) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.ForeColor) Then

					' Set only when exactly one of over and down holds, that is hovered but not
					' pressed, or pressed with the mouse moved off.
					If (Me.IsMouseOver <> Me.IsMouseDown) Then
						appearance.ForeColor = SystemColors.MenuText

						requestedProps = requestedProps And Not AppearancePropFlags.ForeColor
					End If
				End If
			End If

			' Only flat styles get a border color here; the 3D style leaves it to other
			' resolution.
			If CBool(requestedProps And AppearancePropFlags.BorderColor) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BorderColor) Then
                Dim mgr As UltraToolbarsManager = Me.manager

                If mgr.IsXpOr2003OrVS2005Style Then
                    If Me.manager.Style = ToolbarStyle.OfficeXP Then
                        appearance.BorderColor = Infragistics.Shared.XPItemColor.HighlightBorder
                    Else
                        appearance.BorderColor = ToolbarsManager.MSColors.PopupMenuBorder
                    End If

                    requestedProps = requestedProps And Not Win.AppearancePropFlags.BorderColor
                End If
            End If
        End Sub

        ''' <summary>
        ''' Pressing the button hides any tooltip and leaves immediate mode before normal button
        ''' handling.
        ''' </summary>
        Protected Overrides Function OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs, ByVal adjustableArea As Boolean, ByRef captureMouseForElement As UIElement) As Boolean

            ' Hide the current tooltip
            '
            HideToolTip()

            ' Call the base method
            '
            Return MyBase.OnMouseDown(e, adjustableArea, captureMouseForElement)
        End Function ' OnMouseDown

        ''' <summary>
        ''' Immediate mode must be on before DisplayToolTip will show anything, so it is set first.
        ''' </summary>
        Protected Overrides Sub OnMouseHover()

            ' Set the UltraToolbarsManager to immediate tooltip 
            ' ( tooltip appears at the bottom left corner of the item with no delay ).
            ToolbarsManager.ImmediateToolTipDisplayMode = True

            ' Display the tooltip.
            DisplayToolTip()
        End Sub

        Protected Overrides Sub OnMouseLeave()

			MyBase.OnMouseLeave()

            ' Hide the current tooltip.
            HideToolTip()

			' The child elements are marked for re-layout once the mouse leaves.
			Me.DirtyChildElements()

        End Sub

        Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)

            ' Shows the tooltip only after a hover has set immediate mode and only if it is not
            ' already shown.
            DisplayToolTip()

            MyBase.OnMouseMove(e)
        End Sub

        Protected Overrides ReadOnly Property WantsMouseHoverNotification() As Boolean
            Get
                ' Needed for OnMouseHover to be called, which starts tooltip display.
                Return True
            End Get
        End Property

#End Region ' Base Class Overrides

#Region "Properties"

        Public ReadOnly Property ToolbarsManager() As UltraToolbarsManager
            Get
                Return Me.manager
            End Get
        End Property

#End Region ' Properties

#Region "Methods"

        Private Sub DisplayToolTip()

            ' Display a tooltip if the tooltips have not been displayed
            ' and the last tooltip we tried to display was immediate.
            If Not toolTipDisplayed AndAlso ToolbarsManager.ImmediateToolTipDisplayMode Then

                ' With Nothing or empty text nothing is shown and the flag stays False, so later
                ' moves try again.
                Dim toolTip As String = ToolbarsManager.CloseWindowTooltip

                ' Display the tooltip if it is not an empty string.
                If Not (toolTip Is Nothing) AndAlso toolTip.Length > 0 Then
                    ToolbarsManager.DisplayToolTip(toolTip)
                    toolTipDisplayed = True
                End If

            End If
        End Sub

        Private Sub HideToolTip()

            If toolTipDisplayed Then
                ToolbarsManager.HideToolTip()
                toolTipDisplayed = False
            End If

            ' Immediate mode is turned off even when this button showed nothing, so moves show no
            ' tooltip until the next hover.
            ToolbarsManager.ImmediateToolTipDisplayMode = False

        End Sub

#End Region ' Methods

    End Class


End Namespace
