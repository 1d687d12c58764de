#Region "Imports"
Imports System.ComponentModel
Imports System.ComponentModel.Design.Serialization
Imports Infragistics.Win
#End Region

Namespace Infragistics.Win.UltraWinEditors

#Region "SpinEditorButton Class"
    ''' <summary>
    ''' Editor button used to spin through values.
    ''' </summary>
    Public Class SpinEditorButton
        Inherits EditorButtonBase

#Region "Constructor"
        ''' <summary>
        ''' Creates a <b>SpinEditorButton</b>
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Creates a <b>SpinEditorButton</b>
        ''' </summary>
        ''' <param name="key">The <b>EditorButtonBase.Key</b> of the button.</param>
        Public Sub New(ByVal key As String)
            MyBase.New(key)
        End Sub
#End Region

#Region "Member variables"
        ' Constant member variables.
        ''' <summary>
        ''' The Default value of 250 for the initial delay.
        ''' </summary>
        Private Const InitialDelayDefault As Integer = 250

        ''' <summary>
        ''' The Default value of 100 for the interval between spins.
        ''' </summary>
        Private Const IntervalDefault As Integer = 100

        ''' <summary>
        ''' New default value for the <see cref="SpinEditorButton.CanSpinNextItem"/>,
        ''' <see cref="SpinEditorButton.CanSpinPreviousItem"/>,
        ''' <see cref="SpinEditorButton.CanSpinNextPage"/>,
        ''' <see cref="SpinEditorButton.CanSpinFirst"/>, and <see cref="SpinEditorButton.CanSpinLast"/> properties.
        ''' </summary>
        Private Const CanSpinDefault As Boolean = True

        ''' <summary>
        ''' New default value for the <see cref="Orientation"/>
        ''' </summary>
        Private Const OrientationDefault As System.Windows.Forms.Orientation = System.Windows.Forms.Orientation.Vertical

        ''' <summary>
        ''' New default value for the <see cref="SpinEditorButton.SpinButtonType"/>
        ''' </summary>
        Private Const SpinButtonTypeDefault As SpinButtonTypes = SpinButtonTypes.NextOrPreviousItem

        ' Events
        ''' <summary>
        ''' The handlers of the <see cref="SpinButtonClick"/> event.
        ''' </summary>
        Private spinButtonClickDelegate As Infragistics.Win.UltraWinEditors.SpinButtonClickEventHandler

        ' Member variables for Properties
        ''' <summary>
        ''' The initial delay before allowing continuos spinning.
        ''' </summary>
        Private initialDelay As Integer = InitialDelayDefault

        ''' <summary>
        ''' The interval between successive spins.
        ''' </summary>
        Private interval As Integer = IntervalDefault

        ''' <summary>
        ''' Set to True to allow the spinner to spin to the next item.
        ''' </summary>
        Private _canSpinNextItem As Boolean = CanSpinDefault

        ''' <summary>
        ''' Set to True to allow the spinner to spin to the previous item.
        ''' </summary>
        Private _canSpinPreviousItem As Boolean = CanSpinDefault

        ''' <summary>
        ''' Set to True to allow the spinner to spin to the next page.
        ''' </summary>
        Private _canSpinNextPage As Boolean = CanSpinDefault

        ''' <summary>
        ''' Set to True to allow the spinner to spin to the previous page.
        ''' </summary>
        Private _canSpinPreviousPage As Boolean = CanSpinDefault

        ''' <summary>
        ''' Set to True to allow the spinner to spin to the first item.
        ''' </summary>
        Private _canSpinFirst As Boolean = CanSpinDefault

        ''' <summary>
        ''' Set to True to allow the spinner to spin to the last item.
        ''' </summary>
        Private _canSpinLast As Boolean = CanSpinDefault

        ''' <summary>
        ''' The orientation of the spin triangles.
        ''' </summary>
        Private _orientation As System.Windows.Forms.Orientation = OrientationDefault

        ''' <summary>
        ''' The characteristics of the editor button.
        ''' </summary>
        Private _spinButtonType As SpinButtonTypes = SpinButtonTypeDefault

        ''' <summary>
        ''' The button style.
        ''' </summary>
        Private _buttonStyle As UIElementButtonStyle = UIElementButtonStyle.Default

#End Region

#Region "Properties"
        ''' <summary>
        ''' Gets or sets a value indicating whether the button can spin to the next item.
        ''' </summary>
        ''' <value>True if the button can spin to the next item.</value>
        ''' <remarks>
        ''' <p class="body">This property determines whether the editor button can be used to spin to the 
        ''' next item in its spin list.</p>
        ''' </remarks>
        <LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_SpinEditorButton_P_CanSpinNextItem"), DefaultValue(CanSpinDefault)> _
        Public Property CanSpinNextItem() As Boolean
            Get
                Return Me._canSpinNextItem
            End Get

            Set(ByVal value As Boolean)
                ' Setting the current value again returns early, so NotifyPropChange fires only on
                ' a real change. The other setters in this class follow the same rule.
                If Me._canSpinNextItem = value Then
                    Exit Property
                End If

                Me._canSpinNextItem = value

                Me.NotifyPropChange(EditorButtonPropertyId.CanSpinNextItem)
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets a value indicating whether the button can spin to the previous item.
        ''' </summary>
        ''' <value>True if the button can spin to the previous item.</value>
        ''' <remarks>
        ''' <p class="body">This property determines whether the spin button can be used to spin to the 
        ''' previous item in its spin list.</p>
        ''' </remarks>
        <LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_SpinEditorButton_P_CanSpinPreviousItem"), DefaultValue(CanSpinDefault)> _
        Public Property CanSpinPreviousItem() As Boolean
            Get
                Return Me._canSpinPreviousItem
            End Get

            Set(ByVal value As Boolean)
                If Me._canSpinPreviousItem = value Then
                    Exit Property
                End If

                Me._canSpinPreviousItem = value

                Me.NotifyPropChange(EditorButtonPropertyId.CanSpinPreviousItem)
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets a value indicating whether the button can spin to the next page.
        ''' </summary>
        ''' <value>True if the button can spin to the next page.</value>
        ''' <remarks>
        ''' <p class="body">This property determines whether the spin button can be used to spin to the 
        ''' next page at its spin list.</p>
        ''' </remarks>
        <LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_SpinEditorButton_P_CanSpinNextPage"), DefaultValue(CanSpinDefault)> _
        Public Property CanSpinNextPage() As Boolean
            Get
                Return Me._canSpinNextPage
            End Get

            Set(ByVal value As Boolean)
                If Me._canSpinNextPage = value Then
                    Exit Property
                End If

                Me._canSpinNextPage = value

                Me.NotifyPropChange(EditorButtonPropertyId.CanSpinNextPage)
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets a value indicating whether the button can be used to spin to the previous
        ''' page.
        ''' </summary>
        ''' <value>True if the button can be used to spin to the previous page.</value>
        ''' <remarks>
        ''' <p class="body">Determines whether the spin button can be used to spin to the 
        ''' previous page.</p>
        ''' </remarks>
        <LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_SpinEditorButton_P_CanSpinPreviousPage"), DefaultValue(CanSpinDefault)> _
        Public Property CanSpinPreviousPage() As Boolean
            Get
                Return Me._canSpinPreviousPage
            End Get

            Set(ByVal value As Boolean)
                If Me._canSpinPreviousPage = value Then
                    Exit Property
                End If

                Me._canSpinPreviousPage = value

                Me.NotifyPropChange(EditorButtonPropertyId.CanSpinPreviousPage)
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets a value indicating whether the button can spin to the first available item.
        ''' </summary>
        ''' <value>True if the button can spin to the first available item.</value>
        ''' <remarks>
        ''' <p class="body">Determines whether the spin button can be used to spin to the first
        ''' available item.</p>
        ''' </remarks>
        <LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_SpinEditorButton_P_CanSpinFirst"), DefaultValue(CanSpinDefault)> _
        Public Property CanSpinFirst() As Boolean
            Get
                Return Me._canSpinFirst
            End Get

            Set(ByVal value As Boolean)
                If Me._canSpinFirst = value Then
                    Exit Property
                End If

                Me._canSpinFirst = value

                Me.NotifyPropChange(EditorButtonPropertyId.CanSpinFirst)
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets a value indicating whether the button can spin to the last available item.
        ''' </summary>
        ''' <value>A value indicating whether the button can spin to the last available item.</value>
        ''' <remarks>
        ''' <p class="body">Determines whether the spin button can be used to spin to the last
        ''' available item.</p>
        ''' </remarks>
        <LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_SpinEditorButton_P_CanSpinLast"), DefaultValue(CanSpinDefault)> _
        Public Property CanSpinLast() As Boolean
            Get
                Return Me._canSpinLast
            End Get

            Set(ByVal value As Boolean)
                If Me._canSpinLast = value Then
                    Exit Property
                End If

                Me._canSpinLast = value

                Me.NotifyPropChange(EditorButtonPropertyId.CanSpinLast)
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the orientation of the spin button
        ''' </summary>
        ''' <value>The orientation of spin.</value>
        ''' <remarks><p class="body">Determines whether the spin triangles are pointing up and down, or left and right, thus 
        ''' indicating a vertical or horizontal orientation of the spin buttons.</p>
        ''' </remarks>
        <LocalizedDescription("LD_SpinEditorButton_P_Orientation"), DefaultValue(OrientationDefault), LocalizedCategory("LC_Appearance")> _
        Public Property Orientation() As System.Windows.Forms.Orientation
            Get
                Return Me._orientation
            End Get

            Set(ByVal value As System.Windows.Forms.Orientation)
                If Me._orientation = value Then
                    Exit Property
                End If

                ' The equality test runs first, so the current value is never rejected. A value
                ' outside Horizontal and Vertical throws and leaves the field unchanged.
                If Not System.Enum.IsDefined(GetType(System.Windows.Forms.Orientation), value) Then
                    Throw New InvalidEnumArgumentException("value", CInt(value), GetType(System.Windows.Forms.Orientation))
                End If

                Me._orientation = value

                Me.NotifyPropChange(EditorButtonPropertyId.Orientation)
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the characteristics of the spin button.
        ''' </summary>
        ''' <value>The characteristics of the spin button.</value>
        ''' <remarks>
        ''' <p class="body">The <b>SpinButtonType</b> property is used to specify the number and type of 
        ''' buttons on the spinner.</p>
        ''' </remarks>
        <LocalizedDescription("LD_SpinEditorButton_P_SpinButtonType"), DefaultValue(SpinButtonTypeDefault), LocalizedCategory("LC_Appearance")> _
        Public Property SpinButtonType() As SpinButtonTypes
            Get
                Return Me._spinButtonType
            End Get

            Set(ByVal value As SpinButtonTypes)
                If Me._spinButtonType = value Then
                    Exit Property
                End If

                ' SpinButtonType is read as bit flags elsewhere in this class, so it may hold a
                ' combination of SpinButtonTypes members. Unlike Orientation and ButtonStyle, it
                ' gets no IsDefined check.
                Me._spinButtonType = value

                Me.NotifyPropChange(EditorButtonPropertyId.SpinButtonType)
            End Set
        End Property

#Region "ButtonStyle"

        ''' <summary>
        ''' Gets or sets the GUI element style of the embeddable editor button.
        ''' </summary>
        ''' <value>The GUI element style for the embeddable editor button.</value>
        ''' <remarks>Default setting is UIElementButtonStyle.Default, but can be set to specific InfragisticsWin UI element styles.</remarks>
        <LocalizedCategory("LC_Appearance"), _
           LocalizedDescription("LD_SpinEditorButton_P_ButtonStyle"), _
           DefaultValue(UIElementButtonStyle.Default)> _
        Public Property ButtonStyle() As UIElementButtonStyle
            Get
                Return Me._buttonStyle
            End Get

            Set(ByVal value As UIElementButtonStyle)
                If Me._buttonStyle = value Then
                    Return
                End If

                ' A value that is not a defined UIElementButtonStyle member throws before the
                ' field changes.
                If Not System.Enum.IsDefined(GetType(UIElementButtonStyle), value) Then
                    Throw New InvalidEnumArgumentException("value", CType(value, Integer), GetType(UIElementButtonStyle))
                End If

                Me._buttonStyle = value

                Me.NotifyPropChange(EditorButtonPropertyId.ButtonStyle)
            End Set
        End Property

