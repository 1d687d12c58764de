' Implements a button control that opens a popup item, shown either as a split button, with a
' separate primary part and arrow part, or as a single drop-down area. DropDown takes the popup
' from PopupItem or, when that is Nothing, from PopupItemProvider using PopupItemKey. It raises
' the cancellable DroppingDown event, positions the popup through PopupInfo and shows it. While
' currentPopupItem is set the control counts as dropped down; the popup's Closed event clears it,
' repaints and raises ClosedUp. Keys Down, Escape and Space drive the same paths as the mouse, and
' the accessible object exposes the primary and arrow elements as children.
#Region "Imports"

Imports Infragistics.Shared
Imports Infragistics.Win
Imports System.Drawing
Imports Infragistics.Win.UltraWinToolbars
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports Infragistics.Win.UIElementDrawFilters
Imports Infragistics.Win.Layout
Imports System.Drawing.Design

#End Region 'Imports

Namespace Infragistics.Win.Misc

    ''' <summary>
    ''' The element tree is built by DropDownButtonControlUIElement; its SplitButtonUIElement and
    ''' SplitButtonDropDownUIElement children read HasSplitDropDownButton to decide whether the
    ''' primary part raises Click or opens the popup.
    ''' </summary>
    <ToolboxBitmap(GetType(UltraDropDownButton), "DropDownButton.UltraDropDownButton.bmp"), _
    Designer(GetType(Design.UltraDropDownButtonDesigner)), _
    DefaultProperty("PopupItem"), DefaultEvent("Click")> _
    Public Class UltraDropDownButton

        Inherits UltraButtonBase


        Implements IUltraLicensedComponent

#Region "MemberVariables"

        ''' <summary>
        ''' Pixel width kept for the arrow. It is added to the preferred width and taken from the
        ''' width available to the content. SplitButtonUIElement also uses a literal 13 for the
        ''' arrow rectangle, so the two values must change together.
        ''' </summary>
        Friend Const SplitButtonWidthDefault As Integer = 13

        ''' <summary>
        ''' The DefaultValue attribute on Style refers to this constant, so the designer only
        ''' serializes Style when it differs from SplitButton.
        ''' </summary>
        Private Const StyleDefault As SplitButtonDisplayStyle = SplitButtonDisplayStyle.SplitButton

#Region " Infragistics Code "

        ''' <summary>
        ''' Fallback popup source, used by DropDown only when PopupItem is Nothing; PopupItemKey is
        ''' passed to it unchanged, even when that key is Nothing.
        ''' </summary>
        Private popupProvider As IPopupItemProvider
        Private popupItemKeyValue As String

        ''' <summary>
        ''' The configured popup. currentPopupItem is the popup on screen right now; IsDroppedDown
        ''' depends only on it, DropDown sets it, and OnPopupProviderClosed clears it, as does
        ''' DropDown when Show leaves the popup undisplayed.
        ''' </summary>
        Private popupItemValue As IPopupItem
        Private currentPopupItem As IPopupItem

        ' Need to verify licensing for this control.
        '
        Private licenseValue As UltraLicense

        ''' <summary>
        ''' Created on first use by the PopupInfo property and reused; DropDown overwrites
        ''' AlignRight, PreferredLocation, ExclusionRect and SourceControl before each Show.
        ''' </summary>
        Private popupInfoValue As PopupInfo

        ''' <summary>
        ''' Cached root element; ControlUIElement replaces it once it has been disposed.
        ''' </summary>
        Private controlElement As DropDownButtonControlUIElement

