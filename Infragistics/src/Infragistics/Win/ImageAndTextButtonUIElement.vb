' Draws a push button with an image and text, and acts as its own image-and-text provider. The
' Provider override returns the element itself. The child image-and-text element built by the base
' class therefore asks this object, through the IUIElementImageAndTextProvider methods, for its
' image, text, paddings, placement and shadow settings. Each property setter stores the value and,
' only when it differs from the old one, either invalidates the element or dirties its child
' elements; most skip that step while IsDrawing is True. The shadow flag is recomputed from button
' style and state when appearance is resolved, when state or check state changes, and when
' children are positioned. OnClick raises the click event itself only for non-toggle buttons
' clicked with the left button.
Imports Infragistics.Shared

Imports System.Drawing
Imports System.Windows.Forms
Imports System.ComponentModel

Namespace Infragistics.Win

    ''' <summary>
    ''' Class for a pushbutton with image and text.
    ''' </summary>
    Partial Public Class ImageAndTextButtonUIElement
        Inherits ImageAndTextButtonUIElementBase

        Implements IUIElementImageAndTextProvider, IUIElementProvider

        ''' <summary>
        ''' Gets or sets whether the text is rotated.
        ''' </summary>
        Public Property RotateText() As Boolean
            Get
                Return m_rotateText
            End Get
            Set(ByVal value As Boolean)
                ' Returning on an unchanged value stops repeated assignments from causing needless
                ' repaints, such as those VerifyShadowImageSetting makes on every state change;
                ' every setter in this class starts with the same check.
                If m_rotateText = value Then
                    Return
                End If

                m_rotateText = value
                ' While a paint is in progress the new value is only stored, and the painting code
                ' reads it through the provider method RotateText.
                If IsDrawing Then
                    Return
                End If

                ' This change only invalidates, whereas UseTextPlacement, Image, ShadowImage,
                ' Padding and TextPlacement dirty the child elements instead.
                Me.Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Read by the child element through the provider method UseTextPlacement; PaneUIElement
        ''' sets it to False on sliding group buttons, and the field defaults to False.
        ''' </summary>
        Public Property UseTextPlacement() As Boolean
            Get
                Return m_useTextPlacement
            End Get
            Set(ByVal value As Boolean)
                If m_useTextPlacement = value Then
                    Return
                End If

                m_useTextPlacement = value
                If IsDrawing Then
                    Return
                End If

                ' Unlike RotateText, a change here dirties the child elements rather than just
                ' repainting.
                Me.DirtyChildElements()
            End Set
        End Property

        ''' <summary>
        ''' Returned through GetPadding; the setter differs from most here in that a change dirties
        ''' the child elements even during drawing, passing False as the argument only while
        ''' IsDrawing is True.
        ''' </summary>
        Public Property Padding() As Size
            Get
                Return m_padding
            End Get
            Set(ByVal value As Size)
                If m_padding = value Then
                    Return
                End If

                m_padding = value
                Me.DirtyChildElements(Not Me.IsDrawing)
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets if to reserve space for a shadow if the ShadowImage property is true.
        ''' </summary>
        Public Property ReserveShadowSpace() As Boolean
            Get
                ' The provider method ReserveShadowSpace returns the backing field directly, so it
                ' sees the same value as this getter.
                Return m_reserveShadowSpace
            End Get
            Set(ByVal value As Boolean)
                If m_reserveShadowSpace = value Then
                    Return
                End If

                m_reserveShadowSpace = value

                If IsDrawing Then
                    Return
                End If

                Me.Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets if the Image should be drawn with a shadow.
        ''' </summary>
        Public Property ShadowImage() As Boolean
            Get
                Return m_shadowImage
            End Get
            Set(ByVal value As Boolean)
                ' VerifyShadowImageSetting assigns this property on state changes, so a caller's
                ' value can be overwritten. It is forced to False when IsShadowImageSupported is
                ' False, and follows the button state for the OfficeXP, Office2003 and
                ' VisualStudio2005 styles.
                If m_shadowImage = value Then
                    Return
                End If

                m_shadowImage = value
                If IsDrawing Then
                    Return
                End If

                ' Passes True to DirtyChildElements, while Padding and TextPlacement pass Not
                ' IsDrawing; here the call is skipped entirely during drawing.
                Me.DirtyChildElements(True)
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the location where the text would be relative to the image.
        ''' </summary>
        Public Property TextPlacement() As TextPlacement
            Get
                Return m_textPlacement
            End Get
            Set(ByVal value As TextPlacement)
                If m_textPlacement = value Then
                    Return
                End If

                m_textPlacement = value
                ' Like Padding, a placement change dirties the child elements even while drawing,
                ' with the argument False during a paint.
                Me.DirtyChildElements(Not Me.IsDrawing)
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the size to display the image at when the image is scaled.
        ''' </summary>
        Public Property ScaledImageSize() As Size
            Get
                Return scaledSize
            End Get
            Set(ByVal value As Size)
                ' Size compares by value, so assigning an equal width and height does nothing.
                If scaledSize = value Then
                    Return
                End If

                scaledSize = value
                If IsDrawing Then
                    Return
                End If

                Me.Invalidate()
            End Set
        End Property

        '
        ' PUBLIC PROPERTIES
        '

        '''<summary>
        ''' Gets or sets the image for the ImageButton.
        '''</summary>
        '''<value>An image.</value>
        '''<seealso cref="ImagePadding">ImagePadding Property</seealso>
        Public Property Image() As Image
            Get
                Return Me.m_image
            End Get

            Set(ByVal value As Image)
                ' Compared by reference with Is, so assigning a different Image object counts as a
                ' change even if it shows the same picture.
                If Me.m_image Is value Then
                    Return
                End If
                Me.m_image = value

                If Me.IsDrawing Then
                    Return
                End If
                ' An image change dirties the child elements, while ImagePadding and ScaleImage
                ' changes only invalidate.
                Me.DirtyChildElements()

            End Set
        End Property

        '''<summary>
        ''' Gets or sets the padding around the image.
        '''</summary>
        '''<value>A Size.</value>
        '''<seealso cref="Image">Image Property</seealso>
        Public Property ImagePadding() As Size
            Get
                Return Me.m_imagePadding
            End Get

            Set(ByVal value As Size)
                If Me.m_imagePadding = value Then
                    Return
                End If
                Me.m_imagePadding = value
                If Me.IsDrawing Then
                    Return
                End If
                Me.Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets how the associated image is surfaced.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">Gets or sets how the associated image is scaled, if at all.  If the image is a bitmap, this property can be used to stretch or scale the bitmap to a specific pixel size.</p>
        ''' </remarks>
        ''' <seealso cref="Image"/>
        Public Property ScaleImage() As ScaleImage
            Get
                Return Me.m_scaleImage
            End Get
            Set(ByVal value As ScaleImage)
                If Me.m_scaleImage = value Then
                    Return
                End If
                Me.m_scaleImage = value
                If Me.IsDrawing Then
                    Return
                End If
                Me.Invalidate()
            End Set
        End Property

        '''<summary>
        ''' Gets or sets text for the ImageButton.
        '''</summary>
        '''<value>A string.</value>
        '''<seealso cref="TextPadding">TextPadding Property</seealso>
        Public Property Text() As String
            Get
                Return Me.m_text
            End Get
            Set(ByVal value As String)
                ' String.Equals accepts Nothing on either side without throwing and compares
                ' ordinally and case-sensitively, so a change of letter case alone triggers a
                ' repaint.
                If String.Equals(Me.m_text, value) Then
                    Return
                End If
                Me.m_text = value
                If Me.IsDrawing Then
                    Return
                End If
                Me.Invalidate()
            End Set
        End Property

        '''<summary>
        ''' Gets or sets the padding between the text and button's border.
        '''</summary>
        '''<value>A Size.</value>
        '''<seealso cref="Text">Text Property</seealso>
        Public Property TextPadding() As Size
            Get
                Return Me.m_textPadding
            End Get

            Set(ByVal value As Size)
                If Me.m_textPadding = value Then
                    Return
                End If
                Me.m_textPadding = value
                If Me.IsDrawing Then
                    Return
                End If
                Me.Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the mnemonic prefix displayed in the button.
        ''' </summary>
        Public Property HotkeyPrefix() As System.Drawing.Text.HotkeyPrefix
            Get
                Return Me.hotkey
            End Get

            Set(ByVal value As System.Drawing.Text.HotkeyPrefix)
                If Me.hotkey = value Then
                    Return
                End If
                Me.hotkey = value
                If Me.IsDrawing Then
                    Return
                End If
                Me.Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets whether the text is displayed in more then one line.
        ''' </summary>
        Public Property MultiLine() As Boolean
            Get
                Return Me.m_multiLine
            End Get
            Set(ByVal value As Boolean)
                If Me.m_multiLine = value Then
                    Return
                End If
                Me.m_multiLine = value
                If Me.IsDrawing Then
                    Return
                End If
                Me.Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets whether the text is displayed vertically.
        ''' </summary>
        Public Property Vertical() As Boolean
            Get
                Return Me.m_vertical
            End Get
            Set(ByVal value As Boolean)
                If Me.m_vertical = value Then
                    Return
                End If
                Me.m_vertical = value
                If Me.IsDrawing Then
                    Return
                End If
                Me.Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets whether to wraps text that reaches the edge of the button.
        ''' </summary>
        Public Property WrapText() As Boolean
            Get
                Return Me.m_wrapText
            End Get
            Set(ByVal value As Boolean)
                If Me.m_wrapText = value Then
                    Return
                End If
                Me.m_wrapText = value
                If Me.IsDrawing Then
                    Return
                End If
                Me.Invalidate()
            End Set
        End Property

        '
        ' MEMBER VARIABLES
        '

        Private m_textPlacement As TextPlacement
        Private scaledSize As Size
        Private m_image As Image
        Private m_imagePadding As Size
        Private m_scaleImage As Infragistics.Win.ScaleImage
        Private m_text As String
        Private hotkey As System.Drawing.Text.HotkeyPrefix
        Private m_wrapText As Boolean
        Private m_vertical As Boolean
        Private m_multiLine As Boolean
        Private m_textPadding As Size
        Private m_shadowImage As Boolean
        Private m_padding As Size
        ''' <summary>
        ''' Like the other Boolean fields this defaults to False; the enum fields start at their
        ''' zero value and the Size fields at zero width and height.
        ''' </summary>
        Private m_reserveShadowSpace As Boolean


        Private m_useTextPlacement As Boolean

        '
        ' MISC FUNCTIONS
        '

        ''' <summary>
        ''' Specifies the provider for this ImageButtonUIElement object.
        ''' </summary>
        Protected Overrides ReadOnly Property Provider() As IUIElementImageAndTextProvider
            Get
                ' Returning Me makes this element the provider that the base class hands to the
                ' child image-and-text element each time ImageAndTextElement is read. The provider
                ' methods at the end of this class are therefore what that child calls.
                Return Me
            End Get
        End Property

        ''' <summary>
        ''' Derived classes can return False to keep ShadowImage permanently off;
        ''' VerifyShadowImageSetting checks this first.
        ''' </summary>
        Protected Overridable ReadOnly Property IsShadowImageSupported() As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' For styles other than the three tested below this returns without changing anything, so
        ''' a caller's ShadowImage value then persists.
        ''' </summary>
        Private Sub VerifyShadowImageSetting()
            If Not IsShadowImageSupported Then
                Me.ShadowImage = False
                Exit Sub
            End If

            If Me.ButtonStyle = UIElementButtonStyle.OfficeXPToolbarButton Then
                ' True only when ButtonState is exactly MouseOver or exactly MouseDown, and the
                ' shadow then follows Enabled. For example, OfficeXP style in state MouseOver with
                ' Enabled True gives ShadowImage True; any other state gives False.
                If (Me.ButtonState = UIElementButtonState.MouseOver AndAlso Me.ButtonState <> UIElementButtonState.MouseDown) OrElse (Me.ButtonState <> UIElementButtonState.MouseOver AndAlso Me.ButtonState = UIElementButtonState.MouseDown) Then
                    Me.ShadowImage = Me.Enabled
                    Exit Sub
                End If
                Me.ShadowImage = False
            ElseIf Me.ButtonStyle = UIElementButtonStyle.Office2003ToolbarButton OrElse Me.ButtonStyle = UIElementButtonStyle.VisualStudio2005Button Then
                ' Office2003 and VisualStudio2005 styles never show the shadow, whatever the
                ' state.
                Me.ShadowImage = False
            End If
        End Sub

        ''' <summary>
        ''' The shadow is verified before any colors are chosen. For the OfficeXP style, a pressed
        ''' state button uses the mouse-down color while hovered or pressed and the pressed-state
        ''' color otherwise; other buttons use the mouse-down or mouse-over colors, in that
        ''' priority.
        ''' </summary>
        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            VerifyShadowImageSetting()
            If Me.ButtonStyle = UIElementButtonStyle.OfficeXPToolbarButton Then
                Dim highlightSet As Boolean = True
                If Me.IsStateButtonDown Then
                    If Me.IsMouseOver OrElse Me.IsMouseDown Then
                        appearance.BackColor = XPItemColor.HighlightMouseDown
                    Else
                        appearance.BackColor = XPItemColor.HighlightStateToolPressed
                    End If
                ElseIf Me.IsMouseDown Then
                    appearance.BackColor = XPItemColor.HighlightMouseDown
                ElseIf Me.IsMouseOver Then
                    appearance.BackColor = XPItemColor.HighlightMouseOver
                Else
                    highlightSet = False
                End If
                ' The highlight is drawn without a gradient. Removing BackColor and
                ' BackGradientStyle from requestedProps tells the base call and any later
                ' resolution that these two properties no longer need a value.
                If highlightSet Then
                    appearance.BackGradientStyle = GradientStyle.None
                    requestedProps = requestedProps And (Not (AppearancePropFlags.BackColor Or AppearancePropFlags.BackGradientStyle))
                End If
            End If

            ' The base InitAppearance returns without doing anything when UseDefaultAppearance is
            ' False, but the highlight above has already been applied in that case.
            MyBase.InitAppearance(appearance, requestedProps)
        End Sub

        Protected Overrides Sub OnButtonStateChange()
            ' The base notification runs first, then the shadow flag is recomputed for the new
            ' state; OnCheckStateChange uses the same order.
            MyBase.OnButtonStateChange()
            VerifyShadowImageSetting()
        End Sub

        Protected Overrides Sub OnCheckStateChange()
            MyBase.OnCheckStateChange()
            VerifyShadowImageSetting()
        End Sub

        Protected Overrides Sub PositionChildElements()
            ' The shadow is settled before the base clears and re-adds the child element, so
            ' layout sees the final value.
            VerifyShadowImageSetting()
            MyBase.PositionChildElements()
        End Sub

        Protected Overrides Sub OnClick()
            ' leftButtonDown is read before MyBase.OnClick, so the decision below uses the value
            ' as it was when the click arrived, even if the base call changes it.
            Dim wasLeftButtonDown As Boolean = Me.leftButtonDown
            MyBase.OnClick()
            ' Toggle buttons never reach FireClickEvent from this override, whichever mouse button
            ' was used.
            If wasLeftButtonDown AndAlso Me.ButtonType <> UIElementButtonType.Toggle Then
                Me.FireClickEvent()
            End If
        End Sub