#End Region

#End Region

#Region "Base Class Overrides"

#Region "UIElementType"

        ''' <summary>
        ''' Gets the type of the ui element used to display the button.
        ''' </summary>
        Protected Friend Overrides ReadOnly Property UIElementType() As Type
            Get
                ' This type must match the one CreateUIElement casts to and creates, or previous
                ' elements will never be reused.
                Return GetType(EditorButtonSpinButtonUIElement)
            End Get
        End Property

#End Region

#Region "AccessibleRole"

        ''' <summary>
        ''' Gets the accessible role of the button.
        ''' </summary>
        Protected Overrides ReadOnly Property AccessibleRole() As System.Windows.Forms.AccessibleRole
            Get
                Return System.Windows.Forms.AccessibleRole.SpinButton
            End Get
        End Property

#End Region

#Region "OnSpinButtonClick"

        ''' <summary>
        ''' Called when one of the spin buttons is clicked.
        ''' </summary>
        ''' <param name="e">A <see cref="Infragistics.Win.UltraWinEditors.SpinButtonClickEventArgs"/> that contains information about the previous action.</param>
        Protected Friend Overridable Sub OnSpinButtonClick(ByVal e As SpinButtonClickEventArgs)
            ' Overrides that do not call this base method stop the SpinButtonClick event from
            ' reaching its handlers.
            RaiseEvent SpinButtonClick(Me, e)
        End Sub