#End Region ' Infragistics Code

        Private styleValue As SplitButtonDisplayStyle = StyleDefault

        ''' <summary>
        ''' Default means the value follows the system menu alignment; see RightAlignPopupResolved.
        ''' </summary>
        Private rightAlignPopupValue As DefaultableBoolean = DefaultableBoolean.Default

#End Region ' Member Variables

#Region "Constructor"

        ''' <summary>
        ''' The license result is kept so the License property can return it to
        ''' IUltraLicensedComponent callers.
        ''' </summary>
        Public Sub New()

            ' Need to verify licensing for this control.
            '
            Me.licenseValue = Utilities.ValidateLicense(GetType(UltraDropDownButton), Me)
        End Sub 'New

#End Region ' Constructor

#Region "Properties"

        Protected Overrides ReadOnly Property ControlUIElement() As ControlUIElementBase
            Get
                ' A disposed element is replaced with a new one instead of being returned, so
                ' callers such as GetChild and the key handlers always work on a live tree.
                If Me.controlElement Is Nothing OrElse Me.controlElement.Disposed Then
                    Me.controlElement = New DropDownButtonControlUIElement(Me)
                End If

                Return Me.controlElement
            End Get
        End Property

#Region "PopupItem"
        ''' <summary>
        ''' Gets or sets the value which represents the Popup that this dropdown will dropdown.
        ''' </summary>
        <LocalizedCategory("LC_Behavior"), _
        LocalizedDescription("LD_UltraDropDownButton_P_PopupItem")> _
        Public Property PopupItem() As IPopupItem
            Get
                Return Me.popupItemValue
            End Get

            Set(ByVal value As IPopupItem)
                ' Reference comparison: assigning the same instance again raises no property
                ' change notification.
                If Me.popupItemValue Is value Then
                    Return
                End If

                Me.popupItemValue = value

                Me.NotifyPropChange(DropDownButtonPropertyIds.PopupItem)
            End Set
        End Property
#End Region ' Popup

#Region "Style"

        ' create new Style property.
        <LocalizedCategory("LC_Appearance"), _
        LocalizedDescription("LD_UltraDropDownButton_P_Style"), _
        DefaultValue(StyleDefault)> _
        Public Property Style() As SplitButtonDisplayStyle
            Get
                Return Me.styleValue
            End Get

            Set(ByVal value As SplitButtonDisplayStyle)
                ' Unchanged values return before validation, so no notification, dirtying or
                ' accessibility event occurs for them.
                If Me.styleValue = value Then
                    Return
                End If

                ' Rejects numbers outside the enum, for example CType(99,
                ' SplitButtonDisplayStyle), before any state is changed.
                If Not System.Enum.IsDefined(GetType(SplitButtonDisplayStyle), value) Then
                    Throw New InvalidEnumArgumentException(SR.GetString("LE__Exception_2"), _
                        CInt(value), GetType(SplitButtonDisplayStyle))
                End If

                Me.styleValue = value

                ' The style decides whether the primary part leaves room for a drawn arrow, so the
                ' child elements must be laid out again.
                Me.ControlUIElement.DirtyChildElements()

                Me.NotifyPropChange(DropDownButtonPropertyIds.Style)

                ' Child id -1 refers to the control itself; Reorder tells clients to fetch the
                ' children again, because GetChildCount depends on Style.
                Me.AccessibilityNotifyClientsInternal(AccessibleEvents.Reorder, -1)
            End Set
        End Property

#End Region 'Style

#Region "IsDesignMode"

        Friend ReadOnly Property IsDesignMode() As Boolean
            Get
                Return MyBase.DesignMode
            End Get
        End Property

#End Region 'IsDesignMode

#Region "PopupItemProvider"

        <DefaultValue(CStr(Nothing)), _
        Browsable(False), _
        EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Property PopupItemProvider() As IPopupItemProvider
            Get
                Return Me.popupProvider
            End Get

            Set(ByVal value As IPopupItemProvider)
                Me.popupProvider = value
            End Set
        End Property

#End Region 'PopupItemProvider

#Region "PopupItemKey"

        <DefaultValue(CStr(Nothing)), _
        Browsable(False), _
        EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Property PopupItemKey() As String
            Get
                Return Me.popupItemKeyValue
            End Get

            Set(ByVal value As String)
                Me.popupItemKeyValue = value
            End Set
        End Property

#End Region 'PopupItemKey

#Region "IsDroppedDown"

        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property IsDroppedDown() As Boolean
            Get
                Return Nothing IsNot Me.currentPopupItem
            End Get

        End Property

#End Region ' IsDroppedDown

