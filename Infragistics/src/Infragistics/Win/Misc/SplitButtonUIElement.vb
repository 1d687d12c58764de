#Region "Imports"
Imports System.Windows.Forms
Imports System.Drawing
Imports Infragistics.Win.Layout
Imports Infragistics.Shared
Imports Infragistics.Win.UIElementDrawFilters

#End Region

Namespace Infragistics.Win.Misc

    ''' <summary>
    ''' An element which provides the drop down button in a split button control. 
    ''' </summary>
    ''' <remarks>
    ''' <p class="body">In Windows XP the drop down portion of the dropdown button style button is
    ''' an image as is the drop down portion of the split button.</p>
    ''' </remarks>
    Public Class SplitButtonDropDownUIElement

        Inherits ButtonUIElementBase


#Region "Member Variables"

        ''' <summary>
        ''' Element for the arrow half of the control. Its border sides are stored here and can be
        ''' set from outside; the default is all four sides.
        ''' </summary>
        Private sides As Border3DSide = Border3DSide.All

        ''' <summary>
        ''' Built on first request and reused, so accessibility clients always get the same object
        ''' for this element.
        ''' </summary>
        Private cachedAccessibleObject As System.Windows.Forms.AccessibleObject = Nothing


#End Region 'Member Variables

#Region "Constructor"

        Public Sub New(ByVal parent As DropDownButtonControlUIElement)
            MyBase.New(parent)
        End Sub

#End Region 'Constructor

#Region "Properties"

#Region "Public Properties"

#Region "BorderSides"

        Public Overrides ReadOnly Property BorderSides() As Border3DSide
            Get
                Return Me.sides
            End Get
        End Property
        Friend Sub SetBorderSides(ByVal value As Border3DSide)
                Me.sides = value
        End Sub

#End Region ' BorderSides

#Region "ButtonStyle"

        ''' <summary>
        ''' Follows the control's resolved style, so both halves draw with the same button style.
        ''' </summary>
        Public Overrides ReadOnly Property ButtonStyle() As UIElementButtonStyle
            Get
                Return Me.SplitButton.ButtonStyleResolved
            End Get
        End Property

#End Region 'ButtonStyle

#End Region 'Public Properties

#Region "Private Properties"

#Region "DefaultBackColor"

        Protected Overrides ReadOnly Property DefaultBackColor() As Color

            Get
                Return Me.SplitButton.BackColor

            End Get

        End Property

#End Region

#Region "DefaultForeColor"

        Protected Overrides ReadOnly Property DefaultForeColor() As Color

            Get
                Return Me.SplitButton.ForeColor
            End Get

        End Property

#End Region

#Region "SplitButton"

        Private ReadOnly Property SplitButton() As UltraDropDownButton

            Get
                ' TryCast gives Nothing for any other control type. Most members here use the
                ' result without a check, so the element expects to live inside an
                ' UltraDropDownButton.
                Return TryCast(Me.Control, UltraDropDownButton)

            End Get
        End Property

#End Region 'SplitButton

