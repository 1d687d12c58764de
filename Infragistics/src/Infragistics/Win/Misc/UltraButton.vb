Option Strict On

Imports Infragistics.Win.Design
Imports System.Security.Permissions
Imports Infragistics.Shared
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports Infragistics.Win

Namespace Infragistics.Win.Misc

	''' <summary>
    ''' Button control that can take its shape from an image.
	''' </summary>
	<DefaultProperty("Text"), _
	DefaultEvent("Click"), _
	ToolboxBitmap(GetType(Infragistics.Win.Misc.UltraPopupControlContainer), "Button.UltraButton.bmp")> _
	Public Class UltraButton
        Inherits UltraButtonBase
        Implements IUltraLicensedComponent

#Region "Constructor"

        Public Sub New()
            ' The license is validated once at construction and kept for the License property.
            Me._license = Utilities.ValidateLicense(GetType(UltraButton), Me)
        End Sub

#End Region ' Constructor

#Region "Properties"

#Region "AutoRepeat"
        Private _license As UltraLicense = Nothing
		Private Const AutoRepeatDefault As Boolean = False
		Private _autoRepeat As Boolean = False

		''' <summary>
        ''' Returns or sets a value indicating whether the <see cref="UltraButton.Click"/> event is raised repeatedly while the left mouse button is clicked and the mouse pointer is over the <b>UltraButton</b>.
		''' </summary>
		''' <remarks>
        ''' <para class="body">The default value is <b>false</b>.</para>
        ''' <para class="note"><b>Note:</b> The <b>AutoRepeat</b> property is ignored if the <see cref="UltraButtonBase.ButtonStyle"/> property is set to <b>Set to UIElementButtonStyle.Borderless</b></para>
		''' </remarks>
		<LocalizedCategory("LC_Behavior"), _
		 LocalizedDescription("LD_UltraButton_P_AutoRepeat"), _
		 DefaultValue(AutoRepeatDefault)> _
		Public Property AutoRepeat() As Boolean
			Get
				Return _autoRepeat
			End Get
			Set(ByVal Value As Boolean)
				If _autoRepeat = Value Then
					Exit Property
				End If
				_autoRepeat = Value
				' Turning AutoRepeat on means Space clicks on key-down instead of key-up, and
				' OnMouseUp raises no click.
				Me.NotifyPropChange(ButtonPropertyIds.AutoRepeat)
			End Set
		End Property
#End Region 'AutoRepeat

#Region "AutoRepeatDelay"
		Private Const AutoRepeatDelayDefault As Integer = 250
		Private _autoRepeatDelay As Integer = AutoRepeatDelayDefault

		''' <summary>
        ''' Returns or sets the time (in milliseconds) elapsed before the <see cref="UltraButton.Click"/> event is repeatedly raised when the <see cref="UltraButton.AutoRepeat"/> property is True.
		''' </summary>
		''' <remarks>
        ''' <para class="body">Setting the <b>AutoRepeatDelay</b> property to 250 specifies that the <b>Click</b> event is repeatedly raised after the left mouse button has been down 250 ms. <seealso cref="UltraButton.AutoRepeatInterval"/></para>
        ''' <para class="note"><b>Note:</b> The <b>AutoRepeatDelay</b> property setting is used only if the <see cref="UltraButton.AutoRepeat"/> property is set to <b>true</b>.</para>
		''' </remarks>
		<LocalizedCategory("LC_Behavior"), _
		 LocalizedDescription("LD_UltraButton_P_AutoRepeatDelay"), _
		 DefaultValue(AutoRepeatDelayDefault)> _
		Public Property AutoRepeatDelay() As Integer
			Get
				Return _autoRepeatDelay
			End Get
			Set(ByVal Value As Integer)
				If _autoRepeatDelay = Value Then
					Exit Property
				End If

				' Zero is allowed. With a delay of 0 or less, the first Space key-down starts the
				' interval phase at once.
				If Value < 0 Then
                    Throw New ArgumentOutOfRangeException(SR.GetString("LE__Exception_2"), Value, SR.GetString("LE__Exception_4"))
				End If

				_autoRepeatDelay = Value
				Me.NotifyPropChange(ButtonPropertyIds.AutoRepeatDelay)
			End Set
		End Property
#End Region 'AutoRepeatDelay

#Region "AutoRepeatInterval"
		Private Const AutoRepeatIntervalDefault As Integer = 100
		Private _autoRepeatInterval As Integer = AutoRepeatIntervalDefault

		''' <summary>
        ''' Returns or sets the time (in milliseconds) between <see cref="UltraButton.Click"/> events when the <see cref="UltraButton.AutoRepeat"/> property is True.
		''' </summary>
		''' <remarks>
        ''' <para class="body">Setting the <b>AutoRepeatInterval</b> property to 500 specifies that the <b>Click</b> event is repeatedly raised every 500 ms after the <see cref="UltraButton.AutoRepeatDelay"/> has elapsed. <seealso cref="UltraButton.AutoRepeatDelay"/></para>
        ''' <para class="note"><b>Note:</b> The <b>AutoRepeatInterval</b> property setting is used only if the <see cref="UltraButton.AutoRepeat"/> property is set to <b>true</b>.</para>
		''' </remarks>
		<LocalizedCategory("LC_Behavior"), _
		 LocalizedDescription("LD_UltraButton_P_AutoRepeatInterval"), _
		 DefaultValue(AutoRepeatIntervalDefault)> _
		Public Property AutoRepeatInterval() As Integer
			Get
				Return _autoRepeatInterval
			End Get
			Set(ByVal Value As Integer)
				If _autoRepeatInterval = Value Then
					Exit Property
				End If

				' -1 is allowed. In ButtonKeyDown, -1 stops all repeats after the one click that
				' ends the delay.
				If Value < -1 Then
                    Throw New ArgumentOutOfRangeException(SR.GetString("LE__Exception_2"), Value, SR.GetString("LE__Exception_5"))
				End If

				_autoRepeatInterval = Value
				Me.NotifyPropChange(ButtonPropertyIds.AutoRepeatInterval)
			End Set
		End Property