#Region "PopupInfo"

        Private ReadOnly Property PopupInfo() As PopupInfo
            Get
                If Me.popupInfoValue Is Nothing Then
                    Me.popupInfoValue = New PopupInfo(Me)
                End If

                Return Me.popupInfoValue
            End Get
        End Property

#End Region ' PopupInfo

#Region "HasSplitDropDownButton"

        Friend ReadOnly Property HasSplitDropDownButton() As Boolean
            Get
                ' Only the SplitButton style gives a separate arrow element; with any other value
                ' the whole control acts as one drop-down area.
                Return Me.styleValue = SplitButtonDisplayStyle.SplitButton
            End Get
        End Property

#End Region ' HasSplitDropDownButton

#Region "DefaultSize"

        Protected Overrides ReadOnly Property DefaultSize() As System.Drawing.Size
            Get
                Return New Size(144, 28)
            End Get
        End Property

#End Region ' DefaultSize

#Region "RightAlignPopup"

        <LocalizedCategory("LC_Behavior"), _
        LocalizedDescription("LD_UltraDropDownButton_P_RightAlignPopup"), _
        DefaultValue(DefaultableBoolean.Default)> _
        Public Property RightAlignPopup() As DefaultableBoolean
            Get
                Return Me.rightAlignPopupValue
            End Get

            Set(ByVal value As DefaultableBoolean)
                If Me.rightAlignPopupValue = value Then
                    Return
                End If

                ' Same validation as Style. No elements are dirtied, because the value is only
                ' read by the next DropDown.
                If Not System.Enum.IsDefined(GetType(DefaultableBoolean), value) Then
                    Throw New InvalidEnumArgumentException(SR.GetString("LE__Exception_2"), _
                        CInt(value), GetType(DefaultableBoolean))
                End If

                Me.rightAlignPopupValue = value

                Me.NotifyPropChange(DropDownButtonPropertyIds.RightAlignPopup)
            End Set
        End Property

#End Region ' RightAlignPopup

#Region "RightAlignPopupResolved"

        <Browsable(False), _
         DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property RightAlignPopupResolved() As Boolean
            Get
                Dim rightAlignMenu As Boolean

                ' Default resolves to SystemInformation.RightAlignedMenus, so the result can
                ' change with the system setting between drop downs.
                Select Case Me.rightAlignPopupValue
                    Case DefaultableBoolean.False
                        rightAlignMenu = False
                    Case DefaultableBoolean.True
                        rightAlignMenu = True
                    Case Else
                        Debug.Assert(Me.rightAlignPopupValue = DefaultableBoolean.Default, "Invalid RightAlignPopup")
                        rightAlignMenu = SystemInformation.RightAlignedMenus
                End Select

                Return rightAlignMenu
            End Get
        End Property

#End Region ' RightAlignPopupResolved

#End Region ' Properties

#Region "Methods"

#Region "Protected Overrides"

#Region "CalculatePreferredSize"

        ''' <summary>
        ''' The arrow width is added whatever the style; for example a base size of 100x28 becomes
        ''' 113x28.
        ''' </summary>
        Protected Overrides Function CalculatePreferredSize() As System.Drawing.Size
            Dim preferredSize As Size = MyBase.CalculatePreferredSize()

            Return New Size(preferredSize.Width + SplitButtonWidthDefault, preferredSize.Height)
        End Function

#End Region ' CalculatePreferredSize

#Region "CalculateWidthAvailable"

        ''' <summary>
        ''' For example, when the base reports 120 pixels, the content receives 107, leaving 13 for
        ''' the arrow.
        ''' </summary>
        Protected Overrides Function CalculateWidthAvailable(ByVal availableWidth As Integer) As Integer
            availableWidth = MyBase.CalculateWidthAvailable(availableWidth)

            Return availableWidth - SplitButtonWidthDefault
        End Function

#End Region ' CalculateWidthAvailable

