' Renders an UltraButton as a push button by reusing the scroll-button element, which supplies
' pressed state, mouse capture and the auto-repeat timer, while its own DrawForeground override
' suppresses the arrow. On each layout pass, PositionChildElements copies the owning UltraButton's
' settings and resolved appearance into one lazily created ImageAndTextUIElementEx child that
' draws the text and image. InitAppearance lets the button resolve appearance before the base
' fills the rest. Clicks are forwarded to the button's InvokeClick. When an image region is set,
' both theme drawing and the focus rectangle change to follow the child's content.
Option Strict On

Imports System.Drawing
Imports Infragistics.Win

Namespace Infragistics.Win.Misc

#Region " UltraButtonUIElement "

    Public Class UltraButtonUIElement
        Inherits ScrollButtonUIElement

#Region " Member Variables "

        ''' <summary>
        ''' Backs both Style and the ButtonStyle override. It stays Default until
        ''' PositionChildElements copies ButtonStyleResolved from the button.
        ''' </summary>
        Private _style As UIElementButtonStyle = UIElementButtonStyle.Default

#End Region

#Region " Constructor "

        Public Sub New(ByVal parent As UltraButtonControlUIElement)
            ' The base constructor needs a scroll direction, so Up is passed. DrawForeground is
            ' overridden to do nothing, so the arrow for that direction is never drawn.
            MyBase.New(parent, System.Windows.Forms.ScrollButton.Up)
        End Sub

#End Region