#End Region 'AutoRepeatInterval

#Region "ControlUIElement"
		Dim controlElement As UltraButtonControlUIElement = Nothing

		Protected Overrides ReadOnly Property ControlUIElement() As Infragistics.Win.ControlUIElementBase
			Get
				' The element is created on first use and recreated if it has been disposed.
				If controlElement Is Nothing OrElse controlElement.Disposed Then
					controlElement = New UltraButtonControlUIElement(Me)
				End If
				Return controlElement
			End Get
		End Property
#End Region

#Region "ShapeImage"

        Private _shapeImage As System.Drawing.Image = Nothing

        ''' <summary>
        ''' Returns or sets the image that the <see cref="UltraButton"/> takes its shape from.
        ''' </summary>
        ''' <remarks>
        ''' <para class="body">When this property is set, the control creates a region and sets its Region property to the new region.</para>
        ''' <para class="body">The bitmap assigned to this property should be created with black pixels around the outline which indicates
        ''' where the button's shape will.  The interior of the shape should be entirely white.</para>
        ''' <para class="body">If a shape button is constructed solely from an image with dark pixels, the constructor will not discern a
        ''' suitable control region to use. To fix this, you can assign a white square image to the shape button's ShapeImage property.
        ''' Once the control has constructed a suitable Region from the image, you can remove the ShapeImage.</para>
        ''' <para class="body">Alternatively, you could change the ShapeImage on the form, then copy the Region associated with that button.
        ''' Use the control's Region property to achieve this.  For example, if you create a button in the Designer and set a dark image as
        ''' its ShapeImage, the form's InitializeComponent method will include the following line:</para>
        ''' <para class="code">Me.UltraButton1.Region = New [System.Drawing.Region](CType(resources.GetObject("UltraButton1.Region"), [System.Drawing.Region]))</para>
        ''' <para class="body">You can copy the string used to represent the control's Region in InitializeComponent, and use it to initialize
        ''' the control's Region property on other buttons.  This will create a button of identical shape to your original button.</para>
        ''' </remarks>
        <LocalizedDescription("LD_UltraButton_P_ShapeImage")> _
        <LocalizedCategory("LC_Appearance")> _
        <DefaultValue(CStr(Nothing))> _
        Public Property ShapeImage() As System.Drawing.Image
            Get
                Return Me._shapeImage
            End Get
            Set(ByVal Value As System.Drawing.Image)
                If Me._shapeImage Is Value Then
                    Exit Property
                    End If

                Me._shapeImage = Value

                ' The value is forwarded only if the helper already exists. A helper created later
                ' takes _shapeImage in its constructor.
                If Not Me._imageRegion Is Nothing Then
                    Me.ImageRegion.ShapeImage = Value
                    End If

                ' Passing True makes the child elements re-layout, so the new shape is drawn on
                ' the next paint.
                Me.ControlUIElement.DirtyChildElements(True)

                Me.NotifyPropChange(ButtonPropertyIds.ShapeImage)
            End Set
        End Property


        ''' <summary>
        ''' Gets the helper that builds the control's region from the <see cref="ShapeImage"/>.
        ''' </summary>
        Protected Friend ReadOnly Property ImageRegion() As Infragistics.Win.ImageRegion
            Get
                ' create the image region helper the first time it is accessed
                '
                If Me._imageRegion Is Nothing Then
                    ' The helper starts from the current image and size. OnSizeChanged keeps its
                    ' size current.
                    Me._imageRegion = New Infragistics.Win.ImageRegion(Me._shapeImage, Me.Size)

                    ' hook the image regions events
                    '
                    AddHandler Me._imageRegion.RegionCreated, AddressOf Me.OnImageRegionCreated
                    ' These two events copy the helper's region to the control, or clear it.
                    AddHandler Me._imageRegion.RegionDestroyed, AddressOf Me.OnImageRegionDestroyed
                End If

                Return Me._imageRegion
            End Get
        End Property

        Private _imageRegion As Infragistics.Win.ImageRegion