#Region "ButtonKeyDown"

        ''' <summary>
        ''' Runs only when no earlier handler marked the key handled: Down opens a closed popup,
        ''' Space shows the primary split part as pressed, and Escape closes an open popup. The base
        ''' handler is always called afterwards.
        ''' </summary>
        Protected Overrides Sub ButtonKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
            ' Base class will handle when the button is not handled.
            If Not e.Handled Then
                If e.KeyData = Keys.Down AndAlso Not Me.IsDroppedDown Then
                    Me.DropDown()
                ElseIf e.KeyData = Keys.Space AndAlso Me.HasSplitDropDownButton Then
                    Dim splitButtonUI As SplitButtonUIElement = TryCast(Me.ControlUIElement.GetDescendant(GetType(SplitButtonUIElement)), SplitButtonUIElement)

                    ' The pressed look is skipped while the mouse has captured the primary
                    ' element, so a mouse press in progress keeps control of its state.
                    If splitButtonUI IsNot Nothing AndAlso (Not Object.ReferenceEquals(Me.ControlUIElement.ElementWithMouseCapture, splitButtonUI)) Then
                        If Not splitButtonUI.IsMouseDown Then
                            ' The element is only dirtied when it was not already pressed, so its
                            ' image and text are laid out again for the pressed state
                            ' (SplitButtonUIElement shifts its shadow image by state).
                            splitButtonUI.DirtyChildElements(True)
                        End If

                        splitButtonUI.ButtonState = UIElementButtonState.MouseDownAndOver
                    End If
                ElseIf e.KeyData = Keys.Escape AndAlso Me.IsDroppedDown Then
                    Me.CloseUp()
                End If
            End If

            MyBase.ButtonKeyDown(e)
        End Sub

#End Region ' ButtonKeyDown

#Region "ButtonKeyUp"

        Protected Overrides Sub ButtonKeyUp(ByVal e As System.Windows.Forms.KeyEventArgs)
            ' Mirrors the Space handling in ButtonKeyDown: the primary element's pressed look is
            ' reset, then in split style a Click is performed unless the key was handled, and the
            ' whole tree is repainted.
            If e.KeyData = Keys.Space Then

                Dim splitButtonUI As SplitButtonUIElement = TryCast(Me.ControlUIElement.GetDescendant(GetType(SplitButtonUIElement)), SplitButtonUIElement)

                If splitButtonUI IsNot Nothing AndAlso Not Object.ReferenceEquals(Me.ControlUIElement.ElementWithMouseCapture, splitButtonUI) Then

                    If Not splitButtonUI.IsMouseDown Then
                        splitButtonUI.DirtyChildElements(True)
                    End If

                    splitButtonUI.Reset()
                End If

                If Not e.Handled Then
                    If Me.HasSplitDropDownButton Then
                        ' Only the split style clicks on Space here; in other styles this method
                        ' does not open the popup for Space.
                        Me.PerformClick()
                    End If
                End If

                Me.ControlUIElement.DirtyChildElements(True)
            End If

            MyBase.ButtonKeyUp(e)
        End Sub

#End Region ' ButtonKeyUp

#Region "OnLeave"

        Protected Overrides Sub OnLeave(ByVal e As System.EventArgs)
            ' Losing focus closes an open popup, which ends in OnPopupProviderClosed and the
            ' ClosedUp event.
            If Me.IsDroppedDown Then
                Me.CloseUp()
            End If

            MyBase.OnLeave(e)
        End Sub

#End Region ' OnLeave

#End Region 'Protected Overrides

#End Region 'Methods

#Region "Activation"


#Region " Infragistics Code "

#Region "IsInputKey"

        Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
            ' Masking with KeyCode drops modifiers, so Shift+Down also counts as an input key;
            ' this lets Down reach ButtonKeyDown instead of moving focus.
            If (keyData And Keys.KeyCode) = Keys.Down Then
                Return True
            End If

            Return MyBase.IsInputKey(keyData)
        End Function

#End Region

        ''' <summary>
        ''' Handles Closed for the popup shown by DropDown. Removing the handler first stops a
        ''' reused popup from calling back into this control later. ClosedUp is raised only on this
        ''' path.
        ''' </summary>
        Private Sub OnPopupProviderClosed(ByVal sender As Object, ByVal e As EventArgs)
            If Not Me.currentPopupItem Is Nothing Then
                RemoveHandler Me.currentPopupItem.Closed, AddressOf Me.OnPopupProviderClosed
            End If

            Me.currentPopupItem = Nothing

            ' We need to mark the UI elements dirty when the state changes.

            Me.ControlUIElement.DirtyChildElements(True)

            ' Added OnClosedUp method to the UltraDropDownButton like is available
            ' on the ComboBox control and fire the ClosedUp event whenever the 
            ' drop down gets closed.
            '
            Me.OnClosedUp(EventArgs.Empty)

        End Sub

