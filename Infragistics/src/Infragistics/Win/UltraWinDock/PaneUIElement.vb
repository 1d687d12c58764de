' Lays out the element for one dock pane. An optional caption, or a sliding-group button for panes
' with the SlidingGroup style, is placed along one edge, and a control area fills the rest. The
' three child elements are created on first use and reused on every layout pass, so settings
' assigned to them persist between passes. Initialize must supply the pane before layout does
' anything. Without a pane or manager no children are added; with an empty interior none are added
' either, and the pane's controls are hidden.
Imports System.Drawing
Imports Infragistics.Win

Namespace Infragistics.Win.UltraWinDock
    ''' <summary>
    ''' Element that positions the caption or sliding group button and
    ''' the control area of a pane.
    ''' </summary>
    Public Class PaneUIElement
        Inherits UIElement

        ''' <summary>
        ''' Each of these is created by its property on first read and then kept for the lifetime of
        ''' this element.
        ''' </summary>
        Private m_slidingGroupElement as PaneSlidingGroupUIElement = Nothing
        Private m_captionElement as PaneCaptionUIElement = Nothing
        Private m_controlAreaElement as PaneControlAreaUIElement = Nothing
        Private m_pane As DockablePaneBase = Nothing

        ''' <summary>
        ''' Constructor requires "parent"
        ''' </summary>
        ''' <param name="parent">The parent element.</param>
        Public Sub New( parent As UIElement )
            MyBase.New( parent )
        End Sub 

        ' Cached sliding group element, so that we do not have to search
        '  all of the child elements every time
		Private ReadOnly Property SlidingGroupElement() As PaneSlidingGroupUIElement
            Get
				If Me.m_slidingGroupElement Is Nothing Then
                    ' Does not exist, create
                    '
                    Me.m_slidingGroupElement = New PaneSlidingGroupUIElement(Me)
                End If

                ' Return singleton
                '
				Return Me.m_slidingGroupElement 
            End Get

        End Property

        Private ReadOnly Property CaptionElement() As PaneCaptionUIElement
            Get
                If Me.m_captionElement Is Nothing Then
                    Me.m_captionElement = New PaneCaptionUIElement(Me)
                End If

                Return Me.m_captionElement
            End Get
        End Property

        Private ReadOnly Property ControlAreaElement() As PaneControlAreaUIElement
            Get
                If Me.m_controlAreaElement Is Nothing Then
                    Me.m_controlAreaElement = New PaneControlAreaUIElement(Me)
                End If

                Return Me.m_controlAreaElement
            End Get
        End Property

		Public ReadOnly Property Pane() As DockablePaneBase
			Get
				Return Me.m_pane
			End Get
		End Property

        ''' <summary>
        ''' Also sets PrimaryContext; PaneSlidingGroupUIElement later reads its pane back with
        ''' GetContext(GetType(DockablePaneBase)).
        ''' </summary>
        Friend Sub Initialize(pane As DockablePaneBase)
            Me.m_pane = pane
            Me.PrimaryContext = pane
        End Sub

        ' Overridden to position the elements
        Protected Overrides Sub PositionChildElements()
            ' Position all of the child elements
            Me.ChildElements.Clear()

            Dim currentPane As DockablePaneBase = Me.Pane

            If currentPane Is Nothing OrElse currentPane.Manager Is Nothing Then
                Return
            End If

            Dim rectangle as Rectangle = Me.RectInsideBorders

			' A zero or negative width or height leaves no room, so the pane's controls are hidden
			' instead of laid out.
			If ( rectangle.Width <= 0 OrElse rectangle.Height <= 0 ) Then
				currentPane.HideControls()
				Return 
			End If

			Me.PositionPaneElements( rectangle, currentPane, Nothing)
		End Sub

		Private Sub PositionPaneElements(workRect As Rectangle, dockPane As DockablePaneBase, oldElements As UIElementsCollection)
			' if it has a caption then position it first
			Dim showCaption As Boolean = dockPane.SettingsResolved.ShowCaption = DefaultableBoolean.True

			' Without a caption the control area receives the whole interior rectangle.
			If showCaption Then
				Dim groupSettings As GroupSettingsResolved = dockPane.ParentGroupSettingsResolved
                Dim slidingGroupPane As Boolean = dockPane.PaneStyle = ChildPaneStyle.SlidingGroup

                ' Use the proper location depending on whether it's a normal pane
                ' or a sliding group pane.
                '
				Dim vertical As Boolean
				Dim captionLocation As Infragistics.Win.Location
				' A sliding group button sits at Left when vertical and at Top otherwise, so the
				' Bottom and Right cases below apply only to normal captions.
				If slidingGroupPane Then
					vertical = dockPane.HasVerticalSlidingGroupButton
					captionLocation = If(vertical, Infragistics.Win.Location.Left, Infragistics.Win.Location.Top)
				Else
					captionLocation = dockPane.CaptionLocation
					vertical = dockPane.HasVerticalCaption
				End If

				Dim captionSize As System.Drawing.Size
				If slidingGroupPane Then
					captionSize = dockPane.Metrics.SlidingGroupSize
				Else
					captionSize = dockPane.Metrics.CaptionSize
				End If


				' Resolve the appearance to get the image to display.
				Dim appData As New Infragistics.Win.AppearanceData()
				Dim requestedProps As AppearancePropFlags = AppearancePropFlags.AllRender
				If slidingGroupPane Then
					dockPane.SettingsResolved.ResolveSlidingGroupAppearance(appData, requestedProps, False, False, False)
				Else
					dockPane.SettingsResolved.ResolveCaptionAppearance(appData, requestedProps, False, False)
				End If

				' Only the image, and below its color map, is taken from the resolved appearance
				' data here.
				Dim image As System.Drawing.Image = appData.GetImage(dockPane.Manager.ImageList)

				Dim imageAndTextElement As ImageAndTextUIElement
				If dockPane.PaneStyle = ChildPaneStyle.SlidingGroup Then
					' The sliding button's own Image property is set, which the button then
					' reports through its provider; a caption gets the image on its inner
					' image-and-text element instead.
					Me.SlidingGroupElement.Image = image
					imageAndTextElement = Me.SlidingGroupElement.ImageAndTextElement
				Else
					Me.CaptionElement.ImageAndTextElement.Image = image
					imageAndTextElement = Me.CaptionElement.ImageAndTextElement
				End If

				imageAndTextElement.ImageElement.ColorMaps = dockPane.Manager.GetImageColorMapTable(appData.Image)

				Dim elementLocation As Point

				' position the caption inside the border area
				'
				Select Case captionLocation
					Case Infragistics.Win.Location.Bottom
						elementLocation = New Point(workRect.X, workRect.Bottom - captionSize.Height)
						captionSize.Width = workRect.Width
						workRect.Height -= captionSize.Height
						Exit Select
					' Left and Right mirror this horizontally. With width 20 on a work rect at x 0
					' and 200 wide, Left puts the caption at x 0 and moves the work rect to x 20
					' with width 180; Right puts the caption at x 180.
					Case Infragistics.Win.Location.Left
						elementLocation = workRect.Location
						captionSize.Height = workRect.Height
						workRect.Width -= captionSize.Width
						workRect.X += captionSize.Width
						Exit Select
					Case Infragistics.Win.Location.Right
						elementLocation = New Point(workRect.Right - captionSize.Width, workRect.Y)
						captionSize.Height = workRect.Height
						workRect.Width -= captionSize.Width
						Exit Select
					Case Else
						' Location.Top
						elementLocation = workRect.Location
						captionSize.Width = workRect.Width
						workRect.Height -= captionSize.Height
						workRect.Y += captionSize.Height
						Exit Select
				End Select

				' Set up the sliding group button or the caption and add it
				'
				If slidingGroupPane Then
					' Both vertical layout and rotated text follow the orientation, with
					' TranslateAlignments on and text placement off; the caption branch applies
					' the same four settings to its image-and-text element.
					Me.SlidingGroupElement.Vertical = vertical
					Me.SlidingGroupElement.RotateText = vertical

					Me.SlidingGroupElement.ImageAndTextElement.TranslateAlignments = True
					Me.SlidingGroupElement.UseTextPlacement = False

                    Me.SlidingGroupElement.Rect = New Rectangle(elementLocation, captionSize)
                    Me.ChildElements.Add(Me.SlidingGroupElement)
                Else
                    Me.CaptionElement.ImageAndTextElement.Vertical = vertical
                    Me.CaptionElement.ImageAndTextElement.RotateText = vertical
                    Me.CaptionElement.ImageAndTextElement.TranslateAlignments = True
                    Me.CaptionElement.ImageAndTextElement.UseTextPlacement = False

                    Me.CaptionElement.Rect = New Rectangle(elementLocation, captionSize)
                    Me.ChildElements.Add(Me.CaptionElement)
                End If
            End If

            ' The control area is added last and gets whatever remains after the caption's share,
            ' or the whole interior when no caption is shown.
            Me.ControlAreaElement.Rect = workRect
            Me.ChildElements.Add(Me.ControlAreaElement)
        End Sub
    End Class

End Namespace