#End Region ' ShapeImage

#End Region ' Properties

#Region "Methods"

#Region "ButtonStyleResolved"

        ''' <summary>
        ''' Returns the button style based on the <see cref="ButtonStyle"/> and windows themes state.
        ''' </summary>
        ''' <seealso cref="ButtonStyle"/>
        ''' <seealso cref="SupportThemes"/>
        ''' <seealso cref="Infragistics.Win.Misc.XPThemes.IsThemeActive"/>
        <Browsable(False), _
         DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Overrides ReadOnly Property ButtonStyleResolved() As UIElementButtonStyle
            Get

                ' A shape image keeps ButtonStyle even while themes are active. This repeats the
                ' base resolution rather than calling it, so changes to the base do not reach
                ' here.
                If Me.SupportThemes AndAlso XPThemes.IsThemeActive AndAlso Me.ShapeImage Is Nothing Then
                    Return UIElementButtonStyle.Button
                End If

                If UIElementButtonStyle.Default = Me.ButtonStyle Then
                    Return UIElementButtonStyle.Button
                End If

                Return Me.ButtonStyle
            End Get
        End Property

#End Region 'ButtonStyleResolved

#Region "ButtonKeyDown"
		Protected Overrides Sub ButtonKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
			' Only an unhandled Space key is handled. Other keys fall through untouched.
			If Not e.Handled AndAlso e.KeyCode = Keys.Space Then
				Dim element As UltraButtonUIElement = TryCast(Me.ControlUIElement.GetDescendant(GetType(UltraButtonUIElement)), UltraButtonUIElement)
				' If the element holds mouse capture, a mouse press is in progress, and the key
				' leaves the element's state alone.
				If Not element Is Nothing AndAlso Not Me.ControlUIElement.ElementWithMouseCapture Is element Then
					' Child elements are dirtied only on the change into the pressed state, not on
					' every repeated key-down.
					If Not element.IsMouseDown Then
						element.DirtyChildElements(True)
					End If
					' This sets the pressed state that ResolveAppearance checks, so
					' PressedAppearance shows while Space is held.
					element.ButtonState = UIElementButtonState.MouseDownAndOver
				End If
				If Me.AutoRepeat Then

					' Worked example: with delay 250, interval 100 and key repeats every 33 ms,
					' clicks fire at 0, at the first repeat at or after 250, then at the first
					' repeat at or after each following 100 ms.
					Dim now As DateTime = DateTime.Now
					Dim span As TimeSpan = now.Subtract(Me.lastKeyDown)

					' The empty branches are the cases that fire. Any repeat that arrives too soon
					' returns without a click.
					If Me.passedAutoRepeatDelay AndAlso Me.AutoRepeatInterval <> -1 AndAlso _
						span.TotalMilliseconds >= Me.AutoRepeatInterval Then
					ElseIf Not Me.passedAutoRepeatDelay AndAlso span.TotalMilliseconds >= Me.AutoRepeatDelay Then
					Else
						Return
					End If

					If Not Me.passedAutoRepeatDelay Then
						' The first key-down, when lastKeyDown is MinValue, clicks but stays in
						' the delay phase unless the delay is 0 or less.
						If Me.lastKeyDown <> DateTime.MinValue OrElse Me.AutoRepeatDelay <= 0 Then
							Me.passedAutoRepeatDelay = True
						End If
					End If

					Me.lastKeyDown = now
					Me.OnClick(EventArgs.Empty)
				End If

			End If

		End Sub

		''' <summary>
		''' MinValue means no key-down since the last reset, so the next span is huge and the first
		''' press always clicks.
		''' </summary>
		Private lastKeyDown As DateTime = DateTime.MinValue
		Private passedAutoRepeatDelay As Boolean = False