#Region "IUIElementProvider"

        'Just providing implementation for the interface so we dont inherit base members
        '
        Private Function GetBorderSides(ByVal element As UIElement) As System.Windows.Forms.Border3DSide Implements IUIElementProvider.GetBorderSides
            ' These answer for the element itself: border sides All with style None, and Nothing
            ' for the cursor.
            Return System.Windows.Forms.Border3DSide.All
        End Function

        Private Function GetBorderStyle(ByVal element As UIElement) As UIElementBorderStyle Implements IUIElementProvider.GetBorderStyle
            Return UIElementBorderStyle.None
        End Function

        Private Function GetCursor(ByVal element As UIElement) As System.Windows.Forms.Cursor Implements IUIElementProvider.GetCursor
            Return Nothing
        End Function

        Private Sub InitElementAppearance(ByVal element As UIElement, ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags) Implements IUIElementProvider.InitElementAppearance
            ' With default appearance on and an Appearance set, that appearance is merged first
            ' and style-based values are added by InitAppearance afterwards; InitAppearance runs
            ' even when UseDefaultAppearance is False.
            If Me.UseDefaultAppearance AndAlso Not Me.Appearance Is Nothing Then
                Me.Appearance.MergeData(appearance, requestedProps)
            End If

            InitAppearance(appearance, requestedProps)
        End Sub

