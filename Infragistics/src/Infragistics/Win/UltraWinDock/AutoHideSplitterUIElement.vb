' Resizes the flyout pane of an auto-hide control by dragging a splitter. Pane reaches that pane
' through the owning control cast to AutoHideControl, and Panes wraps it in a one-element array
' for the base class's adjustability checks and drag events. GetAdjustmentRange replaces the base
' limits with ones taken from the unpinned tab area, chosen by the control's dock side.
' ApplyAdjustment resizes the control, stores the new flyout size, refreshes the elements and then
' calls the base, which raises the after-drag event.
Imports System.Windows.Forms

Namespace Infragistics.Win.UltraWinDock

	''' <summary>
	''' UI Element used when a pane is flyout in a AutoHideContainer
	''' </summary>
	Public Class AutoHideSplitterUIElement

		Inherits PaneSplitterUIElementBase

		' Overrides the default UIElement constructor
		Public Sub New(ByVal parent As UIElement, ByVal verticalSplit As Boolean )
			MyBase.New( parent, verticalSplit )
		End Sub

		Private ReadOnly Property AutoHideControl() As AutoHideControl
			Get
				Return TryCast(Me.Control, AutoHideControl )
			End Get
		End Property

		Private ReadOnly Property Pane() As DockableControlPane
			Get
				' Nothing when the owning control is not an AutoHideControl.
				Return If(Me.AutoHideControl Is Nothing, Nothing, Me.AutoHideControl.FlyoutPane )
			End Get
		End Property

		' Returns the flyout pane as the only pane adjusted by this splitter.
		Protected Overrides ReadOnly Property Panes() As DockablePaneBase()
			Get
				' The single entry may be Nothing, and the base Adjustable property then returns
				' False.
				Dim panesArray(0) As DockablePaneBase
				panesArray(0) = Me.Pane
				Return panesArray
			End Get
		End Property

		' Overridden method to specify the splitter move.
		' 
		Public Overrides Sub ApplyAdjustment(ByVal delta As System.Drawing.Point )
			Dim flyoutPane As  DockableControlPane = Me.Pane
			Dim paneControl As System.Windows.Forms.Control = Me.Control
			If paneControl  Is Nothing Then
				Return
			End If

			If flyoutPane.Manager Is Nothing Then
				Return
			End If
			' When docked right, a negative delta.X widens the control (width 200 with delta -30
			' becomes 230) and SyncControlBounds follows the resize. On other sides the delta is
			' added.
			If Me.IsVerticalSplitterBar Then
				If Me.AutoHideControl.DockLocation = DockStyle.Right Then
					paneControl.Width = (paneControl.Width - delta.X)
					Me.AutoHideControl.SyncControlBounds() 
				Else
					paneControl.Width = (paneControl.Width + delta.X)
				End If
				' The stored flyout width excludes the splitter itself: a 230-pixel control with a
				' 7-pixel splitter stores 223.
				flyoutPane.InternalSetFlyoutSize(New System.Drawing.Size(Me.Control.Width - Me.Rect.Width, flyoutPane.FlyoutSize.Height))
			Else
				If Me.AutoHideControl.DockLocation = DockStyle.Bottom Then
					' When docked bottom, a negative delta.Y raises the top edge and increases the
					' height, mirroring the Right case.
					paneControl.Height = (paneControl.Height - delta.Y)
					Me.AutoHideControl.SyncControlBounds() 
				Else
					paneControl.Height = (paneControl.Height + delta.Y)
				End If
				' As with width, the stored height excludes the splitter's thickness.
				flyoutPane.FlyoutSize = New System.Drawing.Size(flyoutPane.FlyoutSize.Width, Me.Control.Height - Me.Rect.Height)
				flyoutPane.InternalSetFlyoutSize(New System.Drawing.Size(flyoutPane.FlyoutSize.Width, Me.Control.Height - Me.Rect.Height))
			End If
			If Not (Me.ControlElement Is Nothing ) Then
				' Child elements are marked dirty so they are rebuilt at the new size. The pane
				' elements are then verified and the control is painted before the base raises
				' AfterSplitterDrag.
				Me.ControlElement.DirtyChildElements()
			End If

			Me.UltraDockManager.VerifyPaneControlElements(Me.Control)

			Me.Control.Update()
			MyBase.ApplyAdjustment(delta)
		End Sub

		' Overridden method to specify the border style.
		Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
			Get
				Dim manager As Infragistics.Win.UltraWinDock.UltraDockManager = Me.UltraDockManager

				' Falls back to Raised when there is no manager or its setting is Default.
				If manager Is Nothing OrElse manager.BorderStyleSplitterBars = UIElementBorderStyle.Default  Then
					Return UIElementBorderStyle.Raised
				Else
					Return manager.BorderStyleSplitterBars
				End If
			End Get
		End Property
		' Overridden to restrict the range over which the cursor can drag the splitter.
		' 
		Public Overrides Sub GetAdjustmentRange(ByVal point As System.Drawing.Point, <System.Runtime.InteropServices.OutAttribute()> ByRef range As Infragistics.Win.UIElementAdjustmentRangeParams )
			' The base fills limits from the parent element, and the code below overwrites them
			' for the dock side.
			MyBase.GetAdjustmentRange(point, range )
			If Me.Disposed Then
				Return
			End If
			Dim tabAreaBounds As System.Drawing.Rectangle = Me.UltraDockManager.InnerUnpinnedTabAreaBounds
			If Me.IsVerticalSplitterBar Then
				range.leftRightAdjustmentBar.Width = Me.Rect.Width
				If Me.AutoHideControl.DockLocation = System.Windows.Forms.DockStyle.Right Then
					' Right dock: with the tab area spanning 0 to 800 and the control's left edge
					' at 600, the splitter may move 600 left or 200 right.
					range.maxDeltaLeft = tabAreaBounds.Left - Me.Control.Left
					range.maxDeltaRight = tabAreaBounds.Right - Me.Control.Left
				Else
					If Me.AutoHideControl.DockLocation = System.Windows.Forms.DockStyle.Left Then
						' Left dock: adding the splitter width keeps the control at least that
						' wide. With tab left 0, control right 200 and splitter 7, maxDeltaLeft is
						' -193.
						range.maxDeltaLeft = (tabAreaBounds.Left - Me.Control.Right + Me.Rect.Width)
						range.maxDeltaRight = tabAreaBounds.Right - Me.Control.Right
					End If
				End If
			Else
				range.upDownAdjustmentBar.Height = Me.Rect.Height
				If Me.AutoHideControl.DockLocation = System.Windows.Forms.DockStyle.Bottom Then
					' Bottom dock uses the control's top edge, in the same way as the Right case
					' uses its left edge.
					range.maxDeltaDown = (tabAreaBounds.Bottom - Me.Control.Top)
					range.maxDeltaUp = tabAreaBounds.Top - Me.Control.Top
				Else
					If Me.AutoHideControl.DockLocation = System.Windows.Forms.DockStyle.Top Then
						range.maxDeltaDown = tabAreaBounds.Bottom - Me.Control.Bottom
						' Top dock adds the splitter height so the control cannot shrink below it.
						range.maxDeltaUp = (tabAreaBounds.Top - Me.Control.Bottom + Me.Rect.Height)
					End If
				End If
			End If
		End Sub

	End Class
End Namespace
