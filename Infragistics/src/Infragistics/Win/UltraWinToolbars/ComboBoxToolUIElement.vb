#Region "Imports"

Imports System.Drawing
Imports System.Windows.Forms

#End Region ' Imports

Namespace Infragistics.Win.UltraWinToolbars

#Region "TextBoxToolUIElement Class"

	''' <summary>
	''' TextBoxToolUIElement object displays a text box or combo box tool on the ToolbarsManager
	''' </summary>
    Public Class TextBoxToolUIElement
        Inherits UIElement
		Implements IProvideToolElementResizeInfo

#Region "Member Variables"

		''' <summary>
		''' Kept across layouts so PositionChildElements can hand it back to the editor for reuse.
		''' </summary>
		Private editorElement As EmbeddableUIElementBase = Nothing

#End Region ' Member Variables

#Region "Constructor"

		''' <summary>
		''' TextBoxToolUIElement constructor
		''' </summary>
		''' <param name="parent">Parent element</param>
		''' <param name="tool">Instance of a tool</param>
		Public Sub New(ByVal parent As UIElement, ByVal tool As ToolBase)
            MyBase.New(parent)

			Me.PrimaryContext = tool
		End Sub ' New

#End Region ' Constructor

#Region "Methods"

		''' <summary>
		''' Determines the number of child elements that will be sufficient to store the child
		''' elements of the current instance. This is an optimization to reduce preallocations
		''' of the child collection.
		''' </summary>
		Protected Overrides ReadOnly Property ChildElementArrayCapacity() As Integer
			Get
				' One slot is for the caption label and one for the editor element.
				Return 2
			End Get
		End Property

#Region "Cursor"

		Public Overrides ReadOnly Property Cursor() As System.Windows.Forms.Cursor
			Get
				' While this tool is being resized, the east-west resize cursor overrides the
				' normal cursor.
				If Me.ToolbarsManager.ToolBeingResized Is Me.Tool Then
					Return Me.ToolbarsManager.CustomizeToolResizeCursorEW
				End If

				Return MyBase.Cursor
			End Get
		End Property

#End Region ' Cursor

#Region "DrawImageBackground"

		Protected Overrides Sub DrawImageBackground(ByRef drawParams As UIElementDrawParams)
			' The background is drawn as part of the overall tool element's background
			' so it should not be drawn again here
		End Sub

#End Region ' DrawImageBackground

#Region "InitAppearance"

		Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
			Me.Tool.ResolveAppearance(False, _
				appearance, _
				requestedProps, _
				Me.Tool.DrawAsActive, _
				False)
		End Sub

#End Region ' InitAppearance

#Region "OnAfterDraw"

		Protected Overrides Sub OnAfterDraw(ByRef drawParams As UIElementDrawParams)
			Dim tool As ToolBase = Me.Tool

			' If the Toolbar's manager is in customization mode, draw
			' rectangle around the selected tools
			'
			If Me.ToolbarsManager.CustomizingTool(tool) AndAlso Me.ToolbarsManager.ToolBeingResized IsNot Me.Tool Then
				' The selection rectangle is not drawn while this tool is being resized.
				Me.ToolbarsManager.DrawToolSelectionRect(Me, drawParams, tool)
			End If

			' Draw insertion point after the preview.
			'
			If Me.ToolbarsManager.ShouldDisplayInsertionPoint(tool, Me) Then
				UltraToolbarsManager.DrawToolDragInsertionPoint(Not tool.IsVertical, Me.ToolbarsManager.DrawInsertionPointAtFarEnd, Me, drawParams)
			End If

		End Sub ' OnAfterDraw

#End Region ' OnAfterDraw


#Region "OnMouseDown"

		Protected Overrides Function OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs, ByVal adjustableArea As Boolean, ByRef captureMouseForElement As UIElement) As Boolean

			' If the toolbars manager is customizing then return true.
			If Me.ToolbarsManager.Customizing Then
				' During customization the mouse down is reported as handled, and the base
				' handling is skipped.
				Return True
			End If

			Return MyBase.OnMouseDown(e, adjustableArea, captureMouseForElement)

		End Function