#End Region

#Region "CreateUIElement"

        ''' <summary>
        ''' Used to add a ui element for the button to the <see cref="UIElement"/> hiearchy of the <see cref="EmbeddableEditorBase"/> which owns
        ''' this <b>EditorButton</b>.
        ''' </summary>
        ''' <param name="previousElement">The previous ui element or null if it does not exist. Note: This element might 
        ''' not be reusable necessarily. You should check its properties and the properties of its 
        ''' parents.</param>
        ''' <param name="parentElement">The parent of the button ui element.</param>
        ''' <returns>A new or reused <see cref="EditorButtonUIElementBase"/> object or null.</returns>
        Protected Friend Overrides Function CreateUIElement(ByVal previousElement As UIElement, ByVal parentElement As UIElement) As UIElement
            Dim buttonElement As Infragistics.Win.UltraWinEditors.EditorButtonSpinButtonUIElement = TryCast(previousElement, Infragistics.Win.UltraWinEditors.EditorButtonSpinButtonUIElement)

            If buttonElement Is Nothing OrElse buttonElement.Parent IsNot parentElement Then
                ' A previous element is reused only when it has the right type and the same
                ' parent. The interval and initial delay are given only when an element is
                ' constructed here, so a reused element keeps the timing it was built with.
                buttonElement = New EditorButtonSpinButtonUIElement(Me._orientation, parentElement, Me.interval, Me.initialDelay, Me._spinButtonType)
            End If

            ' These four values are pushed on every call, whether the element is new or reused.
            ' This keeps a reused element in step with the current settings.
            buttonElement.Button = Me
            buttonElement.Enabled = Me.Enabled
            buttonElement.Orientation = Me._orientation
            buttonElement.SpinButtonTypes = Me.SpinButtonType

            Return buttonElement
        End Function

#End Region

#Region "Clone"

        ''' <summary>
        ''' Returns a copy of this object.
        ''' </summary>
        ''' <returns>An object of the same type as the object that this method is called from and both
        ''' objects will have the same values for all of the properties.</returns>
        ''' <remarks>
        ''' <p class="body">This method will create a new instance of the object it is called from and copy all of
        ''' its properties to it.</p>
        ''' </remarks>
        ''' <seealso cref="InitializeFrom"/>
        Public Overrides Function Clone() As Object
            Dim returnValue As New SpinEditorButton()

            ' All settings, including the base ones, come through InitializeFrom. A new instance
            ' built with the parameterless constructor supplies only the defaults beforehand.
            returnValue.InitializeFrom(Me)

            Return returnValue
        End Function

#End Region

#Region "InitializeFrom"

        ''' <summary>
        ''' Copies the attributes of the <b>EditorButtonBase</b> object specified into this instance.
        ''' </summary>
        ''' <param name="button">The <b>EditorButtonBase</b> to copy the settings of.</param>
        ''' <seealso cref="Clone"/>
        Protected Friend Overrides Sub InitializeFrom(ByVal button As EditorButtonBase)
            ' The base settings are copied first. If the source is not a SpinEditorButton, only
            ' those base settings are taken.
            MyBase.InitializeFrom(button)

            Dim sourceButton As SpinEditorButton = TryCast(button, SpinEditorButton)

            If sourceButton Is Nothing Then
                Return
            End If

            ' initialize the canSpinFirst property
            '
            Me._canSpinFirst = sourceButton._canSpinFirst

            ' initialize the canSpinLast property
            '
            Me._canSpinLast = sourceButton._canSpinLast

            ' initialize the canSpinNextPage property
            '
            Me._canSpinNextPage = sourceButton._canSpinNextPage

            ' initialize the canSpinPreviousPage property
            '
            Me._canSpinPreviousPage = sourceButton._canSpinPreviousPage

            ' initialize the canSpinPreviousItem property
            '
            Me._canSpinPreviousItem = sourceButton._canSpinPreviousItem

            ' initialize the canSpinNextItem property
            '
            Me._canSpinNextItem = sourceButton._canSpinNextItem

            ' initialize the spinButtonType property
            '
            Me._spinButtonType = sourceButton._spinButtonType

            ' initialize the orientation property
            '
            Me._orientation = sourceButton._orientation

            ' initialize the initialDelay property
            '
            Me.initialDelay = sourceButton.initialDelay

            ' initialize the interval property
            '
            Me.interval = sourceButton.interval

            ' initialize the ButtonStyle property
            '
            Me._buttonStyle = sourceButton._buttonStyle
        End Sub

