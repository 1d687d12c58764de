Option Strict On

Imports System.Windows.Forms
Imports Infragistics.Shared
Imports Infragistics.Win

Namespace Infragistics.Win.UltraWinSchedule.MonthViewSingle

    ''' <summary>
    ''' Drop-down button inside an owner header. A press asks the enclosing OwnerHeaderUIElement to
    ''' drop down, and the button takes its appearance from the owner header.
    ''' </summary>
    Public Class OwnerHeaderDropDownButtonUIElement
        Inherits DropDownButtonUIElement

        Friend Const PADDING As Integer = 1
        Friend Const MAX_HEIGHT As Integer = 16

        Private _ultraMonthViewSingleBase As UltraMonthViewSingleBase = Nothing
        Private _ownerHeaderUIElement As OwnerHeaderUIElement = Nothing
        Private accessibleObject As AccessibleObject = Nothing

#Region "Constructor"
        ''' <summary>
        ''' Constructor: Creates a OwnerHeaderDropDownButtonUIElement.
        ''' </summary>
        ''' <param name="parent">The parent element</param>
        Public Sub New(parent As UIElement)
            MyBase.New(parent)
        End Sub

#End Region

#Region "UltraMonthViewSingleBase"
        ''' <summary>
        ''' The UltraMonthViewSingleBase control
        ''' </summary>
        Public ReadOnly Property UltraMonthViewSingleBase() As UltraMonthViewSingleBase
            Get
                ' The control is cast once and cached. TryCast gives Nothing when the host is not
                ' an UltraMonthViewSingleBase, and in that case the cast is tried again on the
                ' next access.
                If (Me._ultraMonthViewSingleBase Is Nothing) Then
                    Me._ultraMonthViewSingleBase = TryCast(Me.Control, UltraMonthViewSingleBase)
                End If

                Return Me._ultraMonthViewSingleBase
            End Get
        End Property
#End Region

#Region "OwnerHeaderUIElement"
        ''' <summary>
        ''' The OwnerHeaderUIElement which contains the OwnerHeaderDropDownButtonUIElement
        ''' </summary>
        Friend ReadOnly Property OwnerHeaderUIElement() As OwnerHeaderUIElement
            Get
                If (Me._ownerHeaderUIElement Is Nothing) Then
                    ' The header is found by walking up the ancestors, then cached. The result is
                    ' Nothing if this button is not placed under an OwnerHeaderUIElement.
                    Me._ownerHeaderUIElement = TryCast(Me.GetAncestor(GetType(OwnerHeaderUIElement)), OwnerHeaderUIElement)
                End If

                Return Me._ownerHeaderUIElement

            End Get
        End Property
#End Region

#Region "DropDown"
        ''' <summary>
        ''' Sets the ButtonState to MouseDownAndOver so that the button remains down.
        ''' </summary>
        ''' <remarks>The DoDropDown method must be implemented by the parent element.</remarks>
        Friend Sub DropDown()
            ' set the button state to DropDown so that it remains Down
            Me.ButtonState = UIElementButtonState.MouseDownAndOver

            ' DoDropDown runs while the state is MouseDownAndOver, so the button draws pressed for
            ' the whole drop down. The state goes back to MouseOver only after DoDropDown returns.
            ' The button must sit inside an OwnerHeaderUIElement for this call to work.
            Me.OwnerHeaderUIElement.DoDropDown(Me.Rect)

            ' set the button state back to MouseOver
            Me.ButtonState = UIElementButtonState.MouseOver
        End Sub

#End Region

