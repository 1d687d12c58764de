' Displays one DateButton of an UltraCalendarCombo as a raised push button and routes its
' appearance, tooltips, clicks and accessibility through the owning control. The constructor
' caches the button and the control and copies the caption into Text, and Reset later swaps in
' another button without rebuilding the element. Appearance comes from the control when the
' element has no CalendarComboEditorUIElement ancestor, and from that editor's owner otherwise. A
' nested accessible object reports the element as a push button and moves keyboard navigation
' among the sibling date buttons, the right month scroll button and the visible months.
#Region "Imports"
Imports Infragistics.Win.UltraWinSchedule.MonthViewMulti
Imports Infragistics.Win.UltraWinSchedule.CalendarCombo
#End Region

#Region "UltraWinSchedule.Design"
Namespace Infragistics.Win.UltraWinSchedule.CalendarCombo

#Region "DateButtonUIElement"
    ''' <summary>
    ''' UIElement derived from ButtonUIElement for displaying <see cref="DateButton"/> objects.
    ''' </summary>
    Public Class DateButtonUIElement
        Inherits ButtonUIElement

#Region "Private Variables"
        ''' <summary>
        ''' The button whose caption, tooltip and action this element presents; replaced by Reset.
        ''' </summary>
        Private currentDateButton As DateButton = Nothing
        ''' <summary>
        ''' Cached once in the constructor and used without a null check by InitAppearance, hover,
        ''' leave, click and ButtonStyle.
        ''' </summary>
        Private owningControl As UltraCalendarCombo = Nothing
#End Region

        ''' <summary>
        ''' Public constructor.
        ''' </summary>
        ''' <param name="parent">Parent of this element.</param>
        ''' <param name="db">DateButton that this element will use as a primary context.</param>
        Public Sub New(ByVal parent As UIElement, ByVal db As DateButton)
            MyBase.New(parent)
            ' The argument is checked before any state is stored; a null button throws
            ' ArgumentNullException with no parameter name.
            If db Is Nothing Then
                Throw New ArgumentNullException()
            End If
            Me.currentDateButton = db
            ' CType fails if the hosting control is of another type, so the parent must already be
            ' attached to an UltraCalendarCombo when this runs.
            Me.owningControl = CType(Me.ControlElement.UltraControl, UltraCalendarCombo)
            ' The caption is copied, not bound, so a later caption change shows only after Reset
            ' copies it again.
            Me.Text = db.Caption
            ' Set the primary context for this element to be the DateButton.
            Me.PrimaryContext = db
        End Sub

        ''' <summary>
        ''' The <see cref="DateButton"/> object that provides this elements context.
        ''' </summary>
        Public ReadOnly Property DateButton() As DateButton
            Get
                Return Me.currentDateButton
            End Get
        End Property

        ''' <summary>
        ''' Lets an existing element be reused for another DateButton; only the cached button and
        ''' Text change, while PrimaryContext and owningControl keep the values set in the
        ''' constructor.
        ''' </summary>
        Friend Sub Reset(ByVal db As DateButton)
            If db Is Nothing Then
                Throw New ArgumentNullException()
            End If
            Me.currentDateButton = db
            Me.Text = db.Caption
        End Sub

#Region "Override Properties/Methods"

#Region "BorderStyle"
        ''' <summary>
        ''' Get the UIElementBorderStyle for this UIElement.
        ''' </summary>
        Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
            Get
                ' Fixed to Raised whatever ButtonStyle resolves to.
                Return UIElementBorderStyle.Raised
            End Get
        End Property
#End Region