#End Region

#Region "CreateInstanceDescriptor"
        Protected Overrides Function CreateInstanceDescriptor(ByVal context As ITypeDescriptorContext) As InstanceDescriptor
            Dim spinEditorButtonType As Type = GetType(SpinEditorButton)

            ' A non-empty Key is serialized through the New(key) constructor. A Nothing or empty
            ' Key uses the parameterless constructor.
            If Me.Key IsNot Nothing AndAlso Me.Key.Length > 0 Then
                Dim ctor As System.Reflection.ConstructorInfo = spinEditorButtonType.GetConstructor(New Type() {GetType(String)})
                Dim parameters(0) As Object
                parameters(0) = Me.Key
                ' Passing False marks the description as incomplete, so the designer serializer
                ' also writes out the remaining non-default properties after the constructor call.
                Return New InstanceDescriptor(ctor, parameters, False)
            End If

            Dim spinEditorButtonConstructor As System.Reflection.ConstructorInfo = spinEditorButtonType.GetConstructor(New Type() {})
            ' Dim x(-1) declares a zero-length array, matching the parameterless constructor.
            Dim spinButtonParameters(-1) As Object
            Return New InstanceDescriptor(spinEditorButtonConstructor, spinButtonParameters, False)
        End Function

#End Region

#Region "CalculatePreferredSize"

        ''' <summary>
        ''' Returns the preferred size for the button.
        ''' </summary>
        ''' <param name="buttonInfo">The button info object which contains the owning editor and resolved UI element button style.</param>
        ''' <returns>The preferred size for the button based on the providede paramters.</returns>
        Protected Overrides Function CalculatePreferredSize(ByVal buttonInfo As EditorButtonInfo) As Size
            ' SpinEditorButtons have a rectangular area of width times height. Numerically, ideally 
            ' this would be System.Windows.Forms.SystemInformation.VerticalScrollBarWidth by  
            ' System.Windows.Forms.SystemInformation.VerticalScrollBarWidth.
            Dim fixedSize As Integer = SystemInformation.VerticalScrollBarWidth

            Select Case Me._orientation
                Case System.Windows.Forms.Orientation.Horizontal
                    ' Calculate the number of buttons to display.
                    '
                    Dim totalButtons As Integer = 0

                    ' A pair counts only when every bit of its mask is set. For example,
                    ' NextOrPreviousItem alone on a 17-pixel scroll bar width gives a size of 2 *
                    ' 17 = 34 by 17.
                    If (Me._spinButtonType And SpinButtonTypes.FirstOrLast) = SpinButtonTypes.FirstOrLast Then
                        totalButtons += 2
                    End If

                    If (Me._spinButtonType And SpinButtonTypes.NextOrPreviousItem) = SpinButtonTypes.NextOrPreviousItem Then
                        totalButtons += 2
                    End If

                    If (Me._spinButtonType And SpinButtonTypes.NextOrPreviousPage) = SpinButtonTypes.NextOrPreviousPage Then
                        totalButtons += 2
                    End If

                    Return New Size(totalButtons * SystemInformation.VerticalScrollBarWidth, fixedSize)
            End Select

            ' Vertical spinners, and any orientation other than Horizontal, are a single square of
            ' the scroll bar width, whatever SpinButtonType holds.
            Return New Size(fixedSize, fixedSize)
        End Function

#End Region

#Region "ResolveAppearance"

        ''' <summary>
        ''' Resolves the appearance for the element based on the state.
        ''' </summary>
        ''' <param name="state">The state of the button. This will reflect check state, mouse over etc.</param>
        ''' <param name="appearance">The appearance to use from this button to merge with the passed in appearance.</param>
        ''' <param name="requestedPropFlags">The property flags that need to be resolved for the button.</param>
        ''' <remarks>
        ''' <p>The <see cref="ResolveAppearance"/> method merges the apperance object of this button, if it has one, with the passed in apperance object.</p>
        ''' </remarks>
        Protected Friend Overridable Sub ResolveAppearance(ByVal state As UIElementButtonState, ByRef appearance As AppearanceData, ByRef requestedPropFlags As Infragistics.Win.AppearancePropFlags)

            ' Without an appearance of its own, the button leaves both the passed-in appearance
            ' and the flags untouched.
            If Not (Me.HasAppearance) Then
                Return
            End If

            Me.Appearance.MergeData(appearance, requestedPropFlags)
        End Sub

#End Region