#End Region ' OnMouseDown

#Region "OnMouseEnter"

        Protected Overrides Sub OnMouseEnter()
            ' If the ToolbarsManager is customizing then return
            If Me.ToolbarsManager.Customizing Then
                Return
            End If

            ' If there is a tool being edited, then don't activate or deactivate the tool.
            '
            If Not Me.ToolbarsManager.ToolBeingEdited Is Nothing AndAlso Not Me.ToolbarsManager.ToolBeingEdited Is Me.Tool Then
                Return
            End If

            ' Display the Tool's ToolTip.
            Me.Tool.DisplayToolTip()

            ' Enable tool if it is not active, regardless of 
            ' whether this is a combobox/edit or other tool.
            If Me.Tool.EnabledResolved Then

                ' The one difference between a TextBoxTool/ComboBoxTool and other tools is that
                ' we do not want to initiate a drop down when the combo is not active
                Me.ToolbarsManager.InternalSetActiveTool(Me.Tool, True, False)

                ' Verify whether the tool was really activated before calling
                ' CloseOpenSubmenuTools on the toolbar.
                '
                If Me.ToolbarsManager.ActiveTool Is Nothing OrElse Not Me.ToolbarsManager.ActiveTool.Equals(Me.Tool) Then
                    ' If activation did not take, for example because another tool kept it, stop
                    ' here without closing menus or running the base enter handling.
                    Return
                End If

                ' Before we exit, close all open subitems of this tool.
                ' Don't allow the release of capture as we'll cause the activeTool to go
                ' null while we're in this middle of this processing and then later 
                ' kick off another mouseleave which can kill off the menu
                '
                Me.ToolbarsManager.AllowToolbarCaptureRelease = False
                ' Capture release is turned back on in the Finally block, even if closing the open
                ' menus throws.
                Try
                    If Not Me.Tool.OwningToolbarInternal.QuickCustomizeTool Is Nothing AndAlso Me.Tool.OwningToolbarInternal.QuickCustomizeTool.IsOpen Then
						Me.Tool.OwningToolbarInternal.QuickCustomizeTool.MenuAgent.CloseDropDown(True)
					Else
						Me.Tool.OwningToolbarInternal.CloseOpenSubmenuTools(Me.Tool, True)
					End If
                Finally
                    Me.ToolbarsManager.AllowToolbarCaptureRelease = True
                End Try
            Else
                Return
            End If

            MyBase.OnMouseEnter()
        End Sub

#End Region ' OnMouseEnter

#Region "OnMouseHover"

		Protected Overrides Sub OnMouseHover()
			' Hovering switches tooltips to immediate display, and OnMouseLeave clears it again.
			' The tooltip is shown here only when no tool is active.
			Me.ToolbarsManager.ImmediateToolTipDisplayMode = True

			If Me.ToolbarsManager.ActiveTool Is Nothing Then
				Me.Tool.DisplayToolTip()
			End If
		End Sub

#End Region ' OnMouseHover

