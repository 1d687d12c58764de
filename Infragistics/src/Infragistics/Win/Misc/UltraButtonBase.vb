#Region "Imports"

Imports System
Imports System.ComponentModel
Imports System.Security.Permissions
Imports System.Reflection
Imports System.Windows.Forms
Imports System.Windows.Forms.Design
Imports System.Drawing
Imports System.Drawing.Design
Imports System.Drawing.Drawing2D
Imports Infragistics.Win
Imports Infragistics.Win.Design

#End Region ' Imports

Namespace Infragistics.Win.Misc

    ''' <summary>
    ''' Base class for button controls.
    ''' </summary>
    Public MustInherit Class UltraButtonBase
        Inherits AutoSizeControlBase
        Implements IButtonControl


#Region "Constructor"

        ''' <summary>
        ''' StandardClick and StandardDoubleClick are off, so Control does not raise Click or
        ''' DoubleClick from mouse input. With UserMouse on, the control handles the mouse itself
        ''' and raises Click from its own code: mouse-up, Space, mnemonic, PerformClick and
        ''' accessibility.
        ''' </summary>
        Protected Sub New()
            Me.SetStyle(ControlStyles.StandardDoubleClick, False)
            Me.SetStyle(ControlStyles.UserMouse, True)
            Me.SetStyle(ControlStyles.StandardClick, False)
        End Sub

#End Region ' Constructor

#Region "Private Members"

        Private Const ButtonStyleDefault As UIElementButtonStyle = UIElementButtonStyle.OfficeXPToolbarButton
        ''' <summary>
        ''' The field starts at Default, which ButtonStyleResolved maps to Button.
        ''' </summary>
        Private _buttonStyle As UIElementButtonStyle = UIElementButtonStyle.Default
        ''' <summary>
        ''' The holder is created lazily by the PressedAppearance getter. Nothing means no pressed
        ''' appearance has been touched yet, so HasPressedAppearance can answer without allocating.
        ''' </summary>
        Private pressedAppearanceHolder As AppearanceHolder = Nothing
        Private Const AcceptsFocusDefault As Boolean = True
        ''' <summary>
        ''' The AcceptsFocus setter keeps this in step with ControlStyles.Selectable.
        ''' </summary>
        Private _acceptsFocus As Boolean = True
        Private Const ShowFocusRectDefault As Boolean = True
        Private _showFocusRect As Boolean = True
        ''' <summary>
        ''' Only NotifyDefault writes this, so it reflects what the form last reported.
        ''' </summary>
        Private _isDefault As Boolean = False
        Private Const DialogResultDefault As DialogResult = System.Windows.Forms.DialogResult.None
        ''' <summary>
        ''' Even with None, OnClick still assigns the value to the form. Assigning None does not
        ''' close a modal form.
        ''' </summary>
        Private _dialogResult As DialogResult = DialogResultDefault

        ' This private member is used to make sure we don't get into an infinite
        ' loop when trying to set the DialogResult property of the parent form
        ' This is necessary because in framework 2.0 invoking that setter calls the button's
        ' OnClick method
        Private isInClickEvent As Boolean = False

#End Region ' Private Members