#Region "ButtonDisplayState"

        ''' <summary>
        ''' The state used for drawing. The control element derives it from this element's own
        ''' ButtonState. Outside a DropDownButtonControlUIElement, the element's own state is used
        ''' as is.
        ''' </summary>
        Private ReadOnly Property ButtonDisplayState() As UIElementButtonState

            Get
                Dim ddbUI As DropDownButtonControlUIElement = TryCast(Me.ControlElement, DropDownButtonControlUIElement)

                If Nothing Is ddbUI Then
                    Return Me.ButtonState
                End If

                Return ddbUI.GetDropDownButtonState(Me.ButtonState)
            End Get
        End Property

#End Region 'ButtonDisplayState

#End Region 'Private Properties

#End Region ' Properties

#Region "Methods"

#Region "Protected Methods"

#Region "DrawBorders"

        ''' <summary>
        ''' Draws borders for the ButtonUIElement
        ''' </summary>
        ''' <param name="drawParams">The drawing information. This parameter cannot be null.
        ''' <b>Note:</b> this parameter is passed by reference so 
        ''' any changes made to it will be passed to the others.</param>
        Protected Overrides Sub DrawBorders(ByRef drawParams As UIElementDrawParams)

            ' Uses the display state rather than the raw ButtonState, so the border reflects what
            ' the control element decides for this half.
            drawParams.DrawButtonBorders(Me.ButtonStyle, Me.ButtonDisplayState, _
                Me.BorderSides, Me.Rect, drawParams.InvalidRect, Me.IsDefaultButton)

        End Sub

#End Region 'DrawBorders

#Region "DrawTheme"

        Protected Overrides Function DrawTheme(ByRef drawParams As UIElementDrawParams) As Boolean

            ' Themed drawing of the drop-down half. The second argument lets the theme paint
            ' children as well, and the result is returned as is.
            Return XPThemes.ToolBar.DrawToolbarButton(True, True, Me.ButtonDisplayState, _
                drawParams, Me.Rect, drawParams.InvalidRect)

        End Function

#End Region 'DrawTheme

#Region "DrawForeground"

        ''' <summary>
        ''' Draws the foreground for the <see cref="ButtonUIElementBase"/>. 
        ''' </summary>
        ''' <param name="drawParams">The drawing information. This parameter cannot be null.
        ''' <b>Note:</b> this parameter is passed by reference so 
        ''' any changes made to it will be passed to the others.</param>
        ''' <remarks>
        ''' <p class="body">The base implementation of this method will draw the arrow. 
        ''' Derrived elements can call this base class method to draw this common aspect of the elements 
        ''' when overriding this method in their respective classes.</p>
        ''' </remarks>
        Protected Overrides Sub DrawForeground(ByRef drawParams As UIElementDrawParams)
            ' The offset moves the arrow according to state and style. The arrow fills the whole
            ' element rectangle.
            Dim imageOffset As Size = Infragistics.Win.DrawCache.GetButtonImageOffset(Me.ButtonDisplayState, Me.ButtonStyle, Me.ButtonType)
            drawParams.DrawArrowIndicator(System.Windows.Forms.ScrollButton.Down, Me.Rect, Me.Rect.Size, imageOffset, False, False, False)
        End Sub

#End Region 'DrawForeground

#Region "OnButtonStateChange"

        Protected Overrides Sub OnButtonStateChange()

            ' The base handles the state change first. The control element is told afterwards so
            ' it can refresh the other half; this is skipped when the element has another kind of
            ' parent.
            MyBase.OnButtonStateChange()

            Dim ddbUI As DropDownButtonControlUIElement = TryCast(Me.ControlElement, DropDownButtonControlUIElement)

            If Not (ddbUI Is Nothing) Then
                ddbUI.NotifyButtonStateChanged(Me)
            End If
        End Sub

#End Region 'OnButtonStateChange

#Region "OnControlFocus"

        ''' <summary>
        ''' Empty override: focusing the control causes no action on this element.
        ''' </summary>
        Protected Overrides Sub OnControlFocus(ByRef focusedElement As ControlUIElementBase)

        End Sub

#End Region 'OnControlFocus

#Region "OnMouseDown"
        Protected Overrides Function OnMouseDown(ByVal e As MouseEventArgs, ByVal adjustableArea As Boolean, ByRef captureMouseForElement As UIElement) As Boolean

            Dim retVal As Boolean = MyBase.OnMouseDown(e, adjustableArea, captureMouseForElement)

            ' Capture the base requested for this element is dropped, so the element does not keep
            ' the mouse after the popup opens below.
            If Object.ReferenceEquals(captureMouseForElement, Me) Then
                captureMouseForElement = Nothing
            End If

            ' Can't click disabled buttons
            Debug.Assert(Me.Enabled)
            ' Only a left press on a clickable element opens the popup. The pressed state is reset
            ' right after, so the arrow does not stay drawn as pressed while the popup is up.
            If Me.CanClickButton AndAlso _
                e.Button = MouseButtons.Left Then

                Me.SplitButton.DropDown()

                Me.ResetButtonState()
            End If

            ' The base result is returned unchanged; opening the popup does not change it.
            Return retVal

        End Function
#End Region 'OnMouseDown

#End Region 'Protected Methods

#Region "Public Methods"

#Region "InitAppearance"

        ''' <summary>
        ''' Allows the <see cref="ButtonUIElementBase"/> derived class to set default property values on the <see cref="AppearanceData"/> object.
        ''' </summary>
        ''' <param name="appearance">The <b>Appearance</b> object whose properties are to be initialized.</param>
        ''' <param name="requestedProps">Identifies the properties that should be initialized.</param>
        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)

            ' Swaps the stored state for the display state only while the appearance is resolved,
            ' so the base class picks state-specific defaults for what is actually drawn. The
            ' Finally block restores the stored state even if resolution throws.
            Dim initialState As UIElementButtonState = Me.buttonStateValue

            Try
                Me.buttonStateValue = Me.ButtonDisplayState

                Me.SplitButton.ResolveAppearance(Me.ButtonState, appearance, requestedProps)

                MyBase.InitAppearance(appearance, requestedProps)
            Finally

                Me.buttonStateValue = initialState
            End Try

        End Sub