#End Region ' ButtonKeyDown

#Region "ButtonKeyUp"
		Protected Overrides Sub ButtonKeyUp(ByVal e As System.Windows.Forms.KeyEventArgs)
			If e.KeyCode = Keys.Space Then

				Dim element As UltraButtonUIElement = TryCast(Me.ControlUIElement.GetDescendant(GetType(UltraButtonUIElement)), UltraButtonUIElement)
				If Not element Is Nothing AndAlso Not Me.ControlUIElement.ElementWithMouseCapture Is element Then
					If Not element.IsMouseDown Then
						element.DirtyChildElements(True)
					End If
					' Reset releases the pressed look that ButtonKeyDown set, unless a mouse
					' capture owns the element.
					element.Reset()
				End If
				Me.ControlUIElement.DirtyChildElements(True)
                ' The next Space press then starts again with an immediate click and the full
                ' delay.
                Me.ResetAutoRepeatKeyInfo()

				' Without AutoRepeat, the click fires on release. With AutoRepeat, clicks have
				' already fired on the key-downs.
				If Not e.Handled AndAlso Not Me.AutoRepeat Then
					Me.OnClick(EventArgs.Empty)
					e.Handled = True

				End If
			End If
		End Sub
#End Region ' ButtonKeyUp

#Region "ResolveAppearance"

        Public Overloads Overrides Sub ResolveAppearance(ByRef appearance As Infragistics.Win.AppearanceData, ByRef requestedProps As AppearancePropFlags)
            ' retrieve the button element if there is one
            '
            Dim buttonElement As UltraButtonUIElement = TryCast(Me.ControlUIElement.GetDescendant(GetType(UltraButtonUIElement)), UltraButtonUIElement)

            ' resolve appearance based upon state
            '
            If Not buttonElement Is Nothing Then
                Me.ResolveAppearance(buttonElement.ButtonState, appearance, requestedProps)
            Else
                ' Nothing means no state bits, so neither the pressed nor the hot-track appearance
                ' is merged.
                Me.ResolveAppearance(Nothing, appearance, requestedProps)
            End If

        End Sub

#End Region ' ResolveAppearance

#Region "CalculatePreferredSize"

        Protected Overrides Function CalculatePreferredSize() As Size
            ' Without a shape image, the base size applies, including the focus rectangle, outline
            ' and borders.
            If Me.ShapeImage Is Nothing Then
                Return MyBase.CalculatePreferredSize()
                End If

            ' ShapeButtons have no scroll bars, focus rects, or text, and they default to an image
            ' that sets the preferred size.
            '
            Return Me.ShapeImage.Size
        End Function

#End Region 'CalculatePreferredSize

#Region "DefaultSize"

        Protected Overrides ReadOnly Property DefaultSize() As System.Drawing.Size
            Get
                ' This matches the default size of the standard Windows Forms Button.
                Return New System.Drawing.Size(75, 23)
            End Get
        End Property

#End Region 'DefaultSize

#End Region ' Methods

#Region "Events"

#Region "Event Handlers"

#Region "OnImageRegionDestroyed"

        Private Sub OnImageRegionDestroyed(ByVal sender As Object, ByVal e As System.EventArgs)
            ' whenever an image region is destroyed, set our control's region to null
            '
            MyBase.Region = Nothing
        End Sub

#End Region ' OnImageRegionDestroyed

#Region "OnImageRegionCreated"

        Private Sub OnImageRegionCreated(ByVal sender As Object, ByVal e As System.EventArgs)
            ' whenever an image region is created, set our control's region too
            '
            If Not Me.ImageRegion.Region Is Nothing Then
                ' Clone gives the control its own Region object, separate from the one the helper
                ' holds.
                MyBase.Region = Me._imageRegion.Region.Clone()
            End If

        End Sub

#End Region ' OnImageRegionCreated