#Region "CreateAccessibilityInstance"

        ''' <summary>
        ''' Creates an accessibility object to provide accessibility support for this button.
        ''' </summary>
        ''' <param name="parent">The accessibile parent object</param>
        ''' <returns>An <see cref="AccessibleObject"/> to communicate with assistive technology.</returns>
        Protected Friend Overrides Function CreateAccessibilityInstance(ByVal parent As EmbeddableEditorBase.EmbeddableEditorAccessibleObject) As AccessibleObject
            ' The wrapper itself is not returned. Callers get its AccessibleObject, and
            ' DoDefaultAction maps that back through AccessibleObjectWrapper.FromAccessibleObject.
            Return New SpinEditorButtonAccessibleObject(parent, Me).AccessibleObject
        End Function

#End Region

#End Region

#Region "Methods"

#Region "DoDefaultAction"

        ''' <summary>
        ''' This accessible object exposes the spin button as a parent with one child per arrow. It
        ''' maps between child indexes, which depend on orientation, and arrow items, which do not.
        ''' </summary>
        Protected Friend Class SpinEditorButtonAccessibleObject
            Inherits EditorButtonBase.EditorButtonBaseAccessibleObject
            ''' <summary>
            ''' The six slots, in order, are First, PreviousPage, PreviousItem, NextItem, NextPage
            ''' and Last.
            ''' </summary>
            Private Const ButtonCount As Integer = 6
            Private buttons As SpinButtonItemAccessibleObject() = Nothing

            Public Sub New(ByVal parent As EmbeddableEditorBase.EmbeddableEditorAccessibleObject, ByVal button As SpinEditorButton)
                MyBase.New(parent, button)
            End Sub

            Public Overrides Function GetChild(ByVal index As Integer) As AccessibleObject
                If index < 0 OrElse index > ButtonCount Then
                    Return Nothing
                End If

                Return GetButton(index)
            End Function

            Public Overrides Function GetChildCount() As Integer
                ' All six arrows are always reported, whatever SpinButtonType is. Arrows that are
                ' not shown are reported through State as Invisible rather than left out.
                Return MyBase.GetChildCount() + ButtonCount
            End Function

            Private Function GetButton(ByVal index As Integer) As AccessibleObject
                If Me.buttons Is Nothing Then
                    ' The array is created lazily on the first request. Each wrapper is built once
                    ' per slot and returned again on later calls, so repeated GetChild calls yield
                    ' the same object.
                    Me.buttons = New SpinButtonItemAccessibleObject(5) {}
                End If

                ' Any index of 6 or more returns Nothing.
                If index >= Me.buttons.Length Then
                    Return Nothing
                End If

                Dim orientationIsHorizontal As Boolean = DirectCast(Me.Button(), SpinEditorButton).Orientation = System.Windows.Forms.Orientation.Horizontal
                ' Vertical spinners list their arrows in reverse, so child index 0 maps to slot 5
                ' (Last), and child index 1 maps to slot 4 (NextPage). Horizontal spinners use the
                ' child index as the slot unchanged. The buttons array is always kept in slot
                ' order, from First through Last.
                Dim spinItemIndex As Integer = If(orientationIsHorizontal, index, (5 - index))
                If Me.buttons(spinItemIndex) Is Nothing Then
                    Dim item As SpinButtonItem
                    Select Case spinItemIndex
                        Case 0
                            item = SpinButtonItem.First
                            Exit Select
                        Case 1
                            item = SpinButtonItem.PreviousPage
                            Exit Select
                        Case 2
                            item = SpinButtonItem.PreviousItem
                            Exit Select
                        Case 3
                            item = SpinButtonItem.NextItem
                            Exit Select
                        Case 4
                            item = SpinButtonItem.NextPage
                            Exit Select
                        Case 5
                            item = SpinButtonItem.Last
                        Case Else
                            item = SpinButtonItem.PreviousItem
                    End Select

                    Me.buttons(spinItemIndex) = New SpinButtonItemAccessibleObject(Me, item)
                End If

                Return Me.buttons(spinItemIndex).AccessibleObject
            End Function

            Friend Function GetSpinItemElement(ByVal item As SpinButtonItem) As UIElement
                Dim spinContainerElement As SpinButtonUIElement = TryCast(Me.UIElement, SpinButtonUIElement)
                If spinContainerElement Is Nothing Then
                    Return Nothing
                End If

                For Each spinItemElement As UIElement In spinContainerElement.ChildElements
                    Dim elem As SpinScrollButtonUIElement = TryCast(spinItemElement, SpinScrollButtonUIElement)
                    ' This returns the first child whose direction and type match the item. It
                    ' returns Nothing when the element is not a SpinButtonUIElement or when no
                    ' shown arrow matches, for example a pair not included in SpinButtonType.
                    If elem IsNot Nothing AndAlso item = GetSpinButtonItem(elem.Direction, elem.SpinButtonType) Then
                        Return spinItemElement
                    End If
                Next spinItemElement

                Return Nothing
            End Function

            Private Shared Function GetSpinButtonItem(ByVal direction As System.Windows.Forms.ScrollButton, ByVal buttonType As SpinButtonTypes) As SpinButtonItem
                Select Case buttonType
                    Case SpinButtonTypes.FirstOrLast
                        ' Left and Down always mean the lower end (First, PreviousPage or
                        ' PreviousItem). Any other direction means the upper end.
                        If direction = System.Windows.Forms.ScrollButton.Left OrElse direction = System.Windows.Forms.ScrollButton.Down Then
                            Return SpinButtonItem.First
                        Else
                            Return SpinButtonItem.Last
                        End If
                    Case SpinButtonTypes.NextOrPreviousPage
                        If direction = System.Windows.Forms.ScrollButton.Left OrElse direction = System.Windows.Forms.ScrollButton.Down Then
                            Return SpinButtonItem.PreviousPage
                        Else
                            Return SpinButtonItem.NextPage
                        End If
                    ' Any type other than FirstOrLast or NextOrPreviousPage is treated as the item
                    ' arrows.
                    Case Else
                        If direction = System.Windows.Forms.ScrollButton.Left OrElse direction = System.Windows.Forms.ScrollButton.Down Then
                            Return SpinButtonItem.PreviousItem
                        Else
                            Return SpinButtonItem.NextItem
                        End If
                End Select
            End Function

            Private Shared Function IndexOf(ByVal item As SpinButtonItem, ByVal isVertical As Boolean) As Integer
                Dim indexOfItem As Integer = IndexOf(item)
                ' This mirrors the reversal in GetButton, so the result is a child index and not a
                ' slot. For example, NextItem sits in slot 3, which is child 5 - 3 = 2 when
                ' vertical and child 3 when horizontal.
                Return If(isVertical, 5 - indexOfItem, indexOfItem)
            End Function

            Private Shared Function IndexOf(ByVal item As SpinButtonItem) As Integer
                Select Case item
                    Case SpinButtonItem.First
                        Return 0
                    Case SpinButtonItem.PreviousPage
                        Return 1
                    Case SpinButtonItem.NextItem
                        Return 3
                    Case SpinButtonItem.NextPage
                        Return 4
                    Case SpinButtonItem.Last
                        Return 5
                    Case Else
                        ' PreviousItem, and any value not listed above, maps to slot 2.
                        Return 2
                End Select
            End Function

            Friend Function PerformChildNavigation(ByVal child As SpinButtonItemAccessibleObject, ByVal direction As AccessibleNavigation) As AccessibleObject
                ' Down and Up set navigatePrevious, while Right and Left set navigateNext. Up,
                ' Left and Previous set firstOrLast, which moves to the lower child index. Down,
                ' Right and Next move to the higher one. Any direction not listed leaves all three
                ' flags False and so behaves like Next.
                Dim navigatePrevious As Boolean = False
                Dim navigateNext As Boolean = False
                Dim firstOrLast As Boolean = False

                Select Case direction
                    Case AccessibleNavigation.FirstChild
                        ' FirstChild and LastChild ask the arrow for its own children and never
                        ' move between sibling arrows.
                        Dim childCount As Integer = child.GetChildCount()
                        If childCount <= 0 Then
                            Return Nothing
                        End If
                        Return child.GetChild(0)
                    Case AccessibleNavigation.LastChild
                        Dim childCount As Integer = child.GetChildCount()
                        If childCount <= 0 Then
                            Return Nothing
                        End If
                        Return child.GetChild(childCount - 1)
                    Case AccessibleNavigation.Down, AccessibleNavigation.Right
                        navigatePrevious = (direction = AccessibleNavigation.Down)
                        navigateNext = Not navigatePrevious
                        firstOrLast = False
                        Exit Select
                    Case AccessibleNavigation.Up, AccessibleNavigation.Left
                        navigatePrevious = (direction = AccessibleNavigation.Up)
                        navigateNext = Not navigatePrevious
                        firstOrLast = True
                        Exit Select
                    Case AccessibleNavigation.Next, AccessibleNavigation.Previous
                        navigatePrevious = False
                        navigateNext = False
                        firstOrLast = direction = AccessibleNavigation.Previous
                        Exit Select
                End Select

                Dim editorButton As SpinEditorButton = TryCast(Me.Button(), SpinEditorButton)
                If editorButton Is Nothing Then
                    Return Nothing
                End If

                Dim orientationIsHorizontal As Boolean = editorButton.Orientation = System.Windows.Forms.Orientation.Horizontal
                If orientationIsHorizontal Then
                    ' This keeps navigation on the spinner's own axis. A horizontal spinner
                    ' answers only Left, Right, Next and Previous. A vertical one answers only Up,
                    ' Down, Next and Previous.
                    If navigatePrevious Then
                        Return Nothing
                    End If
                Else
                    If navigateNext Then
                        Return Nothing
                    End If
                End If

                Dim index As Integer = SpinEditorButton.SpinEditorButtonAccessibleObject.IndexOf(child.Id, Not orientationIsHorizontal)

                ' These are the stops at either end. Moving lower stops at child 0. Moving higher
                ' stops at GetChildCount() - 1, which counts the base children plus the six
                ' arrows.
                If index < 0 OrElse (firstOrLast AndAlso index = 0) OrElse ((Not firstOrLast) AndAlso index = Me.GetChildCount() - 1) Then
                    Return Nothing
                End If

                If firstOrLast Then
                    Return Me.GetChild(index - 1)
                Else
                    Return Me.GetChild(index + 1)
                End If
            End Function
        End Class

        ''' <summary>
        ''' This is one spin arrow as seen by accessibility clients. Its item is fixed at
        ''' construction, and position, state and actions are all looked up through the parent.
        ''' </summary>
        Friend Class SpinButtonItemAccessibleObject
            Inherits AccessibleObjectWrapper
            Private _parent As SpinEditorButton.SpinEditorButtonAccessibleObject
            Private item As SpinButtonItem
            Friend Sub New(ByVal parent As SpinEditorButton.SpinEditorButtonAccessibleObject, ByVal item As SpinButtonItem)
                Me._parent = parent
                Me.item = item
            End Sub

            Protected Overrides Function GetMarshallingControl() As Control
                ' Marshalling goes through the parent, so every arrow uses the same control as the
                ' button.
                Return Me._parent.MarshallingControl()
            End Function

            Public Overrides ReadOnly Property Role() As AccessibleRole
                Get
                    ' Each arrow reports PushButton, while the button as a whole reports
                    ' SpinButton.
                    Return AccessibleRole.PushButton
                End Get
            End Property

            Public Overrides ReadOnly Property Parent() As AccessibleObject
                Get
                    Return Me._parent.AccessibleObject
                End Get
            End Property

            Public Overrides ReadOnly Property Bounds() As Rectangle
                Get
                    ' Rect is in the owning control's client coordinates and is converted to
                    ' screen coordinates here. The result is Rectangle.Empty when the arrow has no
                    ' element or its control is disposed or disposing.
                    Dim eItem As UIElement = Me._parent.GetSpinItemElement(item)

                    If eItem IsNot Nothing Then
                        Dim control As Control = eItem.Control()

                        If control IsNot Nothing AndAlso (Not control.IsDisposed) AndAlso (Not control.Disposing) Then
                            Return control.RectangleToScreen(eItem.Rect())
                        End If
                    End If

                    Return System.Drawing.Rectangle.Empty
                End Get
            End Property

            Public Overrides ReadOnly Property State() As AccessibleStates
                Get
                    ' This starts with no flags set. A parent button that is not a
                    ' SpinEditorButton reports only Unavailable.
                    Dim returnVal As AccessibleStates = CType(0, AccessibleStates)
                    Dim spinButton As SpinEditorButton = TryCast(Me._parent.Button(), SpinEditorButton)

                    If spinButton Is Nothing Then
                        returnVal = returnVal Or System.Windows.Forms.AccessibleStates.Unavailable
                        Return returnVal
                    End If

                    ' Visibility is decided first. An arrow is Invisible if the button is hidden,
                    ' if its pair has no bit set in SpinButtonType, or if it has no element or an
                    ' empty rectangle. Otherwise Pressed takes precedence over HotTracked.
                    If Not spinButton.Visible Then
                        returnVal = returnVal Or System.Windows.Forms.AccessibleStates.Invisible
                    Else
                        Dim itemEnabled As Boolean = True

                        Select Case item
                            Case SpinButtonItem.First, SpinButtonItem.Last
                                ' This test accepts any shared bit, unlike CalculatePreferredSize,
                                ' which requires the whole mask.
                                itemEnabled = (spinButton.SpinButtonType And SpinButtonTypes.FirstOrLast) <> CType(0, SpinButtonTypes)
                            Case SpinButtonItem.NextItem, SpinButtonItem.PreviousItem
                                itemEnabled = (spinButton.SpinButtonType And SpinButtonTypes.NextOrPreviousItem) <> CType(0, SpinButtonTypes)
                            Case SpinButtonItem.NextPage, SpinButtonItem.PreviousPage
                                itemEnabled = (spinButton.SpinButtonType And SpinButtonTypes.NextOrPreviousPage) <> CType(0, SpinButtonTypes)
                        End Select

                        If Not itemEnabled Then
                            returnVal = returnVal Or System.Windows.Forms.AccessibleStates.Invisible
                        Else
                            Dim itemElement As UIElement = Me._parent.GetSpinItemElement(item)
                            If itemElement Is Nothing OrElse itemElement.Rect.IsEmpty Then
                                returnVal = returnVal Or System.Windows.Forms.AccessibleStates.Invisible
                            Else
                                Dim uiElementButtonBase As ButtonUIElementBase = TryCast(itemElement, ButtonUIElementBase)

                                If uiElementButtonBase IsNot Nothing Then
                                    If uiElementButtonBase.IsMouseDownAndOver Then
                                        returnVal = returnVal Or System.Windows.Forms.AccessibleStates.Pressed
                                    ElseIf uiElementButtonBase.IsMouseOver Then
                                        returnVal = returnVal Or System.Windows.Forms.AccessibleStates.HotTracked
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ' Availability is decided separately and runs even for invisible arrows. A
                    ' disabled button or a False CanSpin flag gives Unavailable. Otherwise the
                    ' arrow inherits ReadOnly and Unavailable from the parent's state.
                    If Not spinButton.Enabled Then
                        returnVal = returnVal Or System.Windows.Forms.AccessibleStates.Unavailable
                    Else
                        Dim itemEnabled As Boolean = False

                        Select Case item
                            Case SpinButtonItem.First
                                itemEnabled = spinButton.CanSpinFirst
                            Case SpinButtonItem.Last
                                itemEnabled = spinButton.CanSpinLast
                            Case SpinButtonItem.NextItem
                                itemEnabled = spinButton.CanSpinNextItem
                            Case SpinButtonItem.PreviousItem
                                itemEnabled = spinButton.CanSpinPreviousItem
                            Case SpinButtonItem.NextPage
                                itemEnabled = spinButton.CanSpinNextPage
                            Case SpinButtonItem.PreviousPage
                                itemEnabled = spinButton.CanSpinPreviousPage
                        End Select

                        If Not itemEnabled Then
                            returnVal = returnVal Or System.Windows.Forms.AccessibleStates.Unavailable
                        Else
                            Dim parentState As AccessibleStates = Me._parent.State
                            If (parentState And System.Windows.Forms.AccessibleStates.ReadOnly) <> CType(0, AccessibleStates) Then
                                returnVal = returnVal Or System.Windows.Forms.AccessibleStates.ReadOnly
                            End If

                            If (parentState And System.Windows.Forms.AccessibleStates.Unavailable) <> CType(0, AccessibleStates) Then
                                returnVal = returnVal Or System.Windows.Forms.AccessibleStates.Unavailable
                            End If
                        End If
                    End If

                    Return returnVal
                End Get
            End Property

            Public Overrides Property Name() As String
                Get
                    Dim accessibleName As String = MyBase.Name()

                    ' A name set explicitly wins. Only when the base name is Nothing does the
                    ' arrow fall back to the localized action text, the same strings that
                    ' DefaultAction uses.
                    If accessibleName Is Nothing Then
                        Select Case item
                            Case SpinButtonItem.First
                                Return SR.GetString("AccessibleActionSpinFirst")
                            Case SpinButtonItem.Last
                                Return SR.GetString("AccessibleActionSpinLast")
                            Case SpinButtonItem.NextItem
                                Return SR.GetString("AccessibleActionSpinNextItem")
                            Case SpinButtonItem.NextPage
                                Return SR.GetString("AccessibleActionSpinNextPage")
                            Case SpinButtonItem.PreviousItem
                                Return SR.GetString("AccessibleActionSpinPreviousItem")
                            Case SpinButtonItem.PreviousPage
                                Return SR.GetString("AccessibleActionSpinPreviousPage")
                        End Select
                    End If
                    Return accessibleName
                End Get
                Set(ByVal value As String)
                    MyBase.Name = value
                End Set
            End Property

            Public Overrides ReadOnly Property DefaultAction() As String
                Get
                    Select Case item
                        Case SpinButtonItem.First
                            Return SR.GetString("AccessibleActionSpinFirst")
                        Case SpinButtonItem.Last
                            Return SR.GetString("AccessibleActionSpinLast")
                        Case SpinButtonItem.NextItem
                            Return SR.GetString("AccessibleActionSpinNextItem")
                        Case SpinButtonItem.NextPage
                            Return SR.GetString("AccessibleActionSpinNextPage")
                        Case SpinButtonItem.PreviousItem
                            Return SR.GetString("AccessibleActionSpinPreviousItem")
                        Case SpinButtonItem.PreviousPage
                            Return SR.GetString("AccessibleActionSpinPreviousPage")
                        Case Else
                            Return String.Empty
                    End Select
                End Get
            End Property

            Public Overrides Sub DoDefaultAction()
                Dim editorButton As SpinEditorButton = TryCast(Me._parent.Button(), SpinEditorButton)
                If editorButton Is Nothing Then
                    Return
                End If

                ' This passes the parent's AccessibleObject, not this item's. DoDefaultAction
                ' resolves it back to an EditorButtonBaseAccessibleObject and would do nothing if
                ' given an arrow's wrapper.
                editorButton.DoDefaultAction(Me._parent.AccessibleObject, item)
            End Sub

            Public Overrides Function Navigate(ByVal direction As AccessibleNavigation) As AccessibleObject
                Return Me._parent.PerformChildNavigation(Me, direction)
            End Function

            Protected Overrides ReadOnly Property CanPerformDefaultAction() As Boolean
                Get
                    ' A disabled button refuses the default action, whatever the base class would
                    ' answer.
                    If Not Me._parent.Button().Enabled Then
                        Return False
                    End If
                    Return MyBase.CanPerformDefaultAction
                End Get
            End Property

            ''' <summary>
            ''' PerformChildNavigation reads this value to find the arrow's slot.
            ''' </summary>
            Friend ReadOnly Property Id() As SpinButtonItem
                Get
                    Return item
                End Get
            End Property

        End Class

        Protected Overridable Sub DoDefaultAction(ByVal buttonAccessibleObject As AccessibleObject, ByVal item As SpinButtonItem)
            Dim eAccessibleObject As EditorButtonBase.EditorButtonBaseAccessibleObject = TryCast(AccessibleObjectWrapper.FromAccessibleObject(buttonAccessibleObject), EditorButtonBase.EditorButtonBaseAccessibleObject)
            If eAccessibleObject Is Nothing Then
                Return
            End If

            Dim parent As EmbeddableEditorBase.EmbeddableEditorAccessibleObject = eAccessibleObject.InternalParent
            If parent Is Nothing Then
                Return
            End If

            ' The click is raised only after the editor has entered edit mode. If EnterEditMode
            ' returns False, the action is silently dropped. It is also dropped when the wrapper
            ' or its parent cannot be resolved.
            If Not parent.EnterEditMode() Then
                Return
            End If

            Me.OnSpinButtonClick(New SpinButtonClickEventArgs(Me, parent.Owner, parent.OwnerContext, item))
        End Sub