#Region "ButtonStyle"

        ''' <summary>
        ''' Returns or sets a value indicating the style of the <see cref="UltraButton"/> control.
        ''' </summary>
        ''' <remarks>
        ''' <para class="body">When you set the ButtonStyle to <b>WindowsXPCommandButton</b>, the <b>UltraButton</b> will be drawn using
        ''' the WinXP themes when running on current operating systems with theme support. In prior situations, the style will be fall back
        ''' to <b>FlatBorderless</b>.</para>   
        ''' <para class="body">Note:  There is a problem with WinXP where using a non-button control such as UltraButton on a form running 
        ''' WinXP that has visual themes enabled, then this control's contents will not be drawn properly.</para>
        ''' <para class="body">To work around this, make sure that you set the UltraButton.Button.ButtonStyle to something other than <b>WindowsXPCommandButton</b> before you place the UltraButton onto
        ''' the form.  This will ensure that draw properly when WinXP themes are active.</para>
        ''' </remarks>
        ''' <seealso cref="SupportThemes"/>
        <LocalizedCategory("LC_Appearance")> _
        <RefreshProperties(RefreshProperties.Repaint)> _
        <LocalizedDescription("LD_UltraButtonBase_P_ButtonStyle")> _
        <DefaultValue(UIElementButtonStyle.Default)> _
        Public Property ButtonStyle() As UIElementButtonStyle
            Get
                Return Me._buttonStyle
            End Get
            Set(ByVal value As UIElementButtonStyle)
                ' An unchanged value returns before validation, so setting the current value never
                ' throws or notifies.
                If Me._buttonStyle = value Then
                    Exit Property
                End If
                ' This rejects casts of integers that are not members of the enum.
                If Not System.Enum.IsDefined(GetType(UIElementButtonStyle), value) Then
                    Throw New InvalidEnumArgumentException(SR.GetString("LE__Exception_2"), CInt(value), GetType(UIElementButtonStyle))
                End If
                Me._buttonStyle = value
                Me.NotifyPropChange(ButtonPropertyIds.ButtonStyle)
            End Set
        End Property

        ''' <summary>
        ''' Returns the button style based on the <see cref="ButtonStyle"/> and windows themes state.
        ''' </summary>
        ''' <seealso cref="ButtonStyle"/>
        ''' <seealso cref="SupportThemes"/>
        ''' <seealso cref="Infragistics.Win.Misc.XPThemes.IsThemeActive"/>
        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Overridable ReadOnly Property ButtonStyleResolved() As UIElementButtonStyle
            Get
                ' While themes are supported and active, themed Button drawing overrides any
                ' explicit ButtonStyle.
                If Me.SupportThemes AndAlso XPThemes.IsThemeActive Then
                    Return UIElementButtonStyle.Button
                End If

                ' Default maps to Button, so the resolved style is never Default.
                If UIElementButtonStyle.Default = Me.ButtonStyle Then
                    Return UIElementButtonStyle.Button
                End If

                Return Me.ButtonStyle
            End Get
        End Property

#End Region ' ButtonStyle

#Region "PressedAppearance"

        ''' <summary>
        ''' Returns or sets the <see cref="Infragistics.Win.AppearanceBase"/> object, the properties of which are used when the button is
        ''' pressed.
        ''' </summary>
        <LocalizedDescription("LD_UltraButtonBase_P_PressedAppearance")> _
        <LocalizedCategory("LC_Appearance")> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public Property PressedAppearance() As AppearanceBase
            Get
                ' Reading the property creates the holder. Callers that only need to test for one
                ' should use HasPressedAppearance.
                If Me.pressedAppearanceHolder Is Nothing Then
                    Me.pressedAppearanceHolder = New AppearanceHolder
                    ' Dispose removes this handler.
                    AddHandler Me.pressedAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                ' This is reassigned on every read, so the holder always resolves against the
                ' control's current Appearances collection.
                Me.pressedAppearanceHolder.Collection = Me.Appearances

                Return Me.pressedAppearanceHolder.Appearance
            End Get
            Set(ByVal Value As AppearanceBase)
                ' The assignment is skipped only when the holder exists, already has an
                ' appearance, and the same instance is assigned again. Any other case assigns and
                ' notifies.
                If Me.pressedAppearanceHolder Is Nothing OrElse _
                    Not Me.pressedAppearanceHolder.HasAppearance OrElse _
                    Value IsNot Me.pressedAppearanceHolder.Appearance Then

                    If Me.pressedAppearanceHolder Is Nothing Then
                        Me.pressedAppearanceHolder = New AppearanceHolder
                        AddHandler Me.pressedAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If

                    ' The collection is set before the appearance so the new value is stored
                    ' against the current Appearances collection.
                    Me.pressedAppearanceHolder.Collection = Me.Appearances
                    Me.pressedAppearanceHolder.Appearance = Value
                    Me.NotifyPropChange(ButtonPropertyIds.PressedAppearance)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns <b>true</b> if the button has an <see cref="UltraButtonBase.PressedAppearance"/> object. If the button does not
        ''' yet have a <see cref="UltraButtonBase.PressedAppearance"/>, calling this function will not cause the object
        ''' to be created.
        '''</summary>
        ''' <seealso cref="UltraButtonBase.PressedAppearance"/>
        ''' <seealso cref="ShouldSerializePressedAppearance"/>
        ''' <seealso cref="ResetPressedAppearance"/>
        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property HasPressedAppearance() As Boolean
            Get
                ' This reads without creating the holder.
                Return Not Me.pressedAppearanceHolder Is Nothing AndAlso Me.pressedAppearanceHolder.HasAppearance
            End Get
        End Property

        ''' <summary>
        ''' Indicates if the <see cref="UltraButtonBase.PressedAppearance"/> property should be persisted 
        ''' during design time in the InitializeComponent or in a resource file.
        ''' </summary>
        ''' <seealso cref="UltraButtonBase.PressedAppearance"/>
        ''' <seealso cref="HasPressedAppearance"/>
        ''' <seealso cref="ResetPressedAppearance"/>
        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Function ShouldSerializePressedAppearance() As Boolean
            ' HasPressedAppearance is checked first so the serialization check never creates the
            ' holder.
            Return Me.HasPressedAppearance AndAlso Me.pressedAppearanceHolder.ShouldSerialize()
        End Function

        ''' <summary>
        ''' Resets the PressedAppearance.
        ''' </summary>
        ''' <seealso cref="UltraButtonBase.PressedAppearance"/>
        ''' <seealso cref="ShouldSerializePressedAppearance"/>
        ''' <seealso cref="HasPressedAppearance"/>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetPressedAppearance()
            ' Nothing is reset or notified when no pressed appearance exists.
            If Me.HasPressedAppearance Then
                Me.pressedAppearanceHolder.Reset()
                Me.NotifyPropChange(ButtonPropertyIds.PressedAppearance)
            End If
        End Sub