#Region "OnMouseUp"
        Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
            ' A click needs a capture started on this control, AutoRepeat off, and the left
            ' button.
            If MyBase.Capture AndAlso Not Me.AutoRepeat AndAlso 0 <> (e.Button And System.Windows.Forms.MouseButtons.Left) Then
                ' Releasing outside DisplayRectangle cancels the click.
                If Me.DisplayRectangle.Contains(New System.Drawing.Point(e.X, e.Y)) Then
                    If Not Me.IsValidationCancelled Then
                        If Not Me.controlElement Is Nothing AndAlso MyBase.IsHandleCreated Then
                            Me.controlElement.TerminateCapture()

                            ' force a redraw so that terminate capture can do it's stuff
                            '
                            MyBase.Refresh()
                        End If
                        Me.OnClick(EventArgs.Empty)
                    End If
                End If
            End If
            ' The base runs last, after any click, so MouseUp handlers see the state after the
            ' click.
            MyBase.OnMouseUp(e)
        End Sub
#End Region ' OnMouseUp

#Region "OnSizeChanged"

        Protected Overrides Sub OnSizeChanged(ByVal e As System.EventArgs)
            ' This property is read on every resize, so the helper is created at the first size
            ' change even without a shape image.
            Me.ImageRegion.ShapeSize = Me.Size
            MyBase.OnSizeChanged(e)
        End Sub

#End Region 'OnSizeChanged

#Region "OnLostFocus"
        Protected Overrides Sub OnLostFocus(ByVal e As System.EventArgs)
            MyBase.OnLostFocus(e)

            ' clear out the key info to support AutoRepeat behavior
            '
            Me.ResetAutoRepeatKeyInfo()

            Dim element As UltraButtonUIElement = TryCast(Me.ControlUIElement.GetDescendant(GetType(UltraButtonUIElement)), UltraButtonUIElement)
            If Not element Is Nothing Then
                ' Reset releases a pressed look left by a Space key that was still held.
                element.Reset()
            End If
        End Sub
#End Region 'OnLostFocus

#End Region ' Event Handlers

#Region "Functions to Invoke Events"

        Friend Sub InvokeClick()
            ' This calls OnClick directly, bypassing PerformClick's CanSelect and validation
            ' checks.
            Me.OnClick(EventArgs.Empty)
        End Sub

#End Region 'Functions to Invoke Events

#End Region ' Events

#Region "Private Methods"
        Private Sub ResetAutoRepeatKeyInfo()
            Me.passedAutoRepeatDelay = False
            Me.lastKeyDown = DateTime.MinValue
        End Sub
#End Region ' Private Methods

#Region "About"

        <Editor(GetType(AboutDialogEditor), GetType(System.Drawing.Design.UITypeEditor)), _
        DesignOnly(True), EditorBrowsable(EditorBrowsableState.Never), _
        LocalizedCategory("LC_Design"), LocalizedDescription("LD_UltraButton_P_About"), _
        MergableProperty(False), ParenthesizePropertyName(True), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property About() As Object
            Get
                ' The attached editor shows the dialog. The value itself is never used.
                Return Nothing
            End Get
        End Property
#End Region ' About

#Region "IUltraLicensedComponent Members"

        Private ReadOnly Property License() As Infragistics.Shared.UltraLicense Implements Infragistics.Shared.IUltraLicensedComponent.License
            Get
                Return Me._license
            End Get
        End Property

#End Region 'IUltraLicensedComponent