#End Region 'InitAppearance

#End Region 'Public

#End Region 'Methods

#Region "ISyncronizableToolUIElement Property Overrides"

        ' Implemented IsAccessibleElement and AccessibilityInstance.
        '
        Public Overrides ReadOnly Property IsAccessibleElement() As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property AccessibilityInstance() As System.Windows.Forms.AccessibleObject
            Get
                ' Stays Nothing, and is tried again on the next call, while the element is not
                ' hosted by an UltraDropDownButton.
                If Nothing Is Me.cachedAccessibleObject Then
                    Dim dropDownButton As UltraDropDownButton = TryCast(Me.Control, UltraDropDownButton)
                    If Nothing IsNot dropDownButton Then
                        Me.cachedAccessibleObject = dropDownButton.CreateAccessibilityInstance(Me)
                    End If
                End If

                Return Me.cachedAccessibleObject
            End Get
        End Property

        ''' <summary>
        ''' SplitButtonDropDownUIElement class accessible object
        ''' </summary>
        Public Class SplitButtonDropDownUIElementAccessibleObject
            Inherits UIElementAccessibleObject

            ''' <summary>
            ''' The element associated with this accessible object
            ''' </summary>
            Private ownerElement As SplitButtonDropDownUIElement = Nothing

            ''' <summary>
            ''' SplitButtonDropDownUIElement class accessible object object
            ''' </summary>
            ''' <param name="splitButtonDropDownUIElement">UIElement which is associated with this system accessible object</param>
            Public Sub New(ByVal splitButtonDropDownUIElement As SplitButtonDropDownUIElement)
                ' The drop-down half always reports the PushButton role and the fixed name "Drop
                ' down".
                MyBase.New(splitButtonDropDownUIElement, System.Windows.Forms.AccessibleRole.PushButton, "Drop down")

                If Nothing Is splitButtonDropDownUIElement Then
                    Throw New ArgumentNullException("splitButtonDropDownUIElement")
                End If

                Me.ownerElement = splitButtonDropDownUIElement
            End Sub

            ''' <summary>
            ''' Get accessible object for the specified navigation direction
            ''' </summary>
            ''' <param name="navdir">Navigation direction</param>
            ''' <returns>AccessibleObject</returns>
            Public Overrides Function Navigate(ByVal navdir As System.Windows.Forms.AccessibleNavigation) As System.Windows.Forms.AccessibleObject

                Select Case navdir

                    ' Moving back from the arrow goes to the left neighbour, which is the main
                    ' button.
                    Case AccessibleNavigation.Previous
                        Return MyBase.Navigate(System.Windows.Forms.AccessibleNavigation.Left)

                    Case Else
                        Return MyBase.Navigate(navdir)

                End Select

            End Function

            ''' <summary>
            ''' Accessible object state
            ''' </summary>
            Public Overrides ReadOnly Property State() As System.Windows.Forms.AccessibleStates
                Get

                    Dim states As AccessibleStates = Nothing

                    Dim button As UltraDropDownButton = TryCast(Me.ownerElement.Control, UltraDropDownButton)

                    If Nothing Is button Then
                        Return states
                    End If

                    ' Unavailable takes precedence: a disabled control never also reports
                    ' Invisible.
                    If Not button.Enabled Then
                        states = states Or AccessibleStates.Unavailable
                    ElseIf Not button.Visible Then
                        states = states Or AccessibleStates.Invisible
                    End If

                    ' Offscreen is added whenever the accessible bounds are empty, regardless of
                    ' enabled or visible.
                    If Me.Bounds.IsEmpty Then
                        states = states Or AccessibleStates.Offscreen
                    End If

                    Return states
                End Get
            End Property

        End Class