#Region "OnMouseLeave"

		Protected Overrides Sub OnMouseLeave()

			If Me.ToolbarsManager Is Nothing OrElse Me.ToolbarsManager.Customizing Then
				Return
			End If

			' Reset immediate tooltip display mode when the mouse leaves the element.
			'
			Me.Tool.HideToolTip()
			Me.ToolbarsManager.ImmediateToolTipDisplayMode = False

			' Base leave handling and deactivation run only when the tool is enabled and no tool
			' is being edited. While editing, leaving the element keeps the tool active.
			If Not (Me.Tool.EnabledResolved AndAlso Me.ToolbarsManager.ToolBeingEdited Is Nothing) Then
				Return
			End If

			' Call the base method
			MyBase.OnMouseLeave()

			' Return if the tool is not enabled.
			If Not Me.Tool.EnabledResolved Then
				Return
			End If

			' If we are still the active tool, then call InternalSetActiveTool to
			' deactivate the tool.
			'
			If Me.ToolbarsManager.ActiveTool Is Me.Tool OrElse Me.ToolbarsManager.ActiveTool Is Me.Tool.UnderlyingTool Then

				' If the tool's toolbar has capture then don't change the active tool.
				'
				If Not Me.Tool.OwnerIsToolbarInternal OrElse Me.Tool.OwningToolbarInternal IsNot Me.ToolbarsManager.ToolbarWithCapture Then
					' Deactivate the tool.
					Me.ToolbarsManager.InternalSetActiveTool(Me.Tool, False, False)
				End If
			End If
        End Sub

#End Region ' OnMouseLeave

#Region "OnMouseMove"

        Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)

            ' If the toolbars manager is customizing then return
            If Me.ToolbarsManager.Customizing Then
                Return
            End If

            ' Display the Tool's ToolTip on the first mouse event in the element.
            Me.Tool.DisplayToolTip()

            ' Call the base method
			MyBase.OnMouseMove(e)
        End Sub

#End Region ' OnMouseMove

#Region "PointInAdjustableArea"

		Public Overrides Function PointInAdjustableArea(ByVal point As Point) As Boolean
			' Vertical toolbars have no resize area, just as CanResizeWidth is False there.
			If Me.Tool.IsVertical Then
				Return False
			End If

			' Only the left and right edges resize the tool, which matches CanResizeHeight always
			' returning False.
			Return UltraToolbarsManager.PointInToolResizeArea( _
				ToolResizeEdges.Left Or ToolResizeEdges.Right, _
				Me.Rect, _
				point)
		End Function

#End Region ' PointInAdjustableArea

#Region "WantsMouseHoverNotification"

		Protected Overrides ReadOnly Property WantsMouseHoverNotification() As Boolean
			Get
				If Me.ToolbarsManager Is Nothing OrElse Me.ToolbarsManager.Customizing Then
					Return False
				End If

				' Hover notifications are wanted only for tools without a popup tool.
				If Me.Tool Is Nothing OrElse Me.Tool.PopupTool Is Nothing Then
					Return True
				Else
					Return False
				End If
			End Get
		End Property ' WantsMouseHoverNotification

#End Region ' WantsMouseHoverNotification