#Region "InitAppearance(...)"
        ''' <summary>
        ''' Init the appearance for the element.
        ''' </summary>
        ''' <param name="appearance">The appearance object to initialize.</param>
        ''' <param name="requestedProps">The requested properties to initialize.</param>
        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As Infragistics.Win.AppearancePropFlags)
            ' The ancestor lookup picks the resolution path: no editor ancestor means the control
            ' resolves the appearance directly.
            Dim dateButtonEditorElement As CalendarComboEditorUIElement = TryCast(Me.GetAncestor(GetType(CalendarComboEditorUIElement)), CalendarComboEditorUIElement)
            If dateButtonEditorElement Is Nothing Then
                Me.owningControl.ResolveDateButtonAppearace(appearance, requestedProps)
                ' Copies the resolved alignment onto the element so its text layout follows the
                ' control's date button appearance.
                Me.TextHAlign = appearance.TextHAlign
                Me.TextVAlign = appearance.TextVAlign
            Else
                ' Try to resolve the appearance through the editor that 
                ' owns this element. First try custom, then button.
                Dim gotCustom As Boolean = dateButtonEditorElement.Owner.ResolveAppearance(dateButtonEditorElement.OwnerContext, appearance, requestedProps, EmbeddableEditorArea.Custom, dateButtonEditorElement.IsHotTracking, "DateButton")
                ' This runs whether or not the custom "DateButton" area resolved anything, so both
                ' areas get a chance to fill the same appearance.
                Dim gotButton As Boolean = dateButtonEditorElement.Owner.ResolveAppearance(dateButtonEditorElement.OwnerContext, appearance, requestedProps, EmbeddableEditorArea.[Button], dateButtonEditorElement.IsHotTracking)

                ' If we didn't get either appearance, resolve the appearance
                ' normally.
                If Not gotCustom AndAlso Not gotButton Then
                    ' The base resolution is used only when neither the custom area nor the Button
                    ' area reported success.
                    MyBase.InitAppearance(appearance, requestedProps)
                End If
            End If
        End Sub
#End Region

#Region "OnMouseHover/OnMouseLeave"
        Protected Overrides Sub OnMouseHover()
            MyBase.OnMouseHover()
            ' Tooltips are suppressed at design time, and the hide call is skipped in the same
            ' case so the two stay paired.
            If Not Me.owningControl.IsDesignMode Then
                Me.owningControl.DisplayButtonToolTip(Me.currentDateButton)
            End If
        End Sub

        Protected Overrides Sub OnMouseLeave()
            MyBase.OnMouseLeave()
            If Not Me.owningControl.IsDesignMode Then
                Me.owningControl.HideButtonToolTip()
            End If
        End Sub
#End Region

#Region "OnClick"
        Protected Overrides Sub OnClick()
            ' Only a click made with the left button triggers the date button action; the base
            ' OnClick still runs for every click.
            If leftButtonDown Then
                Me.owningControl.HandleDateButtonAction(Me.currentDateButton)
            End If
            MyBase.OnClick()
        End Sub
#End Region

#Region "ButtonStyle"
        Public Overrides ReadOnly Property ButtonStyle() As UIElementButtonStyle
            Get
                ' An explicit style on the control is returned unchanged; only Default is resolved
                ' from CalendarLook.ViewStyle.
                Dim style As UIElementButtonStyle = Me.owningControl.ButtonStyle

                If UIElementButtonStyle.Default = style Then
                    Dim office2003Style As Boolean = ViewStyle.Office2003 = Me.owningControl.CalendarLook.ViewStyle
                    Dim vs2005Style As Boolean = ViewStyle.VisualStudio2005 = Me.owningControl.CalendarLook.ViewStyle

                    ' For example, ViewStyle.Office2003 gives Office2003ToolbarButton,
                    ' VisualStudio2005 gives VisualStudio2005Button, and any other view style
                    ' gives Button.
                    If office2003Style Then
                        style = UIElementButtonStyle.Office2003ToolbarButton
                    ElseIf vs2005Style Then
                        style = UIElementButtonStyle.VisualStudio2005Button
                    Else
                        style = UIElementButtonStyle.Button
                    End If
                End If

                Return style
            End Get
        End Property
#End Region

#Region "WantsMouseHoverNotification"
        Protected Overrides ReadOnly Property WantsMouseHoverNotification() As Boolean
            ' Override the WantsMouseHoverNotification property and return True. This is
            ' needed by the OnMouseHover method.
            Get
                ' Without this, OnMouseHover would not be called and the tooltip would never show.
                Return True
            End Get
        End Property
#End Region

#End Region

#Region "Accessibility"
        Public Overrides ReadOnly Property IsAccessibleElement() As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property AccessibilityInstance() As AccessibleObject
            Get
                ' Created lazily and cached in accessibleObject, so later calls return the same
                ' instance.
                If (Me.accessibleObject Is Nothing) Then
                    If (Not Me.owningControl Is Nothing) Then
                        ' The control's factory is preferred; the nested wrapper is used only when
                        ' no owning control is cached.
                        Me.accessibleObject = owningControl.CreateAccessibilityInstance(Me)
                    Else
                        Me.accessibleObject = (New DateButtonAccessibleObject(Me)).AccessibleObject
                    End If
                End If
                Return Me.accessibleObject
            End Get
        End Property
        Private accessibleObject As AccessibleObject = Nothing

        Public Class DateButtonAccessibleObject
            Inherits AccessibleObjectWrapper

            Private buttonElement As DateButtonUIElement

            Public Sub New(ByVal dateButtonUIElement As DateButtonUIElement)
                If dateButtonUIElement Is Nothing Then
                    Throw New ArgumentNullException("dateButtonUIElement")
                End If

                Me.buttonElement = dateButtonUIElement
            End Sub

            ''' <summary>
            ''' ClipRect is converted to screen coordinates; Empty is returned when the element is
            ''' gone or the control has no handle, which also makes State report Offscreen.
            ''' </summary>
            Public Overrides ReadOnly Property Bounds() As System.Drawing.Rectangle
                Get
                    ' Bounds supposed to be in screen coordinates.
                    '
                    Dim uiElement As UIElement = Me.DateButtonUIElement
                    If uiElement Is Nothing Then
                        Return Rectangle.Empty
                    End If

                    Dim control As Control = uiElement.Control
                    If control Is Nothing OrElse Not control.IsHandleCreated Then
                        Return Rectangle.Empty
                    End If

                    Return control.RectangleToScreen(uiElement.ClipRect)
                End Get
            End Property

            Public Overrides ReadOnly Property DefaultAction() As String
                Get
                    Return SR.GetString("DefaultAction_Press")
                End Get
            End Property

            Public Overrides ReadOnly Property Description() As String
                Get
                    Return Nothing
                End Get
            End Property

            Public Overrides Sub DoDefaultAction()
                ' Performs the same action as a left-button click and does nothing when no owning
                ' control is cached.
                Dim owningControl As UltraCalendarCombo = Me.DateButtonUIElement.owningControl
                If owningControl Is Nothing Then
                    Return
                End If

                owningControl.HandleDateButtonAction(Me.DateButtonUIElement.currentDateButton)
            End Sub

            Public Overrides Function GetChild(ByVal index As Integer) As AccessibleObject
                Return Nothing
            End Function

            Public Overrides Function GetChildCount() As Integer
                Return 0
            End Function

            Public Overrides Function GetFocused() As AccessibleObject
                Return Nothing
            End Function

            Protected Overrides Function GetMarshallingControl() As Control
                Return Me.DateButtonUIElement.Control
            End Function

            Public Overrides Function GetSelected() As AccessibleObject
                Return Nothing
            End Function

            Public Overrides ReadOnly Property Help() As String
                Get
                    Return Nothing
                End Get
            End Property

            Public Overrides Function HitTest(ByVal x As Integer, ByVal y As Integer) As AccessibleObject
                Return MyBase.HitTest(x, y)
            End Function

            Public Overrides Property Name() As String
                Get
                    Dim baseName As String = MyBase.Name
                    ' Falls back to the element's Text, the copied caption, when no name was
                    ' assigned.
                    Return If(baseName Is Nothing, Me.DateButtonUIElement.Text, baseName)
                End Get
                Set(ByVal Value As String)
                    MyBase.Name = Value
                End Set
            End Property

            Public Overrides Function Navigate(ByVal navdir As System.Windows.Forms.AccessibleNavigation) As AccessibleObject
                Dim result As AccessibleObject = Nothing
                Dim owningControl As UltraCalendarCombo = Me.DateButtonUIElement.owningControl
                If Not owningControl Is Nothing Then
                    ' Navigation works on the button's index in the control's DateButtons
                    ' collection.
                    Dim dbc As DateButtonsCollection = owningControl.DateButtons
                    Dim dbcCount As Integer = dbc.Count

                    Dim dbIndex As Integer = dbc.IndexOf(Me.DateButtonUIElement.DateButton)

                    Select Case navdir
                        Case AccessibleNavigation.Right
                            dbIndex += 1

                            ' With 3 buttons and the current one at index 2, Right gives index 3,
                            ' which is not below 3, so the result stays Nothing.
                            If dbIndex < dbcCount Then
                                result = dbc(dbIndex).AccessibilityObject
                            End If

                            Exit Select
                        Case AccessibleNavigation.Left
                            dbIndex -= 1

                            If dbIndex >= 0 Then
                                result = dbc(dbIndex).AccessibilityObject
                            End If

                            Exit Select

                        Case AccessibleNavigation.Next
                            dbIndex += 1

                            ' With 3 buttons and the current one at index 2, Next gives index 3,
                            ' which equals the count, so focus moves to the right month scroll
                            ' button instead of stopping.
                            If dbIndex < dbcCount Then
                                result = dbc(dbIndex).AccessibilityObject
                            ElseIf dbIndex = dbcCount Then
                                ' Navigate to the right month scroll button if one is present.
                                '
                                result = owningControl.RightMonthScrollButtonAccessibleObject
                            End If

                            Exit Select

                        Case AccessibleNavigation.Previous
                            dbIndex -= 1

                            ' Previous from index 0 gives -1 and moves to the last visible month
                            ' instead of stopping.
                            If dbIndex >= 0 Then
                                result = dbc(dbIndex).AccessibilityObject
                            ElseIf dbIndex < 0 Then
                                ' Navigate to the last month.
                                '
                                Dim visibleMonths As MonthViewMulti.VisibleMonths = owningControl.VisibleMonths
                                ' The last month is taken as the entry at Count - 1 of
                                ' VisibleMonths.
                                Dim vMonth As VisibleMonth = visibleMonths(visibleMonths.Count - 1)
                                result = vMonth.AccessibilityObject
                            End If

                            Exit Select
                        Case AccessibleNavigation.Up
                            Dim visibleMonths As MonthViewMulti.VisibleMonths = owningControl.VisibleMonths
                            Dim monthDim As Size = owningControl.MonthDimensionsResolved
                            ' Uses Height - 1 from MonthDimensionsResolved and 0 as indexer
                            ' arguments; with a height of 2 this reads visibleMonths(1, 0).
                            Dim vMonth As VisibleMonth = visibleMonths(monthDim.Height - 1, 0)
                            result = vMonth.AccessibilityObject
                            Exit Select
                    End Select
                End If

                ' Nothing is returned for other directions, for moves past either end that have no
                ' fallback, and when no owning control is cached.
                Return result
            End Function

            Public Overrides ReadOnly Property Parent() As AccessibleObject
                Get
                    Dim control As Control = Me.DateButtonUIElement.Control
                    ' Nothing is returned until the control has a handle, the same rule Bounds
                    ' follows.
                    Return If(control Is Nothing OrElse Not control.IsHandleCreated, _
                        Nothing, Me.DateButtonUIElement.Control.AccessibilityObject)
                End Get
            End Property

            Public Overrides ReadOnly Property Role() As System.Windows.Forms.AccessibleRole
                Get
                    Return AccessibleRole.PushButton
                End Get
            End Property

            ''' <summary>
            ''' Selection requests are ignored.
            ''' </summary>
            Public Overrides Sub [Select](ByVal flags As System.Windows.Forms.AccessibleSelection)
            End Sub

            Public Overrides ReadOnly Property State() As System.Windows.Forms.AccessibleStates
                Get
                    Dim states As System.Windows.Forms.AccessibleStates = _
                        System.Windows.Forms.AccessibleStates.None

                    ' Unavailable takes precedence; Invisible is reported only for an enabled
                    ' element whose DateButton is hidden.
                    If Not Me.DateButtonUIElement.Enabled Then
                        states = states Or AccessibleStates.Unavailable
                    ElseIf Not Me.DateButtonUIElement.DateButton.Visible Then
                        states = states Or AccessibleStates.Invisible
                    End If

                    ' Added independently of the checks above, so a disabled element with empty
                    ' bounds reports both Unavailable and Offscreen.
                    If Me.Bounds.IsEmpty Then
                        states = states Or AccessibleStates.Offscreen
                    End If

                    Return states
                End Get
            End Property

            Public Overrides Property Value() As String
                Get
                    ' The getter always returns an empty string and the setter discards its value.
                    Return String.Empty
                End Get
                Set(ByVal Value As String)
                End Set
            End Property

            Friend ReadOnly Property DateButtonUIElement() As DateButtonUIElement
                Get
                    Return Me.buttonElement
                End Get
            End Property
        End Class
#End Region

    End Class
#End Region

End Namespace
#End Region