#End Region ' PressedAppearance

#Region "AcceptsFocus - Not Localizeable"

        ''' <summary>
        ''' Indicates whether the button will have input focus when clicked.
        ''' </summary>
        ''' <remarks>
        ''' <para class="body">Determines whether the <see cref="UltraButtonBase"/> will receive focus through the Tab key or when clicked.  If AcceptsFocus is set to True <seealso cref="ShowFocusRect"/>
        ''' determines whether to draw a focus rect around the text.</para>
        ''' </remarks>
        '''  <seealso cref="ShowFocusRect"/>
        <LocalizedCategory("LC_Behavior")> _
        <LocalizedDescription("LD_UltraButtonBase_P_AcceptsFocus")> _
        <DefaultValue(AcceptsFocusDefault)> _
            <RefreshProperties(RefreshProperties.Repaint)> _
        Public Property AcceptsFocus() As Boolean
            Get
                Return Me._acceptsFocus
            End Get
            Set(ByVal Value As Boolean)
                If Me._acceptsFocus = Value Then
                    Exit Property
                End If
                Me._acceptsFocus = Value
                ' Selectable decides whether Tab or a click can give the control focus. It also
                ' gates CanSelect, so with AcceptsFocus False, PerformClick does nothing.
                Me.SetStyle(ControlStyles.Selectable, Me._acceptsFocus)
                ' Before the handle exists, the new style takes effect when the handle is created.
                ' Only a live window needs UpdateStyles.
                If MyBase.IsHandleCreated Then
                    MyBase.UpdateStyles()
                    ' The preferred size counts the 4-pixel focus rectangle only when AcceptsFocus
                    ' is True, so auto-size must be recalculated.
                    Me.UpdateAutoSize()
                End If
                Me.NotifyPropChange(ButtonPropertyIds.AcceptsFocus)
            End Set
        End Property