#End Region 'IUIElementProvider

#Region "IUIElementImageAndText"

        ''' <summary>
        ''' Each provider method below ignores its element argument and returns this button's own
        ''' setting, so every element that asks this provider gets the same values.
        ''' </summary>
        Private Function IUIElementImageAndTextProvider_ReserveShadowSpace(ByVal element As ImageAndTextUIElement) As Boolean Implements IUIElementImageAndTextProvider.ReserveShadowSpace
            Return Me.m_reserveShadowSpace
        End Function

        Private Function IUIElementImageAndTextProvider_ShadowImage(ByVal element As ImageAndTextUIElement) As Boolean Implements IUIElementImageAndTextProvider.ShadowImage
            Return Me.ShadowImage
        End Function

        Private Function GetScaledImageSize(ByVal element As ImageAndTextUIElement) As Size Implements IUIElementImageAndTextProvider.GetScaledImageSize
            Return Me.ScaledImageSize
        End Function

        Private Function GetTextPlacement(ByVal element As ImageAndTextUIElement) As TextPlacement Implements IUIElementImageAndTextProvider.GetTextPlacement
            Return Me.TextPlacement
        End Function

        Private Function IUIElementImageAndTextProvider_ScaleImage(ByVal element As ImageAndTextUIElement) As ScaleImage Implements IUIElementImageAndTextProvider.ScaleImage
            Return Me.ScaleImage
        End Function


        Private Function GetImage(ByVal element As ImageAndTextUIElement) As System.Drawing.Image Implements IUIElementImageAndTextProvider.GetImage
            Return Me.Image
        End Function


        Private Function GetText(ByVal element As ImageAndTextUIElement) As String Implements IUIElementImageAndTextProvider.GetText
            Return Me.Text
        End Function

        Private Function IsMultiLine(ByVal element As ImageAndTextUIElement) As Boolean Implements IUIElementImageAndTextProvider.IsMultiLine
            Return Me.MultiLine
        End Function

        Private Function GetTextPadding(ByVal element As ImageAndTextUIElement) As System.Drawing.Size Implements IUIElementImageAndTextProvider.GetTextPadding
            Return Me.TextPadding
        End Function

        Private Function GetImagePadding(ByVal element As ImageAndTextUIElement) As System.Drawing.Size Implements IUIElementImageAndTextProvider.GetImagePadding
            Return Me.ImagePadding
        End Function

        Private Sub AdjustTextDisplayRect(ByVal element As ImageAndTextUIElement, ByRef displayRect As System.Drawing.Rectangle) Implements IUIElementImageAndTextProvider.AdjustTextDisplayRect
            ' The offset comes from DrawCache, looked up by state, style and type, so the content
            ' can shift between states. For example, an offset of (1, 1) moves a rect at (10, 5)
            ' to (11, 6). ButtonStyle is overridable, so a subclass's style choice feeds into this
            ' lookup.
            Dim textOffset As Size = DrawCache.GetButtonTextOffset(Me.ButtonState, Me.ButtonStyle, Me.ButtonType)
            displayRect.Offset(textOffset.Width, textOffset.Height)
        End Sub

        Private Sub AdjustImageDisplayRect(ByVal element As ImageAndTextUIElement, ByRef displayRect As System.Drawing.Rectangle) Implements IUIElementImageAndTextProvider.AdjustImageDisplayRect
            ' The same adjustment is made for the image rect, using the image offset lookup
            ' instead of the text one.
            Dim offset As Size = DrawCache.GetButtonImageOffset(Me.ButtonState, Me.ButtonStyle, Me.ButtonType)
            displayRect.Offset(offset.Width, offset.Height)
        End Sub

        Private Function IsVertical(ByVal element As ImageAndTextUIElement) As Boolean Implements IUIElementImageAndTextProvider.IsVertical
            Return Me.Vertical
        End Function

        Private Function IUIElementImageAndTextProvider_HotkeyPrefix(ByVal element As Infragistics.Win.ImageAndTextUIElement) As System.Drawing.Text.HotkeyPrefix Implements Infragistics.Win.IUIElementImageAndTextProvider.HotkeyPrefix
            Return Me.HotkeyPrefix
        End Function

        Private Function IUIElementImageAndTextProvider_WrapText(ByVal element As Infragistics.Win.ImageAndTextUIElement) As Boolean Implements Infragistics.Win.IUIElementImageAndTextProvider.WrapText
            Return Me.WrapText
        End Function

        Private Function GetPadding(ByVal element As ImageAndTextUIElement) As Size Implements IUIElementImageAndTextProvider.GetPadding
            Return Me.Padding
        End Function

        Private Function IUIElementImageAndTextProvider_UseTextPlacement(ByVal element As ImageAndTextUIElement) As Boolean Implements IUIElementImageAndTextProvider.UseTextPlacement
            Return Me.m_useTextPlacement
        End Function

        Private Function IUIElementImageAndTextProvider_RotateText(ByVal element As ImageAndTextUIElement) As Boolean Implements IUIElementImageAndTextProvider.RotateText
            Return Me.m_rotateText
        End Function

#End Region 'IUIElementImageAndText

        ''' <summary>
        ''' Backs RotateText and defaults to False; it is declared after the provider methods but
        ''' used throughout the class.
        ''' </summary>
        Private m_rotateText As Boolean
    End Class
End Namespace
