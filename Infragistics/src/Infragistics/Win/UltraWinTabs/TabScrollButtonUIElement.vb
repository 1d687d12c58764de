' A tab strip's scroll-button area that hands nearly all behavior to a TabManager found through
' the element's context: button style, appearance, whether a spin is allowed, what a click does,
' and how glyphs are drawn. When the resolved button types include Thumb, a scroll bar element
' built on the manager's ScrollBarInfo sits between the buttons, sized by the manager's resolved
' track extent. Each time child elements are positioned, the scroll buttons receive the manager's
' tooltip provider. The accessible object is built on first request and then reused.
#Region "Imports"

Imports System
Imports System.Drawing
Imports System.Windows.Forms

Imports Infragistics.Shared
Imports Infragistics.Win
Imports Infragistics.Win.Layout
Imports Infragistics.Win.Serialization

#End Region

Namespace Infragistics.Win.UltraWinTabs

    ''' <summary>
    ''' The ScrollButtonUIElement class is used to draw the scroll within the scroll bar.
    ''' </summary>
	Public Class TabScrollButtonUIElement
		Inherits Infragistics.Win.SpinButtonUIElement

		''' <summary>
		''' Creates a new instance of the TabScrollButtonUIElement object
		''' </summary>
		''' <param name="orientation">Orientation: either horizontal or vertical</param>
		''' <param name="parent">Parent of this ScrollButtonElement</param>
		Public Sub New(ByVal orientation As System.Windows.Forms.Orientation, ByVal parent As UIElement)
			' Passes 100 as the auto-repeat delay and 400 as the initial delay to the fuller
			' constructor.
			Me.New(orientation, parent, 100, 400)
		End Sub

		''' <summary>
		''' Built on first use by ScrollBarElement and kept afterwards; stays Nothing while no
		''' TabManager can be found.
		''' </summary>
		Private scrollBarElementField As Infragistics.Win.UltraWinScrollBar.ScrollBarUIElement = Nothing
        ''' <summary>
        ''' Holds the object returned by AccessibilityInstance so it is created only once.
        ''' </summary>
        Private accessibleObject As System.Windows.Forms.AccessibleObject = Nothing

		Public Sub New(ByVal orientation As System.Windows.Forms.Orientation, ByVal parent As UIElement, ByVal autoRepeatDelay As Integer, ByVal initialDelay As Integer)
			MyBase.New(orientation, parent, autoRepeatDelay, initialDelay)
		End Sub

		Public ReadOnly Property TabManager() As TabManager
			Get
				' TryCast yields Nothing when the context found is not a TabManager, and members
				' here treat Nothing as having no manager.
				Return TryCast(Me.GetContext(GetType(TabManager), True), TabManager)
			End Get
		End Property

		Protected Overrides ReadOnly Property ButtonStyle() As UIElementButtonStyle
			Get
				Dim tabMgr As TabManager = Me.TabManager
				If Not tabMgr Is Nothing Then
					' The manager's resolved style takes precedence; the base style is used only
					' when no manager is found.
					Return tabMgr.ScrollButtonStyleResolved
				End If

				Return MyBase.ButtonStyle
			End Get
		End Property


		Protected Overrides ReadOnly Property ContainedElement() As Infragistics.Win.UIElement
			Get
				' Thumb is tested as a bit flag; without it there is no contained element, so only
				' the buttons are laid out and the scroll bar element is never built.
				If (Me.TabManager.ScrollButtonTypesResolved And ScrollButtonTypes.Thumb) = 0 Then
					Return Nothing
				End If
				Return Me.ScrollBarElement
			End Get
		End Property

		Private ReadOnly Property ScrollBarElement() As Infragistics.Win.UltraWinScrollBar.ScrollBarUIElement
			Get
				If Me.scrollBarElementField Is Nothing AndAlso Me.TabManager IsNot Nothing Then
					scrollBarElementField = New Infragistics.Win.UltraWinScrollBar.ScrollBarUIElement(Me, TabManager.ScrollBarInfo)
				End If


				' Runs on every access, not only at creation, so a later change to
				' ScrollThumbButtonStyle reaches the scroll bar the next time this property is
				' read.
				Me.TabManager.ScrollBarInfo.ButtonStyle = Me.TabManager.ScrollThumbButtonStyle

				Return scrollBarElementField
			End Get
		End Property

		Protected Overloads Overrides Sub SpinButtonClick(ByVal direction As System.Windows.Forms.ScrollButton, ByVal spinButtonType As SpinButtonTypes)
			Dim tabMgr As TabManager = Me.TabManager
			' A click is ignored when the manager is missing or disposed.
			If tabMgr Is Nothing OrElse tabMgr.Disposed Then
				Return
			End If

			tabMgr.Spin(direction, spinButtonType)
		End Sub

		Protected Overrides Function CanSpin(ByVal direction As System.Windows.Forms.ScrollButton, ByVal spinButtonType As SpinButtonTypes) As Boolean
			Dim tabMgr As TabManager = Me.TabManager
			' Reporting False here keeps the buttons from spinning when there is no live manager.
			If tabMgr Is Nothing OrElse tabMgr.Disposed Then
				Return False
			End If

			Return tabMgr.CanSpin(direction, spinButtonType)
		End Function


		''' <summary>
		''' Only the orientation changes; the cached scroll bar and accessible object are kept.
		''' </summary>
		Friend Sub Reset(ByVal orientation As Orientation)
			Me.Orientation = orientation
		End Sub

		''' <summary>
		''' This method determines the appearance for this UI Element. This is usually called by the ResolveUIElementAppearance so 
		''' that an object can modify the appearance settings as needed without having to take further action. 
		''' </summary>
		''' <param name="appearance">Resolved AppearanceData object</param>
		''' <param name="requestedProps">Flags used to request a subset of properties to be resolved. The method can turn on flags in this 
		''' parameter to indicate that it already resolved the specified properties, and any container object should not try to 
		''' resolve them.</param>
		Protected Overrides Sub InitAppearance(ByRef appearance As Infragistics.Win.AppearanceData, ByRef requestedProps As Infragistics.Win.AppearancePropFlags)
			Dim tabMgr As TabManager = Me.TabManager

			If Not tabMgr Is Nothing Then
				tabMgr.ResolveScrollButtonAppearance(appearance, requestedProps)
			End If

			' Runs after the manager has resolved its settings, so a back color the manager
			' supplied is kept. Only an unset one becomes Transparent, and clearing the flag marks
			' it as resolved for containing objects.
			If (requestedProps And AppearancePropFlags.BackColor) > 0 Then
				If Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) Then
					appearance.BackColor = Color.Transparent
					requestedProps = requestedProps And Not AppearancePropFlags.BackColor
				End If
			End If

		End Sub

		Protected Friend Overrides Function DrawThemedSpinButton(ByRef drawParams As UIElementDrawParams) As Boolean
			Dim spinButtonUIElement As SpinScrollButtonUIElement = TryCast(drawParams.Element, SpinScrollButtonUIElement)

			If (Not spinButtonUIElement Is Nothing) Then
				Dim scrollBarOrientation As Orientation

				' Left and Right buttons are themed as parts of a horizontal scroll bar, and Up
				' and Down as parts of a vertical one.
				If (spinButtonUIElement.Direction = ScrollButton.Left OrElse spinButtonUIElement.Direction = ScrollButton.Right) Then
					scrollBarOrientation = Orientation.Horizontal
				Else
					scrollBarOrientation = Orientation.Vertical
				End If

				' If the themed thumb cannot be drawn, False is returned before any glyph is
				' drawn.
				If Not XPThemes.ScrollBar.DrawScrollThumb(scrollBarOrientation, drawParams, spinButtonUIElement.Rect, drawParams.InvalidRect, spinButtonUIElement.ButtonState, False) Then
					Return False
				End If

				' In the themed path the glyph is drawn with True and no pressed offset, unlike
				' the foreground path below.
				Me.TabManager.DrawScrollButton(drawParams, spinButtonUIElement.Rect, spinButtonUIElement.SpinButtonType, spinButtonUIElement.Direction, True, Point.Empty)

				Return True
			End If

			Return MyBase.DrawThemedSpinButton(drawParams)
		End Function

		Protected Friend Overrides Function DrawSpinButtonForeground(ByRef drawParams As UIElementDrawParams) As Boolean
			Dim spinButtonUIElement As SpinScrollButtonUIElement = TryCast(drawParams.Element, SpinScrollButtonUIElement)

			If (Not spinButtonUIElement Is Nothing) Then
				' 3D glyph current pressed state offset
				Dim glyphOffset As Size = DrawCache.GetButtonImageOffset(spinButtonUIElement.ButtonState, ButtonStyle, spinButtonUIElement.ButtonType)
				' The pressed-state offset is passed as a Point, so a pressed 3D button shifts its
				' glyph by that many pixels.
				Dim offset As New System.Drawing.Point(glyphOffset.Width, glyphOffset.Height)

				Me.TabManager.DrawScrollButton(drawParams, spinButtonUIElement.Rect, spinButtonUIElement.SpinButtonType, spinButtonUIElement.Direction, False, offset)

				Return True
			End If

			' Elements other than scroll buttons get no foreground here, and the base class is not
			' consulted.
			Return False
		End Function

		Protected Overrides Sub PositionChildElements()
			MyBase.PositionChildElements()

			' The base layout runs first, so buttons it creates or re-creates still get the
			' tooltip provider.
			For Each element As UIElement In Me.ChildElements
				If TypeOf element Is SpinScrollButtonUIElement Then
					element.ToolTipItem = Me.TabManager.ToolTipProvider
				End If
			Next
        End Sub

        Protected Overrides Function GetContainedElementExtent(ByVal buttonCount As Integer, ByVal totalExtent As Integer) As Integer
            If Me.TabManager IsNot Nothing Then
                ' buttonCount and totalExtent are ignored; the track width comes from the manager
                ' alone, and it is 0 without one.
                Return Me.TabManager.ScrollTrackExtentResolved
            End If


            Return 0
        End Function

        Protected Overridable Function CreateAccessibilityInstance() As System.Windows.Forms.AccessibleObject
            Dim role As AccessibleRole = AccessibleRole.SpinButton

            ' Or-ing with Thumb gives Thumb only when no other flag is set. Thumb alone, or no
            ' flags at all, gives the ScrollBar role, and Thumb with any other type keeps
            ' SpinButton.
            If ((Me.TabManager.ScrollButtonTypesResolved Or ScrollButtonTypes.Thumb) = ScrollButtonTypes.Thumb) Then
                role = AccessibleRole.ScrollBar
            End If

            Return New UIElementAccessibleObject(Me, role, "TabScrollButton Area").AccessibleObject
        End Function

        Public Overrides ReadOnly Property AccessibilityInstance() As System.Windows.Forms.AccessibleObject
            Get
                If (Me.accessibleObject Is Nothing) Then
                    Me.accessibleObject = Me.CreateAccessibilityInstance()
                End If
                Return Me.accessibleObject
            End Get
        End Property

        Public Overrides ReadOnly Property IsAccessibleElement() As Boolean
            Get
                ' This area is always exposed to accessibility clients.
                Return True
            End Get
        End Property

	End Class
End Namespace