#Region "CreateAccessibilityInstance"

        ''' <summary>
        ''' Creates a new instance of the <see cref="System.Windows.Forms.AccessibleObject"/> class for the control.
        ''' </summary>
        ''' <returns>The new <see cref="System.Windows.Forms.AccessibleObject"/> for the control.</returns>
        Protected Overrides Function CreateAccessibilityInstance() As System.Windows.Forms.AccessibleObject
            Return New UltraButtonAccessibleObject(Me)
        End Function

        ''' <summary>
        ''' Provides accessibility information for an <see cref="UltraButton"/>.
        ''' </summary>
        Protected Class UltraButtonAccessibleObject
            Inherits UltraControlAccessibleObject

            Private button As UltraButton

            ''' <summary>
            ''' Initializes the <see cref="UltraButtonAccessibleObject"/>.
            ''' </summary>
            ''' <param name="button">The <see cref="UltraButton"/> that the accessible object represents.</param>
            Public Sub New(ByVal button As UltraButton)
                MyBase.New(button)

                Me.button = button
            End Sub

            ''' <summary>
            ''' Returns a <see cref="String"/> that indicates the description for the default action that is associated with the object.
            ''' </summary>
            Public Overrides ReadOnly Property DefaultAction() As String
                Get
                    Return SR.GetString("DefaultAction_Press")
                End Get
            End Property

            ''' <summary>
            ''' Performs the default action associated with the accessible object.
            ''' </summary>
            Public Overrides Sub DoDefaultAction()
                ' This clicks without validation, through InvokeClick.
                Me.button.InvokeClick()
            End Sub

            ''' <summary>
            ''' Gets the <see cref="AccessibleObject"/> that currently has keyboard focus.
            ''' </summary>
            ''' <returns>The <see cref="AccessibleObject"/> that currently has keyboard focus or a null reference (Nothing in Visual Basic) if this object or one of its child controls has the focus.</returns>
            Public Overrides Function GetFocused() As System.Windows.Forms.AccessibleObject
                If Me.button.Focused Then
                    Return Me
                Else
                    Return Me.GetFocusedChildControl()
                End If
            End Function

            ''' <summary>
            ''' Gets the accessible parent selected descendant of this object.
            ''' </summary>
            ''' <returns><c>Nothing</c></returns>
            Public Overrides Function GetSelected() As System.Windows.Forms.AccessibleObject
                Return Nothing
            End Function

            ''' <summary>
            ''' Retrieves the object if a child is at the specified screen coordinates.
            ''' </summary>
            ''' <param name="x">The <i>x</i> screen coordinate.</param>
            ''' <param name="y">The <i>y</i> screen coordinate.</param>
            ''' <returns>This control's object if the location is within the control.</returns>
            Public Overrides Function HitTest(ByVal x As Integer, ByVal y As Integer) As System.Windows.Forms.AccessibleObject
                Dim result As AccessibleObject = MyBase.HitTest(x, y)

                If result IsNot Me Then
                    Return result
                End If

                Return Me
            End Function

            ''' <summary>
            ''' Navigates to another accessible object.
            ''' </summary>
            ''' <param name="navdir">One of the <see cref="AccessibleNavigation"/> values.</param>
            ''' <returns>The accessible object in the specified direction.</returns>
            Public Overrides Function Navigate(ByVal navdir As System.Windows.Forms.AccessibleNavigation) As System.Windows.Forms.AccessibleObject
                Return MyBase.Navigate(navdir)
            End Function

            ''' <summary>
            ''' Gets the role of this accessible object.
            ''' </summary>
            Public Overrides ReadOnly Property Role() As System.Windows.Forms.AccessibleRole
                Get
                    ' An explicit AccessibleRole on the control wins. Otherwise the role is
                    ' PushButton.
                    If Me.button.AccessibleRole <> AccessibleRole.Default Then
                        Return MyBase.Role
                    End If

                    Return AccessibleRole.PushButton
                End Get
            End Property

            ''' <summary>
            ''' Gets the state of this accessible object.
            ''' </summary>
            Public Overrides ReadOnly Property State() As System.Windows.Forms.AccessibleStates
                Get
                    ' Nothing is zero here, which means no states.
                    Dim result As AccessibleStates = Nothing

                    ' Disabled takes precedence, so a disabled button reports neither Focusable
                    ' nor Invisible.
                    If Me.button.Enabled = False Then
                        result = result Or AccessibleStates.Unavailable
                    ElseIf Me.button.Visible Then
                        ' Focusable follows AcceptsFocus, matching whether the control can take
                        ' focus.
                        If Me.button.AcceptsFocus Then
                            result = result Or AccessibleStates.Focusable
                        End If

                        If Me.button.Focused = True Then
                            result = result Or AccessibleStates.Focused
                        End If
                    Else
                        result = result Or AccessibleStates.Invisible
                    End If

                    ' Offscreen is added whenever Bounds is empty, independent of the states
                    ' above.
                    If Me.button.Bounds.IsEmpty Then
                        result = result Or AccessibleStates.Offscreen
                    End If

                    Return result
                End Get
            End Property

            ''' <summary>
            ''' Gets the <see cref="UltraButton"/> control.
            ''' </summary>
            Public ReadOnly Property UltraButton() As UltraButton
                Get
                    Return Me.button
                End Get
            End Property
        End Class

#End Region 'CreateAccessibilityInstance
    End Class

End Namespace