#Region "PositionChildElements"

        Protected Overrides Sub PositionChildElements()
            ' Shrink the client rect
            Dim rectInside As Rectangle = Me.RectInsideBorders
            ' This leaves a 1-pixel margin inside the borders on every side. A 100x22 inside rect
            ' becomes 98x20 at an offset of (1, 1).
            rectInside.Inflate(-1, -1)

            ' Set the child array
            Dim ca As UIElementsCollection = Me.ChildElements

            ' This is a fresh list, so make sure this list is null so it won't be used
            ' to position the child elements.
            Me.childElementsCollection = Nothing

            ' Add or re-position the text / label element
            If Me.Tool.InstanceDisplaysText Then
                Dim caption As String = Me.Tool.CaptionResolved

                If Not caption Is Nothing AndAlso caption.Length > 0 Then
                    Dim textElement As Infragistics.Win.TextUIElement = CType(ExtractExistingElement(ca, GetType(TextUIElement), True), Infragistics.Win.TextUIElement)

                    ' Create new TextUIElement if necessary
                    If textElement Is Nothing Then
                        textElement = New TextUIElement(Me, caption)
                    Else
                        textElement.Text = caption
                    End If

                    ' The caption's prefix character is drawn as an underlined mnemonic.
                    textElement.HotkeyPrefix = System.Drawing.Text.HotkeyPrefix.Show

                    ' Set the rectangle for position the element within
                    Dim labelRect As Rectangle = rectInside

                    ' Setup the default appearance and calculate text metrics accordingly
                    Dim appearance As AppearanceData = New AppearanceData()
                    Dim requestedProps As AppearancePropFlags = AppearancePropFlags.FontData

                    Me.Tool.ResolveAppearance(True _
                        , appearance _
                        , requestedProps _
                        , Me.Tool.DrawAsActive _
                        , Me.Tool.IsPressed)

                    ' The label is exactly as wide as its measured caption, and the editor starts
                    ' after it plus the padding. For example, with an inside rect at X=2 and width
                    ' 96, a 40-pixel caption and a padding of 4, the label spans 2 to 42 and the
                    ' editor gets X=46 and width 52.
                    labelRect.Width = Me.ToolbarsManager.MeasureString(appearance, Nothing, caption).Width
                    rectInside.X = labelRect.Right + Me.ToolbarsManager.Metrics.EditorLabelPadding
                    rectInside.Width -= labelRect.Width + Me.ToolbarsManager.Metrics.EditorLabelPadding

                    textElement.Rect = labelRect

                    ' Add the Text / Label element
                    Me.ChildElements.Add(textElement)
                End If
            End If

            ' The previous editor element is passed back in so the editor can reuse it, and the
            ' result is kept for the next layout. This runs after the label is placed, so the
            ' editor gets only the space the label leaves.
            Me.editorElement = Me.Tool.Editor.GetEmbeddableElement(Me _
                    , Me.ToolbarsManager.EmbeddableEditorOwner _
                    , Me.Tool _
                    , True, True, True _
                    , Me.editorElement)

            Me.editorElement.Rect = rectInside
            Me.ChildElements.Add(Me.editorElement)

        End Sub

#End Region ' PositionChildElements

#End Region ' Methods

#Region "Non-Serialized Properties"

		''' <summary>
		''' The Tool property returns the underlying tool object
		''' that this element reflects
		''' </summary>
		Public ReadOnly Property Tool() As ToolBase
			Get
				Return TryCast(Me.PrimaryContext, ToolBase)
			End Get
		End Property

#Region "ToolbarsManager"

		''' <summary>
		''' Returns the UltraToolbarsManager object
		''' </summary>
		Public ReadOnly Property ToolbarsManager() As UltraToolbarsManager
			Get
				Return Me.Tool.ToolbarsManager
			End Get
		End Property ' ToolbarsManager

#End Region ' ToolbarsManager

#End Region ' Non-Serialized Properties

#Region "Internal Methods"

#Region "InitializeElement"

		Friend Sub InitializeElement(ByVal tool As ToolBase)
			' This retargets a reused element to another tool. Tool and ToolbarsManager are both
			' read from PrimaryContext.
			Me.PrimaryContext = tool
		End Sub ' InitializeElement

#End Region ' InitializeElement

#End Region ' Internal Methods

#Region "IProvideToolElementResizeInfo Interface"

		Private ReadOnly Property CanResizeHeight() As Boolean Implements IProvideToolElementResizeInfo.CanResizeHeight
			Get
				Return False
			End Get
		End Property

		Private ReadOnly Property CanResizeWidth() As Boolean Implements IProvideToolElementResizeInfo.CanResizeWidth
			Get
				' Width can be resized only on horizontal toolbars.
				Return Not Me.Tool.IsVertical
			End Get
		End Property

#End Region ' IProvideToolElementResizeInfo Interface

	End Class ' TextBoxToolUIElement

#End Region ' TextBoxToolUIElement Class

	''' <summary>
	''' This adds nothing to the base element, but it is a distinct type. The tool reuses a previous
	''' element only when its type is exactly this one.
	''' </summary>
	Public Class ComboBoxToolUIElement
        Inherits TextBoxToolUIElement
        Public Sub New(ByVal parent As UIElement, ByVal tool As ToolBase)
            MyBase.New(parent, tool)
        End Sub
	End Class
End Namespace