#Region " Properties / Methods "

        Public Overrides ReadOnly Property ButtonStyle() As UIElementButtonStyle
            Get
                Return Me._style
            End Get
        End Property

        Public Property Style() As UIElementButtonStyle
            Get
                Return Me._style
            End Get
            Set(ByVal Value As UIElementButtonStyle)
                ' PositionChildElements assigns Style on every pass, so this equality check stops
                ' an unchanged value from dirtying the children again.
                If Me._style = Value Then
                    Return
                End If

                Me._style = Value

                ' If we are drawing, we don't want to create a new image and text element
                If Not Me.IsDrawing Then
                    Me.DirtyChildElements()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Created on first access and reused afterwards. The same instance is removed from and
        ''' re-added to ChildElements on each layout pass.
        ''' </summary>
        Private _imageAndTextElement As ImageAndTextUIElementEx = Nothing
        Public ReadOnly Property ImageAndTextElement() As ImageAndTextUIElementEx
            Get
                If Me._imageAndTextElement Is Nothing Then
                    Me._imageAndTextElement = New ImageAndTextUIElementEx(Me)
                End If
                Return Me._imageAndTextElement
            End Get
        End Property

        Public ReadOnly Property Button() As UltraButton
            Get
                ' TryCast yields Nothing when the owning control is not an UltraButton, so callers
                ' here check for that before using it.
                Return TryCast(MyBase.Control, UltraButton)
            End Get
        End Property

        Protected Overrides ReadOnly Property DrawsFocusRect() As Boolean
            Get
                Dim btn As UltraButton = Me.Button
                If btn IsNot Nothing Then
                    ' A focus rectangle is drawn only while the button has focus and ShowFocusRect
                    ' is on.
                    Return btn.Focused AndAlso btn.ShowFocusRect
                End If

                ' If btn is nothing access the base implementation.
                Return MyBase.DrawsFocusRect
            End Get
        End Property

        Protected Overrides ReadOnly Property DefaultBackColor() As System.Drawing.Color
            Get
                Return Me.Button.BackColor
            End Get
        End Property

        Protected Overrides ReadOnly Property DefaultForeColor() As System.Drawing.Color
            Get
                Return Me.Button.ForeColor
            End Get
        End Property


        ''' <summary>
        ''' Rebuilds the child list from scratch on each call, re-reading every setting from the
        ''' button.
        ''' </summary>
        Protected Overrides Sub PositionChildElements()
            ' Clear the element list.
            '
            Me.ChildElements.Clear()

            Dim btn As UltraButton = Me.Button

            ' Without an UltraButton the element is left with no children.
            If btn Is Nothing Then
                Return
            End If

            Dim elem As ImageAndTextUIElementEx = Me.ImageAndTextElement

            Me.AutoScrollEnabled = btn.AutoRepeat

            Me.ReserveDefaultButtonArea = btn.ShowOutline

            ' ReserveDefaultButtonArea follows ShowOutline alone, so the outline space is kept
            ' even on a button that is not the default.
            Me.IsDefaultButton = btn.IsDefault AndAlso btn.ShowOutline

            ' If the button has an associated image region set it
            '
            Me.ImageRegion = btn.ImageRegion

            ' In the base class, AutoRepeatDelay is the interval between repeats, so the button's
            ' AutoRepeatInterval maps here. The base setter also re-times a running timer.
            Me.AutoRepeatDelay = btn.AutoRepeatInterval

            ' Initialize the button style
            '
            Me.Style = btn.ButtonStyleResolved

            ' Initialize the text
            '
            elem.Text = btn.Text

            ' The button's AutoRepeatDelay is the wait before the first repeat. The base stores it
            ' without touching a running timer, so it applies from the next StartTimer.
            Me.InitialAutoRepeatDelay = btn.AutoRepeatDelay

            ' The child draws no background; DrawsImageBackground returns True, so this element
            ' draws it instead.
            elem.DrawsImageBackground = False
            elem.DrawsBackColor = False

            elem.HotkeyPrefix = btn.HotkeyStyle


            elem.UseTextPlacement = False
            elem.WrapText = btn.WrapText

            elem.MultiLine = True
            elem.ReserveShadowSpace = btn.ReserveImageShadowSpace

            ' By default don't draw the image shadow.
            '
            elem.ShadowImage = elem.ReserveShadowSpace AndAlso (Me.IsMouseOver AndAlso Not Me.IsMouseDown)

            elem.Padding = btn.Padding


            ' AllRender asks for every rendering property, resolved through the InitAppearance
            ' override below.
            Dim appearance As New AppearanceData
            Dim flags As AppearancePropFlags = AppearancePropFlags.AllRender
            Me.InitAppearance(appearance, flags)

            ' The colour map table is chosen from the resolved image.
            elem.ImageElement.ColorMaps = btn.GetImageColorMapTable(appearance.Image)


            elem.ImageHAlign = appearance.ImageHAlign
            elem.ImageVAlign = appearance.ImageVAlign
            elem.TextHAlign = appearance.TextHAlign
            elem.TextVAlign = appearance.TextVAlign


            ' set Image
            '
            If TypeOf appearance.Image Is Image Then
                ' appearance.Image may hold something other than an Image. In that case it is
                ' resolved against the ImageList of an IImageListProvider control.
                elem.Image = CType(appearance.Image, Image)
            Else
                Dim controlElement As ControlUIElementBase = Me.ControlElement

                If controlElement IsNot Nothing Then
                    ' if the control is actually an imagelist provider, then get 
                    ' the image from it
                    '
                    If TypeOf controlElement.Control Is IImageListProvider Then
                        elem.Image = appearance.GetImage(CType(Me.Control, IImageListProvider).ImageList)

                        ' if the uielement's ultracontrol implements the IImageListProvider interface, 
                        ' then get the image from it
                        '
                    ElseIf TypeOf controlElement.UltraControl Is IImageListProvider Then
                        elem.Image = appearance.GetImage(CType(Me.ControlElement.UltraControl, IImageListProvider).ImageList)
                    End If
                Else
                    ' Cleared only when there is no control element. If a control element exists
                    ' but neither control is a provider, elem.Image keeps its value from an
                    ' earlier pass.
                    elem.Image = Nothing
                End If

            End If

            elem.ScaledImageSize = btn.GetImageSize(appearance)
            elem.ScaleImage = ScaleImage.Always

            ' Support AcceptsFocus
            '
            Dim elemRect As Rectangle = Me.RectInsideButtonBorders

            ' For example, a 100x30 inner rect becomes 96x26, offset by 2 on each side, leaving
            ' room for the focus rectangle.
            If btn.AcceptsFocus AndAlso btn.ShowFocusRect Then
                ' the focus rect should be inside the button's borders
                elemRect.Inflate(-2, -2)
            End If

            elem.Rect = elemRect

            Me.ChildElements.Add(elem)

        End Sub


        ''' <summary>
        ''' If an image region is present, False is returned, reporting that the theme did not draw
        ''' the button.
        ''' </summary>
        Protected Overrides Function DrawTheme(ByRef drawParams As UIElementDrawParams) As Boolean
            ' If the button has an associated region then don't attempt to draw
            ' it with the theme
            '
            If Not Me.ImageRegion Is Nothing AndAlso _
                    Not Me.ImageRegion.Region Is Nothing Then
                Return False
            End If

            Dim state As UIElementButtonState = Me.ButtonState

            Dim btn As UltraButton = Me.Button
            ' Without HotTracking, the mouse-over bit is dropped unless the button is pressed. A
            ' hovered but unpressed button then draws in its normal theme state.
            If btn IsNot Nothing AndAlso Not btn.HotTracking AndAlso Not Me.IsMouseDown Then
                ' Remove the mouse over bit
                state = state And (Not UIElementButtonState.MouseOver)
            End If

            Return XPThemes.Button.DrawPushButton(drawParams, Me.Rect, drawParams.InvalidRect, state, Me.IsDefaultButton)
        End Function

        Protected Overrides Sub DrawForeground(ByRef drawParams As UIElementDrawParams)
            'Do Nothing. This eliminates the arrow.
        End Sub


        Protected Overrides ReadOnly Property DrawsImageBackground() As Boolean
            Get
                Return True
            End Get
        End Property
        ''' <summary>
        ''' requestedProps is passed ByRef to both calls, so the base receives whatever the button's
        ''' resolution leaves in it.
        ''' </summary>
        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            If Not Me.Button Is Nothing Then
                Me.Button.ResolveAppearance(Me.ButtonState, appearance, requestedProps)
            End If

            ' Now let the base initialize the appearance.                        
            MyBase.InitAppearance(appearance, requestedProps)
        End Sub

        ''' <summary>
        ''' Returns False when there is no UltraButton; otherwise the click is delegated to the
        ''' button and True is returned.
        ''' </summary>
        Protected Overrides Function ButtonClick() As Boolean

            If Me.Button Is Nothing Then
                Return False
            End If

            Me.Button.InvokeClick()

            Return True
        End Function

        ''' <summary>
        ''' Uses two layouts. With an image region, the rectangle hugs the child's text area,
        ''' falling back to its image area. Otherwise, it sits just inside the button borders.
        ''' </summary>
        Protected Overrides Sub DrawFocus(ByRef drawParams As UIElementDrawParams)

            Dim focusRect As Rectangle
            If Not Me.ImageRegion Is Nothing _
                    AndAlso Not Me.ImageRegion.Region Is Nothing Then

                ' Until PositionChildElements has added the child, there is nothing to outline.
                If Not Me.ChildElements.Contains(Me.ImageAndTextElement) Then
                    Return
                End If

                ' Focus rect should be drawn using the text area.
                '
                If Me._imageAndTextElement.Text IsNot Nothing AndAlso Me._imageAndTextElement.Text.Length > 0 Then
                    focusRect = Me.ImageAndTextElement.TextElement.TextArea
                ElseIf Me._imageAndTextElement.Image IsNot Nothing Then
                    focusRect = Me.ImageAndTextElement.ImageElement.Rect
                Else
                    Return
                End If

                ' For example, a 40x12 text area gives a 42x14 focus rectangle.
                focusRect.Inflate(1, 1)
            Else
                ' The drawn rect does not include the border pen.
                focusRect = Me.RectInsideButtonBorders
                ' For example, a 96x26 inner rect gives a 94x24 focus rectangle.
                focusRect.Inflate(-1, -1)
            End If

            drawParams.DrawFocusRectangle(focusRect)

        End Sub

        ''' <summary>
        ''' Clears the pressed and hot state kept by the button base.
        ''' </summary>
        Public Sub Reset()
            Me.ResetButtonState()
        End Sub

        Protected Overrides ReadOnly Property IsButtonStyleMouseActive() As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Left empty so that pressing this element never moves focus to the control.
        ''' </summary>
        Protected Overrides Sub OnControlFocus(ByRef controlElement As ControlUIElementBase)
            ' We don't want the ultra button to take focus.
        End Sub


        ' override onmouseup and call the base implementation and then 
        ' dirty our child elements and return true so that the control
        ' won't let the mouse go
        Protected Overrides Function OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs) As Boolean

            ' Enabled is read before the base call, so the returned value depends on the state at
            ' the start of the mouse-up.
            Dim wasEnabled As Boolean = Me.Enabled

            Dim result As Boolean = MyBase.OnMouseUp(e)

            ' Dirtying the children makes the next layout re-read state that depends on the mouse,
            ' such as the image shadow.
            Me.DirtyChildElements()

            ' Only a disabled element passes the base result through; an enabled one always
            ' returns True.
            If Not wasEnabled Then
                Return result
            End If

            Return True
        End Function

#End Region

    End Class 'UltraButtonUIElement 

#End Region

End Namespace