#End Region ' AcceptsFocus

#Region "ShowFocusRect - Not Localizeable"

        ''' <summary>
        ''' Determines whether to draw a focus rect around the text.
        ''' </summary>
        ''' <seealso cref="AcceptsFocus"/>
        <LocalizedCategory("LC_Appearance")> _
        <LocalizedDescription("LD_UltraButtonBase_P_ShowFocusRect")> _
        <DefaultValue(ShowFocusRectDefault)> _
            <RefreshProperties(RefreshProperties.Repaint)> _
        Public Property ShowFocusRect() As Boolean
            Get
                Return Me._showFocusRect
            End Get
            Set(ByVal Value As Boolean)
                If Me._showFocusRect = Value Then
                    Exit Property
                End If
                Me._showFocusRect = Value
                ' This only redraws. The preferred size is not recalculated here.
                Me.ControlUIElement.Invalidate()
                Me.NotifyPropChange(ButtonPropertyIds.ShowFocusRect)
            End Set
        End Property

#End Region ' ShowFocusRect

#Region "ReserveImageShadowSpace"

        ''' <summary>
        ''' The OfficeXPToolbarButton style reserves room for an image shadow.
        ''' CalculatePreferredSize adds 2 pixels for it.
        ''' </summary>
        Protected Friend Overrides ReadOnly Property ReserveImageShadowSpace() As Boolean
            Get
                Dim style As UIElementButtonStyle = Me.ButtonStyleResolved

                ' if XpToolbar button then we need to reserve space for the shadow the button will show
                '
                If UIElementButtonStyle.OfficeXPToolbarButton = style Then
                    Return True
                End If

                Return MyBase.ReserveImageShadowSpace
            End Get
        End Property

#End Region ' ReserveImageShadowSpace

#Region "IsDefault"

        ''' <summary>
        ''' Returns True if this is the default button.
        ''' </summary>
        ''' <remarks>
        ''' This property indicates whether the button will be clicked when the user presses the
        ''' ENTER key.
        ''' </remarks>
        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property IsDefault() As Boolean
            Get
                Return Me._isDefault
            End Get
        End Property

#End Region ' IsDefault

#Region "ImeMode"

        ''' <summary>
        ''' Overridden. Determines the default value for the ImeMode property.
        ''' </summary>
        Protected Overrides ReadOnly Property DefaultImeMode() As ImeMode
            Get
                ' A button takes no text input, so IME is disabled by default.
                Return System.Windows.Forms.ImeMode.Disable
            End Get
        End Property

        ''' <summary>
        ''' The property is shadowed only to hide it from the property grid and IntelliSense. Get
        ''' and set pass straight through to the base.
        ''' </summary>
        <Browsable(False)> _
        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Shadows Property ImeMode() As ImeMode
            Get
                Return MyBase.ImeMode
            End Get
            Set(ByVal value As ImeMode)
                MyBase.ImeMode = value
            End Set
        End Property

#End Region ' ImeMode