#End Region

    End Class

    ''' <summary>
    ''' An element which provides the main button in a split button control. 
    ''' </summary>
    Public Class SplitButtonUIElement

        Inherits ButtonUIElementBase

#Region "Member Variables"

        ''' <summary>
        ''' Image-and-text child, created once and reused across layout passes.
        ''' </summary>
        Private imageAndTextElementValue As ImageAndTextUIElementEx = Nothing

        Private cachedAccessibleObject As System.Windows.Forms.AccessibleObject = Nothing

#End Region ' Member Variables

#Region "Constructor"

        Public Sub New(ByVal parent As DropDownButtonControlUIElement)
            MyBase.New(parent)
        End Sub

#End Region 'Constructor

#Region "Properties"

#Region "Public Properties"

#Region "ButtonStyle"

        Public Overrides ReadOnly Property ButtonStyle() As UIElementButtonStyle
            Get
                ' Follows the control's resolved style, so both halves draw with the same button
                ' style.
                Return Me.SplitButton.ButtonStyleResolved
            End Get
        End Property

#End Region 'ButtonStyle

#Region "ImageAndTextElement"

        Public ReadOnly Property ImageAndTextElement() As ImageAndTextUIElementEx
            Get
                ' Created on first access and owned by this element. PositionChildElements
                ' refreshes its settings on every pass.
                If Nothing Is Me.imageAndTextElementValue Then
                    Me.imageAndTextElementValue = New ImageAndTextUIElementEx(Me)
                End If

                Return Me.imageAndTextElementValue
            End Get
        End Property

#End Region 'ImageAndTextElement

#End Region 'Public Properties

#Region "Private Properties"

#Region "DrawsFocusRect"

        ' Added DrawsFocusRect virtual property to ButtonUIElementBase so the derived classes
        ' can conditionally decide when to draw the focus rect. In case of split button, we
        ' need to only draw the focus rect on the textual portion of the button and not the
        ' drop down arrow because that automatically paints a blue highlight meaning it comes
        ' with its own focus provider.
        ' 
        Protected Overrides ReadOnly Property DrawsFocusRect() As Boolean
            Get
                ' Outside an UltraDropDownButton, the base decides.
                Dim button As UltraDropDownButton = Me.SplitButton
                If Not button Is Nothing Then
                    Return button.Focused AndAlso button.ShowFocusRect
                Else
                    Return MyBase.DrawsFocusRect
                End If
            End Get
        End Property

#End Region

#Region "DefaultBackColor"

        Protected Overrides ReadOnly Property DefaultBackColor() As Color

            Get
                Return Me.SplitButton.BackColor

            End Get

        End Property

#End Region

#Region "DefaultForeColor"

        Protected Overrides ReadOnly Property DefaultForeColor() As Color

            Get
                Return Me.SplitButton.ForeColor
            End Get

        End Property

#End Region

#Region "SplitButton"

        Private ReadOnly Property SplitButton() As UltraDropDownButton

            Get
                ' TryCast gives Nothing for any other control type. Most members here use the
                ' result without a check, so the element expects to live inside an
                ' UltraDropDownButton.
                Return TryCast(Me.Control, UltraDropDownButton)

            End Get
        End Property

#End Region 'SplitButton

