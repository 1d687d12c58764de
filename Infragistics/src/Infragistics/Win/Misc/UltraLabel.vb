Imports System
Imports System.ComponentModel
Imports Infragistics.[Shared]
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Drawing.Design
Imports System.Security.Permissions

Namespace Infragistics.Win.Misc
    ''' <summary>
    ''' Essentially a control that can have both an image and some text.
    ''' </summary>
    <ToolboxBitmap(GetType(UltraPopupControlContainer), "Label.UltraLabel.bmp")> _
    Public Class UltraLabel
        Inherits AutoSizeControlBase
        Implements IUltraLicensedComponent

#Region "Member Variables"

        ''' <summary>
        ''' Both borders default to None, and InnerBorderPadding defaults to no padding.
        ''' </summary>
        Private Const BorderStyleOuterDefault As Infragistics.Win.UIElementBorderStyle = Infragistics.Win.UIElementBorderStyle.None
        Private Const BorderStyleInnerDefault As Infragistics.Win.UIElementBorderStyle = Infragistics.Win.UIElementBorderStyle.None
        Private Shared ReadOnly InnerBorderPaddingDefault As Size = System.Drawing.Size.Empty

        Private validatedLicense As UltraLicense = Nothing

        Private borderStyleOuterValue As UIElementBorderStyle = UIElementBorderStyle.Default
        Private borderStyleInnerValue As UIElementBorderStyle = UIElementBorderStyle.Default

        Private controlElement As UltraLabelControlUIElement = Nothing
        Private innerBorderPaddingValue As System.Drawing.Size = InnerBorderPaddingDefault

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Initializes a new <see cref="UltraLabel"/> instance.
        ''' </summary>
        Public Sub New()
            ' The validated license is kept for the IUltraLicensedComponent.License property.
            Me.validatedLicense = Utilities.ValidateLicense(GetType(UltraLabel), Me)

            ' The label never takes focus itself. ProcessMnemonic passes focus to the next control
            ' instead.
            Me.SetStyle(ControlStyles.Selectable, False)

            Me.TabStop = False
        End Sub

#End Region

        Protected Overrides ReadOnly Property ControlUIElement() As ControlUIElementBase
            Get
                ' Recreate the element once it has been disposed so that a disposed
                ' element is no longer used, for example after the control has been
                ' removed from its parent.
                If Me.controlElement Is Nothing OrElse Me.controlElement.Disposed Then
                    Me.controlElement = New UltraLabelControlUIElement(Me)
                End If

                Return Me.controlElement
            End Get
        End Property

        <LocalizedCategory("LC_Appearance")> _
        <LocalizedDescription("LD_UltraLabel_P_BorderStyleInner")> _
        <DefaultValue(UIElementBorderStyle.Default)> _
        Public Property BorderStyleInner() As UIElementBorderStyle
            Get
                Return Me.borderStyleInnerValue
            End Get

            Set(ByVal value As UIElementBorderStyle)
                ' Setting the same value returns early, so no change notification is raised.
                If Me.borderStyleInnerValue = value Then
                    Return
                End If

                ' Undefined values are rejected before the field changes, so the stored style is
                ' always a defined enum member.
                If Not [Enum].IsDefined(GetType(UIElementBorderStyle), value) Then
                    Throw New InvalidEnumArgumentException(SR.GetString("LE__Exception_2"), CInt(value), GetType(UIElementBorderStyle))
                End If

                Me.borderStyleInnerValue = value

                Me.NotifyPropChange(LabelPropertyIds.BorderStyleInner)
            End Set
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <Browsable(False)> _
        Public ReadOnly Property BorderStyleInnerResolved() As UIElementBorderStyle
            Get
                ' Default maps to None, so a label shows no inner border unless one is set
                ' explicitly.
                Dim resolved As UIElementBorderStyle = Me.BorderStyleInner

                If resolved <> Infragistics.Win.UIElementBorderStyle.Default Then
                    Return resolved
                End If

                Return UIElementBorderStyle.None
            End Get
        End Property

        <LocalizedCategory("LC_Appearance")> _
        <LocalizedDescription("LD_UltraLabel_P_BorderStyleOuter")> _
        <DefaultValue(UIElementBorderStyle.Default)> _
        Public Property BorderStyleOuter() As UIElementBorderStyle
            Get
                Return Me.borderStyleOuterValue
            End Get

            Set(ByVal value As UIElementBorderStyle)
                If Me.borderStyleOuterValue = value Then
                    Return
                End If

                If Not [Enum].IsDefined(GetType(UIElementBorderStyle), value) Then
                    Throw New InvalidEnumArgumentException(SR.GetString("LE__Exception_2"), CInt(value), GetType(UIElementBorderStyle))
                End If

                Me.borderStyleOuterValue = value

                Me.NotifyPropChange(LabelPropertyIds.BorderStyleOuter)
            End Set
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <Browsable(False)> _
        Public ReadOnly Property BorderStyleOuterResolved() As UIElementBorderStyle
            Get
                ' Default maps to None, so a label shows no outer border unless one is set
                ' explicitly.
                Dim resolved As UIElementBorderStyle = Me.BorderStyleOuter

                If resolved <> Infragistics.Win.UIElementBorderStyle.Default Then
                    Return resolved
                End If

                Return UIElementBorderStyle.None
            End Get
        End Property

        Protected Overrides Function ProcessMnemonic(ByVal charCode As Char) As Boolean
            ' Returning False leaves the key for other controls when mnemonics are off or the
            ' label is disabled or hidden.
            If Not Me.UseMnemonic OrElse Not Me.Enabled OrElse Not Me.Visible Then
                Return False
            End If

            If Control.IsMnemonic(charCode, Me.Text) Then
                ' Assert the UI permission instead of demanding full trust so that
                ' the control works in partially trusted environments.
                Dim perm As UIPermission = New UIPermission(UIPermissionWindow.AllWindows)
                Try
                    perm.Assert()
                    ' Moves forward to the next control after the label in tab order, including
                    ' nested controls and ones with TabStop off, without wrapping.
                    Me.Parent.SelectNextControl(Me, True, False, True, False)
                Catch ex As System.Security.SecurityException
                End Try

                ' Control is definitely a mnemonic...do any necessary processing
                ' 
                Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' Gets/sets an additional padding around the label's text and image (default: no padding).
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">The <see cref="InnerBorderPadding"/> property is used to specify an extra blank area within the bounds of the control between the border, if any, and the label's text and image. You can think of this as a second padding area (the first being the <see cref="Padding"/> property).</p>
        ''' <p class="note"><b>Note:</b> If this property is set to <b>Size.Empty</b> (width = 0, height = 0) then no inner border padding will appear, and the designer will not serialize the value of the property.</p>
        ''' </remarks>
        ''' <seealso cref="Padding"/>
        ''' <seealso cref="BorderStyleInner"/>
        ''' <seealso cref="BorderStyleOuter"/>
        <LocalizedCategory("LC_Appearance")> _
        <LocalizedDescription("LD_UltraLabel_P_InnerBorderPadding")> _
        Public Property InnerBorderPadding() As System.Drawing.Size
            Get
                Return Me.innerBorderPaddingValue
            End Get
            Set(ByVal value As System.Drawing.Size)
                ' Setting the same value does nothing, and an invalid value is rejected before the
                ' field changes.
                If Me.innerBorderPaddingValue <> value Then
                    ' Make sure that the width and height are not negative.
                    If value.Width < 0 OrElse value.Height < 0 Then
                        Throw New ArgumentOutOfRangeException(SR.GetString("LE__Exception_2"), value, SR.GetString("LE__Exception_3"))
                    End If
                    Me.innerBorderPaddingValue = value

                    ' Notify of a property change so the designer and the layout
                    ' recognize the new padding.
                    '
                    Me.NotifyPropChange(LabelPropertyIds.InnerBorderPadding)
                End If
            End Set
        End Property


        Public Sub ResetInnerBorderPadding()
            ' Goes through the setter so the change notification is raised.
            Me.InnerBorderPadding = InnerBorderPaddingDefault
        End Sub

        Protected Function ShouldSerializeInnerBorderPadding() As Boolean
            ' The designer writes the value only when it differs from the default Size.Empty.
            Return Me.InnerBorderPadding <> InnerBorderPaddingDefault
        End Function


        ''' <summary>
        ''' Hidden from the designer and defaulting to False, matching the value set in the
        ''' constructor.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never)> _
        <Browsable(False)> _
        <DefaultValue(False)> _
        Public Shadows Property TabStop() As Boolean
            Get
                Return MyBase.TabStop
            End Get
            Set(ByVal value As Boolean)
                MyBase.TabStop = value
            End Set
        End Property

        ''' <summary>
        ''' A label takes no text input, so IME is disabled by default.
        ''' </summary>
        Protected Overrides ReadOnly Property DefaultImeMode() As ImeMode
            Get
                Return ImeMode.Disable
            End Get
        End Property

        <EditorBrowsable(EditorBrowsableState.Never)> _
        <Browsable(False)> _
        Public Shadows Property ImeMode() As ImeMode
            Get
                Return MyBase.ImeMode
            End Get
            Set(ByVal value As ImeMode)
                MyBase.ImeMode = value
            End Set
        End Property

        Protected Overrides ReadOnly Property DefaultSize() As System.Drawing.Size
            Get
                Return New System.Drawing.Size(100, 23)
            End Get
        End Property

        ''' <summary>
        ''' Used to determine the minimum size for the control.
        ''' </summary>
        Protected Overrides Function CalculatePreferredSize() As Size
            ' Return the size of the required image and text.
            '
            Dim minSize As Size = Me.RequiredImageAndTextSize
            Dim outerRes As UIElementBorderStyle = Me.BorderStyleOuterResolved

            Dim borders As UIElementBorderWidths
            If outerRes <> UIElementBorderStyle.None Then
                borders = DrawUtility.CalculateBorderWidths(outerRes, Border3DSide.All, Me.ControlUIElement)
                minSize.Width += borders.Left + borders.Right
                minSize.Height += borders.Top + borders.Bottom
            End If

            Dim innerRes As UIElementBorderStyle = Me.BorderStyleInnerResolved
            If innerRes <> UIElementBorderStyle.None Then
                borders = DrawUtility.CalculateBorderWidths(innerRes, Border3DSide.All, Me.ControlUIElement)
                minSize.Width += borders.Left + borders.Right
                minSize.Height += borders.Top + borders.Bottom
            End If

            If Not Me.InnerBorderPadding.IsEmpty Then
                minSize.Width += (Me.InnerBorderPadding.Width * 2)
                minSize.Height += (Me.InnerBorderPadding.Height * 2)
            End If

            Return minSize
        End Function

        ''' <summary>
        ''' Determines the width that is available for the image and text based on a given width of the control.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">The width available for the image and text will be affected by borders that are set via the <b>BorderStyle</b> property.</p>
        ''' </remarks>
        ''' <param name="width">Width of the control.</param>
        ''' <returns>The width available for the image and text, which is a subset of the control's full width.</returns>
        Protected Overrides Function CalculateWidthAvailable(ByVal width As Integer) As Integer
            Dim outerRes As UIElementBorderStyle = Me.BorderStyleOuterResolved
            Dim borders As UIElementBorderWidths
            If outerRes <> UIElementBorderStyle.None Then
                borders = DrawUtility.CalculateBorderWidths(outerRes, Border3DSide.All, Me.ControlUIElement)
                width -= borders.Left + borders.Right
            End If

            Dim innerRes As UIElementBorderStyle = Me.BorderStyleInnerResolved
            If innerRes <> UIElementBorderStyle.None Then
                borders = DrawUtility.CalculateBorderWidths(innerRes, Border3DSide.All, Me.ControlUIElement)
                width -= borders.Left + borders.Right
            End If

            If Not Me.InnerBorderPadding.IsEmpty Then
                width -= (Me.InnerBorderPadding.Width * 2)
            End If

            Return width
        End Function

        ''' <summary>
        ''' Specifies default values for the TextHAlign and TextVAlign appearance properties.
        ''' </summary>
        ''' <param name="appearance">The <b>AppearanceData</b> object to be populated.</param>
        ''' <param name="requestedProps">A bit array indicating which properties the appearance is being initialized for.</param>
        Protected Overrides Sub ResolveDefaultAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            ' Left and top are defaults only when unset and requested. Clearing the flag keeps the
            ' base call from setting them again.
            If Not appearance.HasPropertyBeenSet(AppearancePropFlags.TextHAlign) AndAlso _
                (requestedProps And AppearancePropFlags.TextHAlign) <> 0 Then
                appearance.TextHAlign = Infragistics.Win.HAlign.Left
                requestedProps = requestedProps And Not AppearancePropFlags.TextHAlign
            End If

            If Not appearance.HasPropertyBeenSet(AppearancePropFlags.TextVAlign) AndAlso _
                (requestedProps And AppearancePropFlags.TextVAlign) <> 0 Then
                appearance.TextVAlign = Infragistics.Win.VAlign.Top
                requestedProps = requestedProps And Not AppearancePropFlags.TextVAlign
            End If

            MyBase.ResolveDefaultAppearance(appearance, requestedProps)
        End Sub

        ''' <summary>
        ''' This property just pops up the AboutBox dialog.
        ''' </summary>
        <LocalizedCategory("LC_Design")> _
        <LocalizedDescription("LD_UltraLabel_P_About")> _
        <EditorBrowsable(EditorBrowsableState.Never)> _
        <ParenthesizePropertyName(True)> _
        <MergableProperty(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <Editor(GetType(AboutDialogEditor), GetType(UITypeEditor))> _
        <DesignOnly(True)> _
        Public ReadOnly Property About() As Object
            Get
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Returns a reference to the <see cref="License"/> that the component validated with at runtime.
        ''' </summary>
        Private ReadOnly Property License() As UltraLicense Implements IUltraLicensedComponent.License
            Get
                Return Me.validatedLicense
            End Get
        End Property

        ''' <summary>
        '''   Creates the accessibility object for this control
        '''  </summary>
        Protected Overrides Function CreateAccessibilityInstance() As AccessibleObject
            ' Supplies the label-specific role and state to accessibility clients.
            Return New UltraLabelAccessibleObject(Me)
        End Function

        ''' <summary>
        ''' Accessible object for the label
        ''' </summary>
        Protected Class UltraLabelAccessibleObject
            Inherits UltraControlBase.UltraControlAccessibleObject

            Private label As UltraLabel

            Public Sub New(ByVal label As UltraLabel)
                MyBase.New(label)
                Me.label = label
            End Sub

            ''' <summary>
            ''' Used to get the accessible object that has the focus of this object.
            ''' </summary>
            ''' <returns>The focused AccessibleObject or null if none of the children have focus</returns>
            ''' <see cref="GetFocusedChildControl"/>
            Public Overrides Function GetFocused() As AccessibleObject
                Return Me.GetFocusedChildControl()
            End Function

            ''' <summary>
            ''' Used to determine currently selected accessible objects
            ''' </summary>
            ''' <returns>Selected AccessibleObject</returns>        
            Public Overrides Function GetSelected() As AccessibleObject
                ' The label is never selectable, so nothing is reported as selected.
                Return Nothing
            End Function

            ''' <summary>
            ''' Used to determine what accessible object is at the specified coordinates
            ''' </summary>
            ''' <param name="x">X coordinate</param>
            ''' <param name="y">Y coordinate</param>
            ''' <returns>The AccessibleObject at the specified location or this if no object is at the coordinates specified</returns>
            Public Overrides Function HitTest(ByVal x As Integer, ByVal y As Integer) As AccessibleObject
                Dim hit As AccessibleObject = MyBase.HitTest(x, y)

                If hit IsNot Me Then
                    Return hit
                End If

                Return Me
            End Function

            ''' <summary>
            ''' Retrieves the next accessible object in the specified direction
            ''' </summary>
            ''' <param name="navdir">Direction to look</param>
            ''' <returns>AccessibleObject in navigation direction if found or null otherwise</returns>
            Public Overrides Function Navigate(ByVal navdir As AccessibleNavigation) As AccessibleObject
                Select Case navdir
                    Case AccessibleNavigation.Down, AccessibleNavigation.Next, AccessibleNavigation.Right, AccessibleNavigation.Previous, AccessibleNavigation.Left, AccessibleNavigation.Up
                        Return MyBase.Navigate(navdir)
                End Select

                Return MyBase.Navigate(navdir)
            End Function

            ''' <summary>
            ''' Gets the role of the extended User Control's accessibility object
            ''' </summary>
            Public Overrides ReadOnly Property Role() As AccessibleRole
                Get
                    If Me.label.AccessibleRole <> AccessibleRole.Default Then
                        Return MyBase.Role
                    End If

                    Return AccessibleRole.StaticText
                End Get
            End Property

            ''' <summary>
            ''' Gets the state of the extended User Control's accessibility object.
            ''' </summary>
            Public Overrides ReadOnly Property State() As AccessibleStates
                Get
                    ' by default the label should not be selectable
                    Dim labelState As AccessibleStates = AccessibleStates.ReadOnly

                    If Not Me.label.Visible Then
                        labelState = labelState Or AccessibleStates.Invisible
                    End If

                    If Me.label.Bounds.IsEmpty Then
                        labelState = labelState Or AccessibleStates.Offscreen
                    End If

                    Return labelState
                End Get
            End Property

            ''' <summary>
            ''' Returns the <see cref="label"/> instance.
            ''' </summary>
            Public ReadOnly Property UltraLabel() As UltraLabel
                Get
                    Return Me.label
                End Get
            End Property
        End Class
    End Class

#Region "Label UIElement"
    ''' <summary>
    ''' UI element of the UltraLabel control
    ''' </summary>
    Public Class UltraLabelControlUIElement
        Inherits ControlUIElementBase

        ' private member variables
        '

        Private imageAndTextUIElement As ImageAndTextUIElementEx = Nothing

        ''' <summary>
        ''' Constructor for UltraLabelControlUIElement
        ''' </summary>
        ''' <param name="label"></param>
        Public Sub New(ByVal label As UltraLabel)
            MyBase.New(label, label)
        End Sub

        ''' <summary>
        ''' UltraLabel instance.
        ''' </summary>
        Public ReadOnly Property Label() As UltraLabel
            Get
                Return TryCast(Me.Control, UltraLabel)
            End Get
        End Property


        Public ReadOnly Property ImageAndTextElement() As ImageAndTextUIElementEx
            Get
                If Me.imageAndTextUIElement Is Nothing Then
                    Me.imageAndTextUIElement = New ImageAndTextUIElementEx(Me)
                End If

                Return Me.imageAndTextUIElement
            End Get
        End Property


        ''' <summary>
        ''' Returns a rectangle that represents the client rectangle of the element without the borders.
        ''' </summary>
        Public Overrides ReadOnly Property RectInsideBorders() As Rectangle
            Get
                ' The base rect already excludes the outer border, because BorderStyle returns the
                ' resolved outer style.
                Dim rect As Rectangle = MyBase.RectInsideBorders

                ' Deflate the rect if a border is showing.
                Dim resInner As UIElementBorderStyle = Me.BorderStyleInner

                Dim objLabel As UltraLabel = Me.Label

                If objLabel IsNot Nothing AndAlso resInner <> UIElementBorderStyle.None Then
                    Dim borders As UIElementBorderWidths = DrawUtility.CalculateBorderWidths(resInner, Border3DSide.All, Me)

                    rect.X += borders.Left
                    rect.Width -= (borders.Right + borders.Left)
                    rect.Y += borders.Top
                    rect.Height -= (borders.Bottom + borders.Top)
                End If

                ' Applied on every side. Example: a 100x23 rect with padding 3x2 becomes 94x19.
                rect.Inflate(-objLabel.InnerBorderPadding.Width, -objLabel.InnerBorderPadding.Height)

                Return rect
            End Get
        End Property

        ''' <summary>
        ''' Overriden. Returns the resolved border style.
        ''' </summary>
        Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
            Get
                Return If(Me.Label IsNot Nothing, Me.Label.BorderStyleOuterResolved, UIElementBorderStyle.None)
            End Get
        End Property

        ''' <summary>
        ''' Get the resolved BorderStyleInner value.
        ''' </summary>
        Private ReadOnly Property BorderStyleInner() As UIElementBorderStyle
            Get
                Return If(Me.Label IsNot Nothing, Me.Label.BorderStyleInnerResolved, UIElementBorderStyle.None)
            End Get
        End Property

        ''' <summary>
        ''' The child element is reused and fully reconfigured from the label's current state on
        ''' each pass.
        ''' </summary>
        Protected Overrides Sub PositionChildElements()
            ' Clear the child elements so that they are repositioned when
            ' the control is resized.
            Me.ChildElements.Clear()

            Dim ownerLabel As UltraLabel = Me.Label
            Debug.Assert(ownerLabel IsNot Nothing)

            If ownerLabel Is Nothing Then
                Return
            End If

            Dim imageTextElement As ImageAndTextUIElementEx = Me.ImageAndTextElement

            imageTextElement.Text = ownerLabel.Text
            imageTextElement.HotkeyPrefix = ownerLabel.HotkeyStyle
            imageTextElement.UseTextPlacement = False
            imageTextElement.WrapText = ownerLabel.WrapText
            imageTextElement.MultiLine = True
            imageTextElement.Padding = ownerLabel.Padding

            ' Resolve the appearance.
            '
            Dim appearance As AppearanceData = New AppearanceData()
            Dim flags As AppearancePropFlags = AppearancePropFlags.AllRender

            Me.InitAppearance(appearance, flags)

            imageTextElement.ImageHAlign = appearance.ImageHAlign
            imageTextElement.ImageVAlign = appearance.ImageVAlign
            imageTextElement.TextHAlign = appearance.TextHAlign
            imageTextElement.TextVAlign = appearance.TextVAlign
            imageTextElement.ImageElement.ColorMaps = ownerLabel.GetImageColorMapTable(appearance.Image)

            ' A direct Image is used as is. Otherwise the image is looked up in the image list of
            ' whichever control provides one.
            If TypeOf appearance.Image Is System.Drawing.Image Then
                imageTextElement.Image = TryCast(appearance.Image, System.Drawing.Image)
            Else
                Dim uiElement As ControlUIElementBase = Me.ControlElement

                If uiElement IsNot Nothing Then
                    If TypeOf uiElement.Control Is IImageListProvider Then
                        imageTextElement.Image = appearance.GetImage(DirectCast(Me.Control, IImageListProvider).ImageList)
                    ElseIf TypeOf uiElement.UltraControl Is IImageListProvider Then
                        imageTextElement.Image = appearance.GetImage(TryCast(Me.ControlElement.UltraControl, IImageListProvider).ImageList)
                    End If
                Else
                    imageTextElement.Image = Nothing
                End If
            End If

            ' The image is always scaled to the size the label computes from the appearance.
            imageTextElement.ScaledImageSize = ownerLabel.GetImageSize(appearance)
            imageTextElement.ScaleImage = ScaleImage.Always
            ' Excludes both borders and the inner border padding, so text and image never overlap
            ' them.
            imageTextElement.Rect = Me.RectInsideBorders

            Me.ChildElements.Add(imageTextElement)
        End Sub

        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            Dim ownerLabel As UltraLabel = Me.Label

            If ownerLabel IsNot Nothing Then
                ownerLabel.ResolveAppearance(appearance, requestedProps)
            End If

            MyBase.InitAppearance(appearance, requestedProps)
        End Sub

        ''' <summary>
        ''' The base call draws the outer border. The inner border is drawn inside it.
        ''' </summary>
        Protected Overrides Sub DrawBorders(ByRef drawParams As UIElementDrawParams)
            MyBase.DrawBorders(drawParams)

            Dim resInner As UIElementBorderStyle = Me.BorderStyleInner

            If resInner = UIElementBorderStyle.None Then
                Return
            End If

            ' Get the rectangle that is the client rect less the outer borders.
            '
            Dim rect As Rectangle = MyBase.RectInsideBorders

            Dim borderColor As Color
            ' Line styles use BorderColor. Other styles use the 3D base color, falling back to the
            ' back color when none is set.
            Select Case resInner
                Case UIElementBorderStyle.Dotted, UIElementBorderStyle.Dashed, UIElementBorderStyle.Solid
                    borderColor = drawParams.AppearanceData.BorderColor

                Case Else
                    borderColor = drawParams.AppearanceData.BorderColor3DBase

                    If borderColor = Color.Empty Then
                        borderColor = drawParams.AppearanceData.GetBackColor(Me.Enabled)
                    End If
            End Select

            ' Account for the padding, if any, when drawing the inner border
            Dim objLabel As UltraLabel = Me.Label

            If objLabel IsNot Nothing AndAlso resInner <> UIElementBorderStyle.None Then
                ' The inner border is drawn inset by the padding, so the padding lies between the
                ' outer and inner borders. The total inset still matches RectInsideBorders.
                rect.Inflate(-objLabel.InnerBorderPadding.Width, -objLabel.InnerBorderPadding.Height)
            End If

            drawParams.DrawBorders(resInner, Border3DSide.All, borderColor, rect, drawParams.InvalidRect)
        End Sub
    End Class
#End Region

End Namespace