#Region "ShowOutline"

        Private Const ShowOutlineDefault As Boolean = True
        Private _showOutline As Boolean = ShowOutlineDefault

        ''' <summary>
        ''' Returns or sets a value indicating whether a default button outline is drawn for an <see cref="UltraButton"/> whose IsDefault property is true.
        ''' </summary>
        <LocalizedCategory("LC_Appearance")> _
        <LocalizedDescription("LD_UltraButtonBase_P_ShowOutline")> _
        <RefreshProperties(RefreshProperties.Repaint)> _
        <DefaultValue(ShowOutlineDefault)> _
        Public Property ShowOutline() As Boolean
            Get
                Return Me._showOutline
            End Get
            Set(ByVal Value As Boolean)
                If Me._showOutline = Value Then
                    Exit Property
                End If
                Me._showOutline = Value
                ' Passing True makes the child elements re-layout, so the outline is added or
                ' removed on the next paint.
                Me.ControlUIElement.DirtyChildElements(True)
                Me.NotifyPropChange(ButtonPropertyIds.ShowOutline)
            End Set
        End Property

#End Region ' ShowOutline

#Region "IsValidationCancelled"

        ''' <summary>
        ''' This flag is shared by all instances. After the first failure, no button retries the
        ''' reflection, and IsValidationCancelled always returns False.
        ''' </summary>
        Private Shared canAccessValidationCancelled As Boolean = True

        ''' <summary>
        ''' This reads Control's non-public ValidationCancelled property through reflection.
        ''' PerformClick and OnMouseUp skip the click while it is True.
        ''' </summary>
        Friend ReadOnly Property IsValidationCancelled() As Boolean
            Get
                If Not canAccessValidationCancelled Then
                    Return False
                End If

                Try
                    Dim permission As New ReflectionPermission(ReflectionPermissionFlag.TypeInformation Or ReflectionPermissionFlag.MemberAccess)
                    ' The Assert lets the non-public member access succeed when callers further up
                    ' the stack lack ReflectionPermission.
                    permission.Assert()
                    Dim flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic
                    ' If the property is not found, prop is Nothing. The resulting exception lands
                    ' in the Catch and turns the lookup off for every instance.
                    Dim prop As PropertyInfo = GetType(Control).GetProperty("ValidationCancelled", flags)
                    Return CBool(prop.GetValue(Me, flags, Nothing, Nothing, Nothing))
                Catch
                    canAccessValidationCancelled = False
                    Return False
                End Try
            End Get
        End Property

#End Region 'IsValidationCancelled

#Region "CalculatePreferredSize"

        Protected Overrides Function CalculatePreferredSize() As Size

            ' Example: content of 60x16 plus focus rectangle 4, outline 2, shadow 2 and borders of
            ' 2 per side gives 72x28.
            Dim preferredSize As Size = Me.RequiredImageAndTextSize

            If Me.AcceptsFocus AndAlso Me.ShowFocusRect Then
                preferredSize.Width += 4
                preferredSize.Height += 4
            End If

            If Me.ShowOutline Then
                preferredSize.Width += 2
                preferredSize.Height += 2
            End If

            If Me.ReserveImageShadowSpace Then
                preferredSize.Width += 2
                preferredSize.Height += 2
            End If

            Dim borders As UIElementBorderWidths = _
                DrawUtility.CalculateButtonBorderWidths(Me.ButtonStyleResolved, UIElementButtonState.Normal, Border3DSide.All, Me.ControlUIElement, True)

            preferredSize.Width += borders.Left + borders.Right
            preferredSize.Height += borders.Top + borders.Bottom

            Return preferredSize
        End Function

        ''' <summary>
        ''' This subtracts the same amounts as CalculatePreferredSize, but for width only. For
        ''' example, 100 minus 4, 2, 2 and borders 2+2 leaves 88 for content.
        ''' </summary>
        Protected Overrides Function CalculateWidthAvailable(ByVal width As Integer) As Integer

            If Me.AcceptsFocus AndAlso Me.ShowFocusRect Then
                width -= 4
            End If

            If Me.ShowOutline Then
                width -= 2
            End If

            If Me.ReserveImageShadowSpace Then
                width -= 2
            End If

            Dim borders As UIElementBorderWidths = _
                DrawUtility.CalculateButtonBorderWidths(Me.ButtonStyleResolved, UIElementButtonState.Normal, Border3DSide.All, Me.ControlUIElement, True)

            width -= borders.Left + borders.Right

            Return width
        End Function

#End Region ' CalculatePreferredSize

#Region "ResolveAppearance"

        Protected Friend Overridable Overloads Sub ResolveAppearance(ByVal buttonState As UIElementButtonState, ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            ' Each state is one bit of the flags value, so the mouse-down and mouse-over bits are
            ' tested independently.
            Dim isMouseDown As Boolean = (0 <> (buttonState And UIElementButtonState.MouseDown))
            Dim isMouseOver As Boolean = (0 <> (buttonState And UIElementButtonState.MouseOver))

            ' If we're in a MouseDown state, merge the PressedAppearance. 

            If isMouseDown Then
                ' The pressed look needs both bits. Dragging off while the button is held shows
                ' the normal look again.
                If isMouseOver Then
                    ' Merge the PressedAppearance
                    If HasPressedAppearance Then
                        Me.PressedAppearance.MergeData(appearance, requestedProps)
                    End If
                End If
            End If

            If Me.HotTracking Then
                ' Hot-track applies only while hovering and not pressed, so the pressed and
                ' hot-track appearances are never both merged.
                If isMouseOver AndAlso Not isMouseDown Then
                    If Me.HasHotTrackAppearance Then
                        Me.HotTrackAppearance.MergeData(appearance, requestedProps)
                    End If
                End If
            End If

            ' The merge order is pressed, then hot-track, then Appearance. The alignment defaults
            ' below fill in only what none of them set.
            If Me.HasAppearance Then
                Me.Appearance.MergeData(appearance, requestedProps)
            End If

            ' Make sure appearance align properties have default values
            '
            If Not appearance.HasPropertyBeenSet(AppearancePropFlags.TextHAlign) AndAlso _
                (requestedProps And AppearancePropFlags.TextHAlign) <> 0 Then

                ' The defaults are text centered both ways and the image at the left and
                ' vertically centered.
                appearance.TextHAlign = Infragistics.Win.HAlign.Center
                ' Clearing the flag marks the property as resolved in requestedProps, which the
                ' caller gets back ByRef.
                requestedProps = requestedProps And Not AppearancePropFlags.TextHAlign
            End If

            If Not appearance.HasPropertyBeenSet(AppearancePropFlags.TextVAlign) AndAlso _
                (requestedProps And AppearancePropFlags.TextVAlign) <> 0 Then

                appearance.TextVAlign = Infragistics.Win.VAlign.Middle
                requestedProps = requestedProps And Not AppearancePropFlags.TextVAlign
            End If

            If Not appearance.HasPropertyBeenSet(AppearancePropFlags.ImageHAlign) AndAlso _
                (requestedProps And AppearancePropFlags.ImageHAlign) <> 0 Then

                appearance.ImageHAlign = Infragistics.Win.HAlign.Left
                requestedProps = requestedProps And Not AppearancePropFlags.ImageHAlign
            End If

            If Not appearance.HasPropertyBeenSet(AppearancePropFlags.ImageVAlign) AndAlso _
                (requestedProps And AppearancePropFlags.ImageVAlign) <> 0 Then

                appearance.ImageVAlign = Infragistics.Win.VAlign.Middle
                requestedProps = requestedProps And Not AppearancePropFlags.ImageVAlign
            End If
        End Sub

#End Region ' ResolveAppearance

#Region "OnSubObjectPropChange"

        Protected Overrides Sub OnSubObjectPropChange(ByVal propChangeInfo As Infragistics.Shared.PropChangeInfo)
            ' The base handles its own appearances first. Only notifications whose source is the
            ' pressed appearance's root are handled below.
            MyBase.OnSubObjectPropChange(propChangeInfo)

            ' is it the PressedAppearance that sent the notification?
            '
            If Me.HasPressedAppearance AndAlso Me.pressedAppearanceHolder.RootAppearance Is propChangeInfo.Source Then

                ' At design time the control skips the resize and relayout but still forwards the
                ' notification.
                If Not Me.DesignMode Then
                    Me.UpdateAutoSize()

                    Me.ControlUIElement.DirtyChildElements()
                End If

                Me.NotifyPropChange(ButtonPropertyIds.PressedAppearance)
            End If
        End Sub

#End Region ' OnSubObjectPropChange

#Region "ProcessMnemonic"

        Protected Overrides Function ProcessMnemonic(ByVal charCode As Char) As Boolean
            ' A disabled or hidden button, or one with UseMnemonic off, never claims the mnemonic,
            ' so another control can take it.
            If Not (Me.UseMnemonic AndAlso Me.Enabled AndAlso Me.Visible) Then
                Return False
            End If

            ' This matches the character after an ampersand in Text.
            If Control.IsMnemonic(charCode, Me.Text) Then
                ' PerformClick is used rather than OnClick, so the CanSelect check and container
                ' validation apply.
                Me.PerformClick()
                Return True
            End If
            Return MyBase.ProcessMnemonic(charCode)
        End Function

#End Region ' ProcessMnemonic

#Region "ButtonKeyDown/ButtonKeyUp"

        ''' <summary>
        ''' Called when the user presses a key while the control has focus.
        ''' </summary>
        ''' <param name="e">Contains information about the event, such as which key was pressed and whether the ALT, CTRL, and SHIFT keys were also pressed.</param>
        Protected Overridable Sub ButtonKeyDown(ByVal e As KeyEventArgs)
        End Sub

        ''' <summary>
        ''' Called when the user releases a key as the control has input focus.
        ''' </summary>
        ''' <param name="e">Contains information about the event, such as which key was released and whether the ALT, CTRL, and SHIFT keys were also pressed.</param>
        Protected Overridable Sub ButtonKeyUp(ByVal e As KeyEventArgs)
        End Sub

#End Region ' ButtonKeyDown/ButtonKeyUp

#Region "Dispose"

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                ' Removing the handler stops the holder from keeping a reference to this control
                ' after disposal.
                If Not Me.pressedAppearanceHolder Is Nothing Then
                    RemoveHandler Me.pressedAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    Me.pressedAppearanceHolder = Nothing
                End If
            End If

            MyBase.Dispose(disposing)
        End Sub

#End Region ' Dispose

#Region "OnKeyDown"

        Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
            ' The base runs first, so KeyDown event handlers can set e.Handled before the hook
            ' sees it.
            MyBase.OnKeyDown(e)

            Me.ButtonKeyDown(e)
        End Sub

#End Region 'OnKeyDown

#Region "OnKeyUp"
        Protected Overrides Sub OnKeyUp(ByVal e As System.Windows.Forms.KeyEventArgs)
            ' The base runs first, so KeyUp handlers can set e.Handled before the hook checks it.
            MyBase.OnKeyUp(e)

            Me.ButtonKeyUp(e)
        End Sub
#End Region 'OnKeyUp

#Region "OnGotFocus"

        Protected Overrides Sub OnGotFocus(ByVal e As System.EventArgs)
            ' The whole control is redrawn so the focus rectangle appears.
            Me.Invalidate()

            MyBase.OnGotFocus(e)
        End Sub

#End Region 'OnGotFocus

#Region "OnClick"

        Protected Overrides Sub OnClick(ByVal e As EventArgs)
            ' In .NET framework 2.0 there are new design time compatibility settings that depend on
            ' the control calling its OnClick method in certain cases. Previously the button's
            ' PerformClick method invoked the OnClick method. Now, when the compatibility setting 
            ' is in effect, the property grid invokes the control's OnClick method directly.
            ' Unfortunately, the button's OnClick logic to set the parent form's DialogResult 
            ' caused the form to close leaving the designer in an invalid state
            '
            ' In addition, there is a WinForms bug where setting a form's DialogResult from the OnClick 
            ' event of a button causes the form to get into an infinite loop

            ' prevent recursive calls to this method
            If Me.isInClickEvent Then
                Return
            End If

            Try
                ' The flag is set inside the Try so the Finally always clears it, even if a Click
                ' handler throws.
                Me.isInClickEvent = True

                Dim form As Form = Nothing
                ' If FindForm fails, the click is still raised, but no DialogResult is set.
                Try
                    form = Me.FindForm()
                Catch
                End Try

                If Not form Is Nothing Then
                    ' Any value other than None closes a modal form after the click.
                    form.DialogResult = Me.DialogResult
                End If

                ' Click handlers always receive EventArgs.Empty, not the e that was passed in.
                MyBase.OnClick(System.EventArgs.Empty)
            Finally
                Me.isInClickEvent = False
            End Try
        End Sub

        ''' <summary>
        ''' For internal use only.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never)> _
        <Browsable(False)> _
        Public Shadows Custom Event DoubleClick As EventHandler
            AddHandler(ByVal value As EventHandler)
                ' Handlers attach to the base event. The Shadows declaration only hides the event
                ' from designers and IntelliSense.
                AddHandler MyBase.DoubleClick, value
            End AddHandler
            RemoveHandler(ByVal value As EventHandler)
                RemoveHandler MyBase.DoubleClick, value
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As EventArgs)
            End RaiseEvent
        End Event

#End Region ' OnClick

#Region "PerformClick"

        Public Overridable Sub PerformClick() Implements IButtonControl.PerformClick
            ' CanSelect is False for a disabled or hidden control, or when AcceptsFocus has
            ' cleared Selectable. The click is then dropped silently.
            If Not MyBase.CanSelect Then
                Exit Sub
            End If

            ' A focused button has already been through validation when it gained focus. Otherwise
            ' the container is validated as a focus change would do.
            If MyBase.CausesValidation AndAlso Not Me.Focused Then

                Dim containerControl As ContainerControl = Nothing

                ' If the container cannot be found, validation is skipped and the click goes
                ' ahead.
                Try
                    containerControl = TryCast(MyBase.GetContainerControl(), ContainerControl)
                Catch
                End Try

                ' The click is cancelled when validation fails.
                If Not containerControl Is Nothing AndAlso Not containerControl.Validate() Then
                    Return
                End If
            End If

            ' The click is also dropped when the control's own validation was cancelled.
            If Not Me.IsValidationCancelled Then
                Me.OnClick(EventArgs.Empty)
            End If
        End Sub

#End Region ' PerformClick

#Region "IButtonControl Implementation"

#Region "DialogResult - Not Localizeable"

        ''' <summary>
        ''' Indicates the DialogResult to assign to the <see cref="Form"/> to which this button belongs.
        ''' </summary>
        ''' <remarks>
        ''' <para class="body">Setting the <b>DialogResult</b> property of the <see cref="UltraButtonBase"/> to a value other than DialogResult.None causes the <see cref="Click"/> event
        ''' to cause the <see cref="Form.DialogResult"/> of the <see cref="Form"/> to be set to the specified result.</para>
        ''' </remarks>
        <LocalizedCategory("LC_Behavior")> _
        <LocalizedDescription("LD_UltraButtonBase_P_DialogResult")> _
        <DefaultValue(DialogResultDefault)> _
        Public Property DialogResult() As DialogResult Implements IButtonControl.DialogResult
            Get
                Return Me._dialogResult
            End Get
            Set(ByVal Value As DialogResult)
                If Me._dialogResult = Value Then
                    Exit Property
                End If
                Me._dialogResult = Value
                ' The child elements are marked for re-layout so the change shows on the next
                ' paint.
                Me.ControlUIElement.DirtyChildElements()
                Me.NotifyPropChange(ButtonPropertyIds.DialogResult)
            End Set
        End Property

#End Region ' DialogResult

#Region "NotifyDefault"

        ''' <summary>
        ''' The form calls this when the button becomes or stops being its default button.
        ''' </summary>
        Public Overridable Sub NotifyDefault(ByVal value As Boolean) Implements IButtonControl.NotifyDefault
            Me._isDefault = value
            If (MyBase.IsHandleCreated) Then
                Me.ControlUIElement.DirtyChildElements(False)
                ' BeginInvoke needs a window handle, hence the check above. The redraw is posted
                ' to run after the current message rather than during it.
                Me.BeginInvoke(New MethodInvoker(AddressOf Me.Invalidate))
            End If
        End Sub

#End Region ' NotifyDefault

#End Region ' IButtonControl Implementation

    End Class
End Namespace