#Region "MyBase Overrides"
        ''' <summary>
        ''' Returns false because the dropdown button does not need exterior painting.
        ''' </summary>
        ''' <param name="drawParams">Reference to a UIElementDrawParams structure 
        ''' that contains the drawing parameters for this element</param>
        ''' <returns>Returns false so that the default DrawTheme method is 
        ''' called by the calling DrawElements method in the UIElement class. The drawParams
        ''' argument may be modified by this method before being used by the default DrawTheme method.</returns>
        ''' <remarks>If a custom theme is not required then this method can be excluded.</remarks>
        Protected Overrides Function DrawTheme(ByRef drawParams As UIElementDrawParams) As Boolean

            ' since there is no exterior painting all painting is done
            ' in InitAppearance event of the OwnerHeaderUIElement
            Return False

        End Function

        ''' <summary>
        ''' Returns the style of the button.
        ''' </summary>
        Public Overrides ReadOnly Property ButtonStyle() As UIElementButtonStyle
            Get
                ' use PopupSoftBorderless so the button is drawn without a border
                ' and the images are drawn within the client rectangle of the button
                Return UIElementButtonStyle.PopupSoftBorderless
            End Get
        End Property

        ''' <summary>
        ''' DropDown the OwnerHeaderDropDownButtonUIElement.
        ''' </summary>
        ''' <param name="e">The
        ''' <see cref="System.Windows.Forms.MouseEventArgs"/>
        ''' the element is to evaluate.</param>
        ''' <param name="adjustableArea">A boolean value if the element should handle the mouse down event.</param>
        ''' <param name="captureMouseForElement">A
        ''' <see cref="Infragistics.Win.UIElement"/>
        ''' which should capture the mouse.</param>
        ''' <returns>True to prevent other elements from evaluating the mouse click. False to continue evaluation.</returns>
        Protected Overrides Function OnMouseDown(e As System.Windows.Forms.MouseEventArgs, adjustableArea As Boolean, ByRef captureMouseForElement As UIElement) As Boolean

            ' dropdown the OwnerHeaderDropDownButtonUIElement
            Me.DropDown()

            ' return true to prevent the parent element from processing
            ' the mousedown and changing the ButtonState of this element
            Return True

        End Function

        ''' <summary>
        ''' Initializes the appearance of the element by setting the AppearanceData structure
        ''' that is passed in by reference.
        ''' </summary>
        ''' <param name="appearance">An AppearanceData structure that is to be filled in by the 
        ''' element whose appearance was requested.</param>
        ''' <param name="requestedProps">In input parameter that determines which properties are being
        ''' requested by the caller.</param>
        Protected Overrides Sub InitAppearance(ByRef appearance As Infragistics.Win.AppearanceData, ByRef requestedProps As Infragistics.Win.AppearancePropFlags)

            If Not Me.OwnerHeaderUIElement Is Nothing Then

                ' If a background image is requested and not yet set, the flag is removed from the
                ' request. Then ResolveOwnerHeaderAppearance does not put the header's background
                ' image on the button. requestedProps is ByRef, so the caller also sees the flag
                ' cleared.
                If ((requestedProps And AppearancePropFlags.ImageBackground) = AppearancePropFlags.ImageBackground AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.ImageBackground)) Then
                    requestedProps = requestedProps And Not AppearancePropFlags.ImageBackground

                End If

                ' Resolves against the owner header appearance of the same owner, so the button
                ' matches its header.
                Me.UltraMonthViewSingleBase.ResolveOwnerHeaderAppearance(Me._ownerHeaderUIElement.Owner, appearance, requestedProps)

            End If

        End Sub

        ''' <summary>
        ''' Returns True.  
        ''' </summary>
        Public Overrides ReadOnly Property IsAccessibleElement() As Boolean
            Get
                Return True
            End Get

        End Property

        ''' <summary>
        ''' Returns OwnerHeaderDropDownButtonAccessibleObject for this UIElement.
        ''' </summary>
        Public Overrides ReadOnly Property AccessibilityInstance() As AccessibleObject
            Get
                ' The accessible object is created on first request and reused after that.
                If Me.accessibleObject Is Nothing Then

                    Dim ultraMonthViewSingle As UltraMonthViewSingle = TryCast(Me.Control, UltraMonthViewSingle)
                    If Not ultraMonthViewSingle Is Nothing Then
                        ' UltraMonthViewSingle may supply its own accessible object through
                        ' CreateAccessibilityInstance. That object is cached and returned
                        ' immediately.
                        Me.accessibleObject = ultraMonthViewSingle.CreateAccessibilityInstance(Me)
                        Return Me.accessibleObject
                    End If

                    ' Fallback for any host other than UltraMonthViewSingle.
                    Me.accessibleObject = New OwnerHeaderDropDownButtonAccessibleObject(Me).AccessibleObject
                End If

                Return Me.accessibleObject
            End Get
        End Property

#End Region

#Region "OwnerHeaderDropDownButtonAccessibleObject Class"

        ''' <summary>
        ''' This class represents the Owner DropDown button of UltraMonthViewSingle 
        ''' </summary>
        Public Class OwnerHeaderDropDownButtonAccessibleObject
            Inherits UIElementAccessibleObject

            Private ownerHeaderDropDownButtonUIElement As OwnerHeaderDropDownButtonUIElement

            ''' <summary>
            ''' Creates a new instance of this class
            ''' </summary>
            ''' <param name="ownerHeaderDropDownButtonUIElement">The OwnerHeaderDropDownButtonUIElement to be associated with the accessiblity object instance</param>
            Public Sub New(ownerHeaderDropDownButtonUIElement As OwnerHeaderDropDownButtonUIElement)
                ' Screen readers see this element as a push button with a fixed name.
                MyBase.New(ownerHeaderDropDownButtonUIElement, System.Windows.Forms.AccessibleRole.PushButton, "Owner DropDown Button")

                If ownerHeaderDropDownButtonUIElement Is Nothing Then
                    Throw New ArgumentNullException("ownerHeaderDropDownButtonUIElement")
                End If

                Me.ownerHeaderDropDownButtonUIElement = ownerHeaderDropDownButtonUIElement
            End Sub

            ''' <summary>
            ''' Returns the description of the default action of the button.
            ''' </summary>
            Public Overrides ReadOnly Property DefaultAction() As String
                Get
                    Return SR.GetString("Accessible_DefaultAction_Press")
                End Get
            End Property

            ''' <summary>
            ''' Calls the Dropdown of the OwnerHeaderDropDownButtonUIElement
            ''' </summary>
            Public Overrides Sub DoDefaultAction()
                ' The default action drops down exactly as a mouse press does.
                Me.ownerHeaderDropDownButtonUIElement.DropDown()
            End Sub

            ''' <summary>
            ''' Navigates to another accessible object.
            ''' </summary>
            ''' <param name="navdir">One of the AccessibleNavigation values.</param>
            ''' <returns>The accessible object in the given direction.</returns>
            Public Overrides Function Navigate(navdir As AccessibleNavigation) As AccessibleObject
                Select Case navdir
                    Case AccessibleNavigation.Down,
                         AccessibleNavigation.[Next]

                        ' Down and Next go to the month area of the same owner column. If the
                        ' OwnerUIElement ancestor or the MonthAreaUIElement is missing, navigation
                        ' falls through to the base.
                        Dim ownerUIElement As UIElement = Me.ownerHeaderDropDownButtonUIElement.GetAncestor(GetType(OwnerUIElement))

                        If ownerUIElement Is Nothing Then
                            Exit Select
                        End If

                        Dim monthAreaUIElement As UIElement = ownerUIElement.GetDescendant(GetType(MonthAreaUIElement))

                        If monthAreaUIElement Is Nothing Then
                            Exit Select
                        End If

                        Dim monthAreaAccessibleObject As AccessibleObject = monthAreaUIElement.AccessibilityInstance

                        Return monthAreaAccessibleObject
                End Select

                Return MyBase.Navigate(navdir)
            End Function

            ''' <summary>
            ''' Returns the current state of the button.
            ''' </summary>
            ''' <value>One of the System.Windows.Forms.AccessibleStates values.</value>
            Public Overrides ReadOnly Property State() As AccessibleStates
                Get
                    ' If the control is disabled, the state is only Unavailable, and visibility is
                    ' not checked. If it is enabled, a disabled button adds Unavailable and a
                    ' hidden control adds Invisible. Empty bounds always add Offscreen. A host
                    ' that is not an UltraMonthViewSingleBase gets no flags at all.
                    Dim states As AccessibleStates = CType(0, AccessibleStates)
                    Dim ultraMonthViewSingleBase As UltraMonthViewSingleBase = TryCast(Me.ownerHeaderDropDownButtonUIElement.Control, UltraMonthViewSingleBase)

                    If ultraMonthViewSingleBase Is Nothing Then
                        Return states
                    End If

                    If Not ultraMonthViewSingleBase.Enabled Then
                        states = states Or AccessibleStates.Unavailable
                    Else
                        If Not Me.ownerHeaderDropDownButtonUIElement.Enabled Then
                            states = states Or AccessibleStates.Unavailable
                        End If

                        If Not ultraMonthViewSingleBase.Visible Then
                            states = states Or AccessibleStates.Invisible
                        End If
                    End If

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