#Region "ButtonDisplayState"

        ''' <summary>
        ''' The state used for drawing the main part. The control element derives it from this
        ''' element's own ButtonState. Outside a DropDownButtonControlUIElement, the element's own
        ''' state is used as is.
        ''' </summary>
        Private ReadOnly Property ButtonDisplayState() As UIElementButtonState

            Get
                Dim ddbUI As DropDownButtonControlUIElement = TryCast(Me.ControlElement, DropDownButtonControlUIElement)

                If Nothing Is ddbUI Then
                    Return Me.ButtonState
                End If

                Return ddbUI.GetPrimaryButtonState(Me.ButtonState)
            End Get
        End Property

#End Region 'ButtonDisplayState

#End Region 'Private Properties

#End Region ' Properties

#Region "Methods"

#Region "Protected Methods"

#Region "DrawBorders"

        ''' <summary>
        ''' Draws borders for the ButtonUIElement
        ''' </summary>
        ''' <param name="drawParams">The drawing information. This parameter cannot be null.
        ''' <b>Note:</b> this parameter is passed by reference so 
        ''' any changes made to it will be passed to the others.</param>
        Protected Overrides Sub DrawBorders(ByRef drawParams As UIElementDrawParams)

            drawParams.DrawButtonBorders(Me.ButtonStyle, Me.ButtonDisplayState, _
                Me.BorderSides, Me.Rect, drawParams.InvalidRect, Me.IsDefaultButton)

        End Sub

#End Region 'DrawBorders

#Region "DrawTheme"

        Protected Overrides Function DrawTheme(ByRef drawParams As UIElementDrawParams) As Boolean

            ' In split style, the theme draws only this element (paint-children argument False).
            ' The drop-down element draws its own arrow.
            If Me.SplitButton.HasSplitDropDownButton Then
                ' here we just want to draw the UIElement and not its children, 
                ' so we pass false for the paint children parameter
                Return XPThemes.ToolBar.DrawToolbarButton(True, False, Me.ButtonDisplayState, _
                    drawParams, Me.Rect, drawParams.InvalidRect)
            Else
                ' In DropDownButtonOnly style, the arrow has to be added after the theme draws the
                ' button.
                If XPThemes.ToolBar.DrawToolbarButton(False, True, Me.ButtonDisplayState, _
                    drawParams, Me.Rect, drawParams.InvalidRect) Then

                    ' here the theme doesn't take care of drawing the foreground
                    Me.DrawForeground(drawParams)
                    Return True
                End If

            End If

            ' False means no themed drawing took place.
            Return False

        End Function

#End Region 'DrawTheme

#Region "OnButtonStateChange"

        Protected Overrides Sub OnButtonStateChange()

            ' The base handles the state change first. The control element is told afterwards so
            ' it can refresh the other half; this is skipped when the element has another kind of
            ' parent.
            MyBase.OnButtonStateChange()

            Dim ddbUI As DropDownButtonControlUIElement = TryCast(Me.ControlElement, DropDownButtonControlUIElement)

            If Not (ddbUI Is Nothing) Then
                ddbUI.NotifyButtonStateChanged(Me)
            End If
        End Sub

#End Region 'OnButtonStateChange

#Region "OnControlFocus"

        ''' <summary>
        ''' Empty override: focusing the control causes no action on this element.
        ''' </summary>
        Protected Overrides Sub OnControlFocus(ByRef focusedElement As ControlUIElementBase)

        End Sub

#End Region 'OnControlFocus

#Region "OnMouseDown"

        Protected Overrides Function OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs, ByVal adjustableArea As Boolean, ByRef captureMouseForElement As UIElement) As Boolean

            ' Run the base first so it can set or request mouse capture before this element
            ' changes it.
            Dim retVal As Boolean = MyBase.OnMouseDown(e, adjustableArea, captureMouseForElement)

            ' If we handle the clicking in the OnClick, then don't worry about
            ' the mouse capture.
            If Not Me.SplitButton.HasSplitDropDownButton Then
                If Object.ReferenceEquals(captureMouseForElement, Me) Then
                    captureMouseForElement = Nothing
                End If

                ' Can't click disabled buttons
                Debug.Assert(Me.Enabled)
                If Me.CanClickButton AndAlso _
                    e.Button = MouseButtons.Left Then

                    ' In DropDownButtonOnly style the whole button is the drop-down trigger, so a
                    ' left press opens the popup at once. ResetButtonState then clears the pressed
                    ' look while the popup is shown.
                    Me.SplitButton.DropDown()

                    Me.ResetButtonState()

                End If
            End If
            Return retVal
        End Function

#End Region 'OnMouseDown

#End Region 'Protected Methods

#Region "Public Methods"