#Region "DropDown"

        ''' <summary>
        ''' Steps, in order: skip if already open or disposing, raise DroppingDown, resolve the
        ''' popup, hook Closed, fill PopupInfo, Show, undo if the popup was not displayed, then
        ''' repaint.
        ''' </summary>
        Public Overridable Sub DropDown()
            If Me.IsDroppedDown Then
                Return
            End If

            If Me.IsDisposed OrElse Me.Disposing Then
                Return
            End If

            ' Added OnDroppingDown method to the UltraDropDownButton like is available
            ' on the ComboBox control and fire the DroppingDown event before a drop down
            ' gets dropped down.
            '
            Dim cancelArgs As New CancelEventArgs

            ' Handlers can cancel before any popup is resolved, so a cancelled drop down changes
            ' no state.
            Me.OnDroppingDown(cancelArgs)

            If cancelArgs.Cancel Then
                Return
            End If

            Dim popup As IPopupItem = Me.PopupItem

            ' The provider is only asked when PopupItem is Nothing; a set PopupItem always wins.
            If popup Is Nothing AndAlso Not Me.PopupItemProvider Is Nothing Then
                popup = Me.PopupItemProvider.GetPopupItem(Me.PopupItemKey)
            End If

            ' With no popup the method returns without repainting or raising any further event.
            If popup Is Nothing Then
                Return
            End If

            Me.currentPopupItem = popup

            ' The handler is added before Show, so a popup that closes during Show still clears
            ' currentPopupItem.
            AddHandler Me.currentPopupItem.Closed, AddressOf Me.OnPopupProviderClosed

            Me.PopupInfo.AlignRight = Me.RightAlignPopupResolved

            ' Right alignment anchors at the bottom-right corner, otherwise at the bottom-left.
            ' For a 144x28 button the client points are (144,28) and (0,28), converted to screen
            ' coordinates.
            If Me.PopupInfo.AlignRight Then
                Me.PopupInfo.PreferredLocation = Me.PointToScreen(New Point(Me.Width, Me.Height))
            Else
                Me.PopupInfo.PreferredLocation = Me.PointToScreen(New Point(0, Me.Height))
            End If

            ' The display rectangle in screen coordinates is passed as the area the popup should
            ' avoid covering.
            Me.PopupInfo.ExclusionRect = Me.RectangleToScreen(Me.DisplayRectangle)

            Me.PopupInfo.SourceControl = Me

            Me.currentPopupItem.Show(Me.PopupInfo)

            ' currentPopupItem can already be Nothing here if Closed fired during Show. If the
            ' popup was not displayed, the state is undone without raising ClosedUp.
            If (Not Me.currentPopupItem Is Nothing) AndAlso (Not Me.currentPopupItem.IsDisplayed) Then
                RemoveHandler Me.currentPopupItem.Closed, AddressOf Me.OnPopupProviderClosed

                Me.currentPopupItem = Nothing
            End If

            ' We need to mark the UI elements dirty when the state changes.

            Me.ControlUIElement.DirtyChildElements(True)

        End Sub 'DropDown

#End Region 'DropDown

#Region "CloseUp"

        ''' <summary>
        ''' Only asks the popup to close; clearing the state and raising ClosedUp depend on the
        ''' popup raising its Closed event.
        ''' </summary>
        Public Overridable Sub CloseUp()
            If Not Me.IsDroppedDown Then
                Return
            End If

            If Not Me.currentPopupItem Is Nothing Then
                Me.currentPopupItem.Close()
            End If

        End Sub 'CloseUp

#End Region 'CloseUp

#End Region ' Infragistics Code


#End Region ' Activation

        ''' <summary>
        ''' SplitButtonUIElement.OnMouseUp calls this to raise Click when the primary part of a
        ''' split button is released.
        ''' </summary>
        Friend Sub InvokeClick()
            Me.OnClick(EventArgs.Empty)
        End Sub

#Region "Infragistics Code"

#Region "Events"

        ''' <summary>
        ''' Keys into the Events handler list, so the two events cost no storage until a handler is
        ''' added.
        ''' </summary>
        Private Shared ReadOnly EventDroppingDown As Object = New Object()
        Private Shared ReadOnly EventClosedUp As Object = New Object()

#Region "DroppingDown"

        <LocalizedDescription("LD_UltraDropDownButton_E_DroppingDown"), _
        LocalizedCategory("LC_Action")> _
        Public Custom Event DroppingDown As CancelEventHandler
            AddHandler(ByVal value As CancelEventHandler)
                Me.Events.AddHandler(EventDroppingDown, value)
            End AddHandler

            RemoveHandler(ByVal value As CancelEventHandler)
                Me.Events.RemoveHandler(EventDroppingDown, value)
            End RemoveHandler

            RaiseEvent(ByVal sender As Object, ByVal e As CancelEventArgs)
                ' RaiseEvent passes the given sender through, while OnDroppingDown always uses Me.
                Dim eh As CancelEventHandler = DirectCast(Me.Events(EventDroppingDown), CancelEventHandler)

                If Not eh Is Nothing Then
                    eh(sender, e)
                End If
            End RaiseEvent
        End Event

        ' Made OnClosedUp and OnDroppingDown protected since all the other event
        ' raising methods are protected.
        '
        Protected Overridable Sub OnDroppingDown(ByVal e As CancelEventArgs)
            ' Handlers share one CancelEventArgs, so any handler setting Cancel stops DropDown,
            ' and later handlers see that value.
            Dim eh As CancelEventHandler = DirectCast(Me.Events(EventDroppingDown), CancelEventHandler)

            If Not eh Is Nothing Then
                eh(Me, e)
            End If
        End Sub

#End Region

#Region "ClosedUp"

        <LocalizedDescription("LD_UltraDropDownButton_E_ClosedUp"), _
        LocalizedCategory("LC_Action")> _
        Public Custom Event ClosedUp As EventHandler
            AddHandler(ByVal value As EventHandler)
                Me.Events.AddHandler(EventClosedUp, value)
            End AddHandler

            RemoveHandler(ByVal value As EventHandler)
                Me.Events.RemoveHandler(EventClosedUp, value)
            End RemoveHandler

            RaiseEvent(ByVal sender As Object, ByVal e As EventArgs)
                Dim eh As EventHandler = DirectCast(Me.Events(EventClosedUp), EventHandler)

                If Not eh Is Nothing Then
                    eh(sender, e)
                End If
            End RaiseEvent
        End Event

        ' Made OnClosedUp and OnDroppingDown protected since all the other event
        ' raising methods are protected.
        '
        Protected Overridable Sub OnClosedUp(ByVal e As EventArgs)
            ' Called only from OnPopupProviderClosed, after currentPopupItem is cleared, so
            ' handlers see IsDroppedDown as False.
            Dim eh As EventHandler = DirectCast(Me.Events(EventClosedUp), EventHandler)

            If Not eh Is Nothing Then
                eh(Me, e)
            End If
        End Sub

#End Region

#End Region ' Events

#End Region ' Infragistics Code

#Region "IUltraLicensedComponent Implementation"

#Region "About (Hidden Property)"

        <Editor(GetType(Infragistics.Shared.AboutDialogEditor), GetType(UITypeEditor)), _
        EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced), _
        LocalizedDescription("LD_UltraDropDownButton_P_About"), LocalizedCategory("LC_Design"), _
        MergableProperty(False), ParenthesizePropertyName(True), _
        DesignOnly(True), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.[Hidden])> _
        Public ReadOnly Property About() As Object
            Get
                ' The value itself is unused; the Editor attribute gives the designer its About
                ' dialog.
                Return Nothing
            End Get
        End Property

#End Region 'About (Hidden Property)

#Region "Licensing Variables"

        Private ReadOnly Property License() As UltraLicense Implements IUltraLicensedComponent.License
            Get
                Return Me.licenseValue
            End Get
        End Property

#End Region

#End Region

#Region "SplitButtonAccesibility"
        ''' <summary>
        ''' Notifications are dropped while disposing or before the handle exists. Focus events are
        ''' dropped unless the control has focus, so clients are not told about focus the control
        ''' does not hold.
        ''' </summary>
        Friend Sub AccessibilityNotifyClientsInternal(ByVal accEvent As System.Windows.Forms.AccessibleEvents, ByVal childID As Integer)
            If IsDisposed OrElse Disposing OrElse Not IsHandleCreated Then
                Return
            End If

            If accEvent = AccessibleEvents.Focus AndAlso Not Me.Focused Then
                Return
            End If

            ' AccessibilityNotifyClients is a protected method
            Me.AccessibilityNotifyClients(accEvent, childID)
        End Sub

        ''' <summary>
        ''' Accessible object for the control itself; the element-level overload below serves its
        ''' children.
        ''' </summary>
        Protected Overrides Function CreateAccessibilityInstance() As AccessibleObject
            Return New UltraDropDownButtonAccessibleObject(Me)
        End Function
        ''' <summary>
        ''' Returns appropriate accessibility instance.
        ''' </summary>
        ''' <param name="relatedObject">UIElement associated with this accessible object</param>
        ''' <returns>System.Windows.Forms.AccessibleObject</returns>
        Protected Friend Overridable Overloads Function CreateAccessibilityInstance(ByVal relatedObject As Object) As AccessibleObject

            ' Wraps each element type in its own accessible object and returns that object's
            ' AccessibleObject; any other type gives Nothing. Each element caches the result in
            ' its AccessibilityInstance, so this runs once per element.
            Dim result As AccessibleObject = Nothing

            If TypeOf relatedObject Is SplitButtonDropDownUIElement Then
                result = New SplitButtonDropDownUIElement.SplitButtonDropDownUIElementAccessibleObject(TryCast(relatedObject, SplitButtonDropDownUIElement)).AccessibleObject

            ElseIf TypeOf relatedObject Is SplitButtonUIElement Then
                result = New SplitButtonUIElement.SplitButtonUIElementAccessibleObject(TryCast(relatedObject, SplitButtonUIElement)).AccessibleObject
            Else
            End If

            Return result
        End Function

#Region "UltraDropDownButtonAccessibleObject Class"

        ''' <summary>
        ''' UltraDropDownButton accessible object
        ''' </summary>
        Protected Class UltraDropDownButtonAccessibleObject
            Inherits UltraControlBase.UltraControlAccessibleObject

            Private dropDownButton As UltraDropDownButton = Nothing


            ''' <summary>
            ''' UltraDropDownButtonAccessibleObject accessible object object
            ''' </summary>
            ''' <param name="dropDownButton">UIElement which is associated with this system accessible object</param>
            Public Sub New(ByVal dropDownButton As UltraDropDownButton)
                MyBase.New(dropDownButton)
                Me.dropDownButton = dropDownButton
            End Sub

            ''' <summary>
            ''' Retrieves the child accessible object at the specified index.
            ''' </summary>
            ''' <param name="index">Ordered index of the child accessible object</param>
            ''' <returns>AccessibleObject</returns>
            Public Overrides Function GetChild(ByVal index As Integer) As System.Windows.Forms.AccessibleObject

                ' Index 0 is the primary part and index 1 the arrow part; any other index gives
                ' Nothing. Each lookup returns Nothing when the element tree has no such
                ' descendant.
                If 0 = index Then
                    Dim dropDownButtonUIElement As SplitButtonUIElement = TryCast(dropDownButton.ControlUIElement.GetDescendant(GetType(SplitButtonUIElement)), SplitButtonUIElement)
                    If Not dropDownButtonUIElement Is Nothing Then
                        Return dropDownButtonUIElement.AccessibilityInstance
                    End If
                    Return Nothing
                End If

                index -= 1
                ' The arrow is looked up even in DropDownButtonOnly style; there GetChildCount
                ' reports 1, so clients do not normally ask for index 1.
                If 0 = index Then
                    ' splitbutton
                    Dim dropDownButtonUIElement As SplitButtonDropDownUIElement = TryCast(dropDownButton.ControlUIElement.GetDescendant(GetType(SplitButtonDropDownUIElement)), SplitButtonDropDownUIElement)
                    If Not dropDownButtonUIElement Is Nothing Then
                        Return dropDownButtonUIElement.AccessibilityInstance
                    End If
                    Return Nothing
                End If

                Return Nothing
            End Function

            ''' <summary>
            ''' Returns the number of children.
            ''' </summary>
            ''' <returns>Integer</returns>
            Public Overrides Function GetChildCount() As Integer
                ' Every style except DropDownButtonOnly reports two children.
                If dropDownButton.Style = SplitButtonDisplayStyle.DropDownButtonOnly Then
                    Return 1
                Else
                    Return 2
                End If
            End Function

            ''' <summary>
            ''' Retrieves the child object at the coordinates specified.
            ''' </summary>
            ''' <param name="x">he horizontal screen coordinate.</param>
            ''' <param name="y">The vertical screen coordinate.</param>
            ''' <returns>AccessibleObject</returns>
            Public Overrides Function HitTest(ByVal x As Integer, ByVal y As Integer) As System.Windows.Forms.AccessibleObject

                ' Resolution order: child controls first, then the base result if it is something
                ' other than this object, then the element tree hit test.
                Dim childAccessibleObject As AccessibleObject = GetChildControlAccessibleObject(x, y)
                If Not childAccessibleObject Is Nothing Then
                    Return childAccessibleObject
                End If

                Dim baseResult As AccessibleObject = MyBase.HitTest(x, y)

                If Not baseResult Is Me Then
                    Return baseResult
                End If

                Dim element As UIElement = dropDownButton.ControlUIElement

                If element Is Nothing Then
                    Return Nothing
                End If

                Return element.HitTest(x, y)
            End Function

            Public Overrides Function Navigate(ByVal navdir As System.Windows.Forms.AccessibleNavigation) As System.Windows.Forms.AccessibleObject
                ' AccessibleNavigation.First and AccessibleNavigation.Last not
                ' supported prior to v2005.
                ' 
                Dim cbnavdir As AccessibleNavigation = navdir

                ' FirstChild is always the primary part; LastChild follows the child count from
                ' GetChildCount.
                Select Case cbnavdir

                    Case AccessibleNavigation.FirstChild
                        Return GetChild(0)

                    Case AccessibleNavigation.LastChild
                        If dropDownButton.Style = SplitButtonDisplayStyle.DropDownButtonOnly Then
                            Return GetChild(0)
                        Else
                            Return GetChild(1)
                        End If

                    Case Else
                        Return MyBase.Navigate(navdir)

                End Select
            End Function

            ''' <summary>
            ''' Accessible object role
            ''' </summary>
            Public Overrides ReadOnly Property Role() As System.Windows.Forms.AccessibleRole
                Get
                    ' An explicit AccessibleRole on the control wins; otherwise the container
                    ' reports StaticText, and its children report PushButton.
                    If dropDownButton.AccessibleRole <> System.Windows.Forms.AccessibleRole.Default Then
                        Return MyBase.Role
                    End If

                    Return System.Windows.Forms.AccessibleRole.StaticText
                End Get
            End Property

            ''' <summary>
            ''' Accessible object state
            ''' </summary>
            Public Overrides ReadOnly Property State() As System.Windows.Forms.AccessibleStates
                Get
                    ' ReadOnly is always set; Invisible and Offscreen are added from the control's
                    ' Visible and Bounds.
                    Dim states As AccessibleStates = AccessibleStates.ReadOnly

                    If Not dropDownButton.Visible Then
                        states = states Or AccessibleStates.Invisible
                    End If

                    If dropDownButton.Bounds.IsEmpty Then
                        states = states Or AccessibleStates.Offscreen
                    End If

                    Return states
                End Get
            End Property

        End Class

#End Region ' UltraDropDownButtonAccessibleObject Class

#End Region ' SplitButton Accesibility

    End Class 'UltraDropDownButton

End Namespace