#End Region

#End Region

#Region "Events"

        ''' <summary>
        ''' Raised when one of the spin buttons is clicked.
        ''' </summary>
        Public Custom Event SpinButtonClick As Infragistics.Win.UltraWinEditors.SpinButtonClickEventHandler
            AddHandler(ByVal value As Infragistics.Win.UltraWinEditors.SpinButtonClickEventHandler)
                ' The first handler is stored as is. Later handlers are combined into one
                ' multicast delegate.
                If Me.spinButtonClickDelegate Is Nothing Then
                    Me.spinButtonClickDelegate = value
                    Return
                End If

                Me.spinButtonClickDelegate = CType(System.Delegate.Combine(Me.spinButtonClickDelegate, value), Infragistics.Win.UltraWinEditors.SpinButtonClickEventHandler)
            End AddHandler

            RemoveHandler(ByVal value As Infragistics.Win.UltraWinEditors.SpinButtonClickEventHandler)
                If Me.spinButtonClickDelegate IsNot Nothing Then
                    ' Delegate.Remove returns Nothing once the last handler is removed, which the
                    ' raise block checks for.
                    Me.spinButtonClickDelegate = CType(System.Delegate.Remove(Me.spinButtonClickDelegate, value), Infragistics.Win.UltraWinEditors.SpinButtonClickEventHandler)
                End If
            End RemoveHandler

            RaiseEvent(ByVal sender As Object, ByVal e As SpinButtonClickEventArgs)
                ' With no handlers attached, raising the event does nothing. Handlers run
                ' synchronously, in the order they were added.
                If Me.spinButtonClickDelegate IsNot Nothing Then
                    Me.spinButtonClickDelegate.Invoke(sender, e)
                End If
            End RaiseEvent
        End Event
#End Region

    End Class

#End Region

End Namespace