#Region "InitAppearance"

        ''' <summary>
        ''' Allows the <see cref="ButtonUIElementBase"/> derived class to set default property values on the <see cref="AppearanceData"/> object.
        ''' </summary>
        ''' <param name="appearance">The <b>Appearance</b> object whose properties are to be initialized.</param>
        ''' <param name="requestedProps">Identifies the properties that should be initialized.</param>
        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)

            Dim initialState As UIElementButtonState = Me.buttonStateValue

            Try
                Me.buttonStateValue = Me.ButtonDisplayState

                Me.SplitButton.ResolveAppearance(Me.ButtonState, appearance, requestedProps)

                MyBase.InitAppearance(appearance, requestedProps)
            Finally

                Me.buttonStateValue = initialState
            End Try
        End Sub

#End Region 'InitAppearance

#Region "PositionChildElements"

        Protected Overrides Sub PositionChildElements()
            ' Children are cleared and the one image-and-text child is added again on every layout
            ' pass, so the child list never holds more than that element.
            Me.ChildElements.Clear()

            Dim b As UltraDropDownButton = Me.SplitButton

            ' Outside an UltraDropDownButton, the element is left with no children.
            If Nothing Is b Then
                Debug.Assert(False, "No splitbutton")
                Return
            End If

            Dim imageTextElem As ImageAndTextUIElementEx = Me.ImageAndTextElement

            imageTextElem.Text = b.Text
            imageTextElem.DrawsImageBackground = False
            imageTextElem.DrawsBackColor = False
            imageTextElem.HotkeyPrefix = b.HotkeyStyle
            imageTextElem.UseTextPlacement = False

            imageTextElem.WrapText = b.WrapText

            imageTextElem.MultiLine = True

            imageTextElem.ReserveShadowSpace = b.ReserveImageShadowSpace

            Dim displayState As UIElementButtonState = Me.ButtonDisplayState
            ' Masks the display state with MouseDownAndOver and is True only when the result
            ' equals MouseOver exactly. A pressed state therefore yields False.
            Dim isMouseDown As Boolean = (displayState And UIElementButtonState.MouseDownAndOver) = UIElementButtonState.MouseOver

            ' A shadow image is drawn only when shadow space is reserved and the condition above
            ' holds.
            imageTextElem.ShadowImage = imageTextElem.ReserveShadowSpace AndAlso isMouseDown

            imageTextElem.Padding = b.Padding

            ' Get the appearance data.
            Dim appData As New AppearanceData
            ' AllRender asks for every render property. InitAppearance runs below, so the state
            ' swap applies here too.
            Dim ap As AppearancePropFlags = AppearancePropFlags.AllRender

            Me.InitAppearance(appData, ap)

            ' Some appearance properties are not from the Appearacnes collection 
            ' but rather a property of the control.  Set those explicitly.

            imageTextElem.ImageElement.ColorMaps = b.GetImageColorMapTable(appData.Image)
            imageTextElem.ImageHAlign = appData.ImageHAlign
            imageTextElem.ImageVAlign = appData.ImageVAlign
            imageTextElem.TextHAlign = appData.TextHAlign
            imageTextElem.TextVAlign = appData.TextVAlign

            ' The image comes from the control's ImageList when the appearance refers to one.
            ' ScaleImage.Always scales it to the size the control reports.
            imageTextElem.Image = appData.GetImage(b.ImageList)
            imageTextElem.ScaledImageSize = b.GetImageSize(appData)
            imageTextElem.ScaleImage = ScaleImage.Always


            ' All child layout starts inside the button borders. Each step below narrows this
            ' rectangle before it is given to the single child.
            Dim childRect As Rectangle = Me.RectInsideButtonBorders

            ' Inflate(-2, -2) takes 2 pixels off every side to leave room for the focus rectangle.
            ' For example, a 100x30 inner area at (2,2) becomes 96x26 at (4,4).
            If b.AcceptsFocus AndAlso b.ShowFocusRect Then
                childRect.Inflate(-2, -2)
            End If

            ' if drawing both subitems reduce the width of the
            ' first item by the width of the arrow
            If Not b.HasSplitDropDownButton Then
                childRect.Width = childRect.Width - 13
            End If

            imageTextElem.Rect = childRect

            Me.ChildElements.Add(imageTextElem)
        End Sub

#End Region 'PositionChildElements

#Region "DrawFocus"

        ''' <summary>
        ''' Draws the focus into UIElement's region. The default implementation calls DrawFocusRectangle method of the draw 
        ''' params which draws the focus rectangle inside this UIElement's area in the center. Classes derived from UIElement 
        ''' should override this method to draw the focus rectangle in the appropriate location. For example, ButtonUIElementBase 
        ''' overrides this method to draw the focus rectangle inside the button borders.
        ''' </summary>
        ''' <param name="drawParams">The drawing information. This parameter cannot be null.
        ''' <b>Note:</b> this parameter is passed by reference so 
        ''' any changes made to it will be passed to the others.</param>
        ''' <seealso cref="DrawChildElement"></seealso>
        ''' <seealso cref="ISupportFocusLine"></seealso>
        ''' <remarks>
        ''' <para class="body">Note that this method if called only when this UIElement is exposing <see cref="ISupportFocusLine"></see>
        ''' interface by overriding <see cref="UIElement.GetContext"></see>.
        ''' </para>
        ''' </remarks>
        Protected Overrides Sub DrawFocus(ByRef drawParams As UIElementDrawParams)
            If Not Me.ImageRegion Is Nothing AndAlso Not Me.ImageRegion.Region Is Nothing Then
                MyBase.DrawFocus(drawParams)
            Else
                ' Without an image region, the focus rectangle sits 1 pixel inside the button
                ' borders.
                Dim focusRect As Rectangle = Me.RectInsideButtonBorders
                focusRect.Inflate(-1, -1)

                drawParams.DrawFocusRectangle(focusRect)
            End If
        End Sub
#End Region 'DrawFocus

#Region "OnMouseUp"

        ' In ButtonUIElementBase we check for these events and don't 
        ' click the button. We do want to call DropDown on the SplitButton
        ' or the drop down button of the control.
        Protected Overrides Function OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs) As Boolean
            ' Both values are read before the base call because the base resets the pressed state.
            ' Afterwards IsMouseDownAndOver no longer shows whether the release completed a press.
            Dim isMouseDown As Boolean = Me.IsMouseDownAndOver
            Dim wasEnabled As Boolean = Me.Enabled

            Dim handled As Boolean = MyBase.OnMouseUp(e)

            ' In split style, releasing over the main part after pressing it raises Click through
            ' InvokeClick and reports the event as handled. The drop-down arrow opens the popup
            ' instead.
            If wasEnabled Then
                Debug.Assert(Me.IsMouseDownAndOver = False, "Isn't this button supposed to be reset after click?")
                ' Can't click disabled buttons.
                If isMouseDown AndAlso Me.SplitButton.HasSplitDropDownButton Then
                    Me.SplitButton.InvokeClick()
                    Return True
                End If
            End If

            ' Children are laid out again because the display state, and with it the shadow image,
            ' has changed.
            Me.DirtyChildElements()

            ' Returns True whenever the element was enabled when the release arrived, whether or
            ' not the base handled it.
            Return wasEnabled OrElse handled
        End Function

#End Region

#Region "Reset"

        ''' <summary>
        ''' Public entry to the protected ResetButtonState, so the control's Space handling can
        ''' release the pressed look.
        ''' </summary>
        Public Sub Reset()
            Me.ResetButtonState()
        End Sub

#End Region

#End Region 'Public

#End Region 'Methods

#Region "Protected Methods"

#Region "DrawForeground"

        ''' <summary>
        ''' The arrow is drawn here only in DropDownButtonOnly style. In split style the separate
        ''' drop-down element draws it.
        ''' </summary>
        Protected Overrides Sub DrawForeground(ByRef drawParams As UIElementDrawParams)
            'drawing the drop down button
            Dim arrowRect As Rectangle = Me.RectInsideButtonBorders

            Dim b As UltraDropDownButton = Me.SplitButton

            If Nothing Is b OrElse b.HasSplitDropDownButton Then
                Debug.Assert(Not Nothing Is b)
                Return
            End If

            ' Only AcceptsFocus is checked here, while PositionChildElements also checks
            ' ShowFocusRect before insetting.
            If b.AcceptsFocus Then
                arrowRect.Inflate(-2, -2)
            End If

            ' The arrow takes the rightmost 13 pixels. For example, an inner area at X=2 with
            ' Width=140 is inset to X=4, Width=136, and the arrow then sits at X=127 with
            ' Width=13.
            arrowRect.X = arrowRect.Right - 13
            arrowRect.Width = 13

            ' The offset moves the arrow according to state and style, so the arrow can shift when
            ' the button shows pressed.
            Dim imageOffset As Size = Infragistics.Win.DrawCache.GetButtonImageOffset(Me.ButtonDisplayState, Me.ButtonStyle, Me.ButtonType)
            drawParams.DrawArrowIndicator(System.Windows.Forms.ScrollButton.Down, arrowRect, arrowRect.Size, imageOffset, False, False, False)
        End Sub

#End Region

#End Region

#Region "ISyncronizableToolUIElement Property Overrides"

        ' Implemented IsAccessibleElement and AccessibilityInstance.
        '
        Public Overrides ReadOnly Property IsAccessibleElement() As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property AccessibilityInstance() As System.Windows.Forms.AccessibleObject
            Get
                ' Stays Nothing, and is tried again on the next call, while the element is not
                ' hosted by an UltraDropDownButton.
                If Nothing Is Me.cachedAccessibleObject Then
                    Dim dropDownButton As UltraDropDownButton = TryCast(Me.Control, UltraDropDownButton)
                    If Nothing IsNot dropDownButton Then
                        Me.cachedAccessibleObject = dropDownButton.CreateAccessibilityInstance(Me)
                    End If
                End If

                Return Me.cachedAccessibleObject
            End Get
        End Property

        ''' <summary>
        ''' SplitButtonUIElement class accessible object
        ''' </summary>
        Public Class SplitButtonUIElementAccessibleObject
            Inherits UIElementAccessibleObject

            ''' <summary>
            ''' The element associated with this accessible object
            ''' </summary>
            Private ownerElement As SplitButtonUIElement = Nothing

            ''' <summary>
            ''' SplitButtonUIElement class accessible object object
            ''' </summary>
            ''' <param name="splitButtonUIElement">UIElement which is associated with this system accessible object</param>
            Public Sub New(ByVal splitButtonUIElement As SplitButtonUIElement)
                ' No fixed name is given here; Name falls back to the control text.
                MyBase.New(splitButtonUIElement, System.Windows.Forms.AccessibleRole.PushButton)

                If Nothing Is splitButtonUIElement Then
                    Throw New ArgumentNullException("splitButtonUIElement")
                End If

                Me.ownerElement = splitButtonUIElement
            End Sub

            ''' <summary>
            ''' Get or set object name
            ''' </summary>
            Public Overrides Property Name() As String
                Get
                    Dim baseName As String = MyBase.Name

                    ' An explicitly set name wins. An empty name counts as unset, and the
                    ' control's Text is used instead.
                    If (Not baseName Is Nothing) AndAlso (baseName.Length > 0) Then
                        Return baseName
                    End If

                    Dim dropDownButton As UltraDropDownButton = TryCast(Me.ownerElement.Control, UltraDropDownButton)
                    If Not dropDownButton Is Nothing Then
                        Return dropDownButton.Text
                    End If

                    ' Without a hosting UltraDropDownButton there is no name.
                    Return Nothing
                End Get
                Set(ByVal value As String)
                    MyBase.Name = value
                End Set
            End Property

            ''' <summary>
            ''' Get accessible object for the specified navigation direction
            ''' </summary>
            ''' <param name="navdir">Navigation direction</param>
            ''' <returns>AccessibleObject</returns>
            Public Overrides Function Navigate(ByVal navdir As System.Windows.Forms.AccessibleNavigation) As System.Windows.Forms.AccessibleObject

                Select Case navdir

                    ' Moving forward from the main button goes to the right neighbour, which is
                    ' the arrow.
                    Case AccessibleNavigation.Next
                        Return MyBase.Navigate(System.Windows.Forms.AccessibleNavigation.Right)

                    Case Else
                        Return MyBase.Navigate(navdir)

                End Select


            End Function

            ''' <summary>
            ''' Accessible object state
            ''' </summary>
            Public Overrides ReadOnly Property State() As System.Windows.Forms.AccessibleStates
                Get
                    Dim states As AccessibleStates = Nothing

                    Dim dropDownButton As UltraDropDownButton = TryCast(Me.ownerElement.Control, UltraDropDownButton)

                    If Nothing Is dropDownButton Then
                        Return states
                    End If

                    ' Unavailable takes precedence: a disabled control never also reports
                    ' Invisible.
                    If Not dropDownButton.Enabled Then
                        states = states Or AccessibleStates.Unavailable
                    ElseIf Not dropDownButton.Visible Then
                        states = states Or AccessibleStates.Invisible
                    End If

                    ' Offscreen is added whenever the accessible bounds are empty, regardless of
                    ' enabled or visible.
                    If Me.Bounds.IsEmpty Then
                        states = states Or AccessibleStates.Offscreen
                    End If

                    Return states
                End Get
            End Property

        End Class

#End Region

    End Class

End Namespace
