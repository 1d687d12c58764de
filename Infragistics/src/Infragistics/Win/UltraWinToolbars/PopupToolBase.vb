' Gives drop-down tools their common behaviour: sizing with an arrow, click and keyboard handling,
' a checked state for the segmented state-button style, positioning and opening the drop-down, and
' the IPopupItem hooks a popup provider uses. Checked, DropDownArrowStyle and the provider's close
' delegate are kept in a PopupToolExtraSharedProps object held in an extra shared-props slot, not
' in per-instance fields. While deserializing, those values go into a separate holding object that
' Initialize copies into the slot and then drops. Opening goes through DropDown, which checks the
' owner, computes a screen point, exclusion rectangle and side, and passes them to a lazily
' created menu agent whose state IsOpen reports.
#Region "Imports"

Imports System
Imports System.Data
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Runtime.Serialization
Imports System.ComponentModel

Imports Infragistics.Win
Imports Infragistics.Win.Design
Imports Infragistics.Shared
Imports Infragistics.Shared.Serialization


#End Region

Namespace Infragistics.Win.UltraWinToolbars
Partial Public MustInherit Class PopupToolBase
    Inherits Infragistics.Win.UltraWinToolbars.ToolBase
    Implements IPopupItem

#Region "Private Private Members"

    ''' <summary>
    ''' Read and written only through IsSubMenuAnimationActive; it starts True.
    ''' </summary>
    Private submenuAnimationActive As Boolean = True
    ''' <summary>
    ''' Created on first need by MenuAgent or the full DropDown overload. IsOpen, CloseDropDown and
    ''' OnRemovedFromCollection test this field directly so that they never create an agent just to
    ''' find it closed.
    ''' </summary>
    Private menuAgentValue As MenuAgentBase = Nothing
    ''' <summary>
    ''' Cached by PopupToolbar and rebuilt there when disposed or detached;
    ''' ReattachPopupToolbarOnMerge can replace it from outside.
    ''' </summary>
    Private popupToolbarValue As UltraToolbar = Nothing

#End Region

#Region "Protected Constructors"

    Protected Sub New(ByVal key As String)
        MyBase.New(key)
    End Sub

    ''' <summary>
    ''' Writes into SerializedProps, a holding object, because the extra shared-props slot is not
    ''' usable until Initialize runs. The entry names must match the names GetObjectData writes.
    ''' </summary>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)

        For Each entry As SerializationEntry In info
            Select Case entry.Name
                Case "Checked"
                    ' The current held value is passed as the fallback for DeserializeProperty.
                    Me.SerializedProps.isChecked = CBool(Utils.DeserializeProperty(entry, GetType(Boolean), Me.SerializedProps.isChecked))

                Case "DropDownArrowStyle"
                    Me.SerializedProps.dropDownArrowStyleValue = CType(Utils.DeserializeProperty(entry, GetType(DropDownArrowStyle), Me.SerializedProps.dropDownArrowStyleValue), DropDownArrowStyle)
            End Select
        Next

    End Sub

#End Region

#Region "PopupToolExtraSharedProps private class"

    ''' <summary>
    ''' Holds the values all instances read through ExtraSharedProps. Each setter does nothing when
    ''' the value is unchanged; otherwise it calls VerifyCanBeModified before storing and raises the
    ''' property-change notification after storing.
    ''' </summary>
    Private Class PopupToolExtraSharedProps
        Inherits Infragistics.Shared.SubObjectBase

        Friend Sub New(ByVal owningTool As PopupToolBase)

            Me.owningTool = owningTool

            ' Calls the abstract DefaultDropDownArrowStyle, so a new holder starts with the
            ' derived tool's default rather than the enum's first value.
            Me.dropDownArrowStyleValue = owningTool.DefaultDropDownArrowStyle
        End Sub

        Friend Property Checked() As Boolean
            Get
                Return Me.isChecked
            End Get
            Set(ByVal value As Boolean)
                If (value <> Me.isChecked) Then
                    Me.owningTool.VerifyCanBeModified()
                    Me.isChecked = value
                    Me.owningTool.CallNotifyPropChange(PropertyIds.Checked)
                End If
            End Set
        End Property

        Friend Property DropDownArrowStyle() As DropDownArrowStyle
            Get
                Return Me.dropDownArrowStyleValue
            End Get
            Set(ByVal value As DropDownArrowStyle)
                If (value <> Me.dropDownArrowStyleValue) Then
                    Me.owningTool.VerifyCanBeModified()

                    ' An undefined enum value is rejected only after VerifyCanBeModified has run,
                    ' and before anything is stored, so a failed set leaves the old style and
                    ' sends no notification.
                    If (Not System.Enum.IsDefined(GetType(DropDownArrowStyle), value)) Then
                        Throw New InvalidEnumArgumentException(SR.GetString("LE_V2_Exception_44"))
                    End If

                    Me.dropDownArrowStyleValue = value
                    Me.owningTool.CallNotifyPropChange(PropertyIds.DropDownArrowStyle)
                End If

            End Set
        End Property

        ''' <summary>
        ''' Friend so that the deserializing constructor and InitializeFrom can write it directly,
        ''' skipping the setter's checks and notification.
        ''' </summary>
        Friend dropDownArrowStyleValue As DropDownArrowStyle

        Private owningTool As PopupToolBase = Nothing

        ''' <summary>
        ''' Holds the handlers added through IPopupItem.Closed; OnAfterToolCloseup invokes it on the
        ''' root tool.
        ''' </summary>
        Friend popupProviderCloseDelegate As EventHandler = Nothing

        Friend isChecked As Boolean = False
    End Class
#End Region

#Region "IPopup Members"

    ''' <summary>
    ''' Adding and removing handlers works on the delegate in ExtraSharedProps. RaiseEvent is empty,
    ''' so raising goes through OnAfterToolCloseup invoking the stored delegate.
    ''' </summary>
    Private Custom Event IPopupItem_Closed As EventHandler Implements IPopupItem.Closed
        AddHandler(ByVal value As EventHandler)
            ' The first handler is stored as is; later handlers are combined with it into a
            ' multicast delegate.
            If Me.ExtraSharedProps.popupProviderCloseDelegate Is Nothing Then
                Me.ExtraSharedProps.popupProviderCloseDelegate = value
                Return
            End If

            Me.ExtraSharedProps.popupProviderCloseDelegate = CType(System.Delegate.Combine(Me.ExtraSharedProps.popupProviderCloseDelegate, value), EventHandler)
        End AddHandler

        RemoveHandler(ByVal value As EventHandler)
            ' Remove can return Nothing once the last handler is gone, which leaves the field in
            ' the same state as before any add.
            If Me.ExtraSharedProps.popupProviderCloseDelegate IsNot Nothing Then
                Me.ExtraSharedProps.popupProviderCloseDelegate = CType(System.Delegate.Remove(Me.ExtraSharedProps.popupProviderCloseDelegate, value), EventHandler)
            End If
        End RemoveHandler

        RaiseEvent(ByVal sender As Object, ByVal e As EventArgs)
        End RaiseEvent
    End Event

    ''' <summary>
    ''' Closing is sent to the root tool, not to this instance. Without a manager or a root tool the
    ''' call does nothing.
    ''' </summary>
    Private Sub IPopupItem_Close() Implements IPopupItem.Close
        Dim manager As UltraToolbarsManager = Me.ToolbarsManager

        If manager Is Nothing Then
            Return
        End If
        If Me.SharedProps Is Nothing OrElse Me.SharedProps.RootTool Is Nothing Then
            Return
        End If

        ' The root tool is cast to PopupToolBase, so the root must be a popup tool.
        CType(Me.SharedProps.RootTool, PopupToolBase).CloseDropDown()
    End Sub

    Private Sub IPopupItem_Show(ByVal info As PopupInfo) Implements IPopupItem.Show
        Dim manager As UltraToolbarsManager = Me.ToolbarsManager

        If manager Is Nothing Then
            Return
        End If

        ' The manager shows the popup by this tool's Key and passes on every placement field of
        ' the PopupInfo.
        manager.ShowPopup(Me.Key, info.preferredLocation, info.SourceControl, info.exclusionRect, info.Position, info.Owner, info.alignRight)
    End Sub

    ''' <summary>
    ''' Reports the root tool's open state, so any instance answers for the tool as a whole; False
    ''' when there are no shared props or no root.
    ''' </summary>
    Private ReadOnly Property IsDisplayed() As Boolean Implements IPopupItem.IsDisplayed
        Get
            If Me.SharedProps Is Nothing OrElse Me.SharedProps.RootTool Is Nothing Then
                Return False
            End If

            Return CType(Me.SharedProps.RootTool, PopupToolBase).IsOpen
        End Get
    End Property

    ''' <summary>
    ''' Only a PopupToolAgentBase agent records a source control, which the full DropDown overload
    ''' sets. Any other agent type, or no agent yet, gives Nothing.
    ''' </summary>
    Private ReadOnly Property IPopupItem_SourceControl() As System.Windows.Forms.Control Implements IPopupItem.SourceControl
        Get
            If TypeOf Me.menuAgentValue Is PopupToolAgentBase Then
                Return CType(Me.menuAgentValue, PopupToolAgentBase).SourceControl
            End If
            Return Nothing
        End Get
    End Property

#End Region

#Region "Base Class Overrides"

    ''' <summary>
    ''' Overridden. Calculates the size in logical pixels of the popup tool. Should not include
    ''' non-client area.
    ''' </summary>
    Protected Friend Overrides Function CalculateLogicalSizeOfToolInstance() As System.Drawing.Size
        ' Only a tool on a toolbar is measured from its content; a tool with no owner, or with any
        ' other owner, uses DefaultSize.
        If (Me.OwnerIsToolbarInternal) Then
            Dim sizeButton As Size = Size.Empty
            Dim sizeGroupHeader As Size = Size.Empty
            Dim sizeArrow As Size = Size.Empty
            Dim owningToolbar As UltraToolbar = Me.OwningToolbarInternal

            If Me.DisplayDropDownArrow Then
                ' Only the arrow bitmap's size is used. Which bitmap is used depends on ArrowSize.
                sizeArrow = Me.ToolbarsManager.GetArrowBitmap(ArrowUIElement.ArrowOrientation.Down, Me.ArrowSize).Size
            End If

            ' We need to adjust this since we will need room for the arrow.
            '
            Dim buttonSize As Size = ButtonTool.CalculateLogicalSizeOfToolInstanceHelper(Me)

            ' Room for the arrow is added along the toolbar's run. For example, if the button
            ' helper returns 40 by 22 and the arrow bitmap is 5 wide, a horizontal tool becomes 45
            ' plus twice DEFAULT_IMAGE_PADDING wide. A vertical tool adds the same amount to its
            ' height.
            If Me.DisplayDropDownArrow Then
                If Me.IsVertical Then
                    buttonSize.Height += sizeArrow.Width + (2 * ToolBase.DEFAULT_IMAGE_PADDING)
                Else
                    buttonSize.Width += sizeArrow.Width + (2 * ToolBase.DEFAULT_IMAGE_PADDING)
                End If
            End If

            Return buttonSize
        ElseIf (Me.OwnerIsNull) Then
            Return Me.DefaultSize
        Else
            Return Me.DefaultSize
        End If
    End Function

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Protected Friend Overrides ReadOnly Property CanSetDisplayStyle() As Boolean

        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Accessible default action text is chosen by open state: one string while open and another
    ''' while closed. A disabled tool has no default action.
    ''' </summary>
    Protected Overrides ReadOnly Property DefaultAction() As String
        Get
            If Me.EnabledResolved = False Then
                Return Nothing
            End If

            If Me.IsOpen Then
                Return SR.GetString("DefaultAction_Popup_Opened")
            Else
                Return SR.GetString("DefaultAction_Popup_Closed")
            End If
        End Get
    End Property

    ''' <summary>
    ''' Toggles the drop-down. Opening is tried only when the owning toolbar is visible or the
    ''' owning menu is open, which are the conditions DropDown(delay) would otherwise throw on.
    ''' </summary>
    Protected Overrides Sub DoDefaultAction()
        If Me.EnabledResolved = False Then
            Return
        End If

        If Me.IsOpen Then
            Me.CloseDropDown()
        ElseIf (Me.OwnerIsToolbarInternal AndAlso Me.OwningToolbarInternal.VisibleResolved) OrElse _
            (Me.OwnerIsMenuInternal AndAlso Me.OwningMenuInternal.IsOpen) Then

            Me.DropDown(False)
        End If
    End Sub

    ''' <summary>
    ''' An open tool on a toolbar never draws as active. In the owning toolbar's auto drop-down
    ''' mode, when the manager does not allow capture release, it does not draw as active either. In
    ''' every other case the base decides.
    ''' </summary>
    Protected Friend Overrides ReadOnly Property DrawAsActive() As Boolean
        Get
            If Me.IsOpen AndAlso Me.OwnerIsToolbarInternal Then
                Return False
            ElseIf Me.OwnerIsToolbarInternal AndAlso Not Me.ToolbarsManager Is Nothing Then
                If Me.OwningToolbarInternal.AutoDropDownMode AndAlso Me.ToolbarsManager.AllowToolbarCaptureRelease = False Then
                    Return False
                End If
            End If

            Return MyBase.DrawAsActive
        End Get
    End Property

    ''' <summary>
    ''' Writes only values that differ from their defaults, under the names the deserializing
    ''' constructor reads back.
    ''' </summary>
    Protected Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.GetObjectData(info, context)

        If Me.ShouldSerializeDropDownArrowStyle Then
            Utils.SerializeProperty(info, "DropDownArrowStyle", Me.DropDownArrowStyle)
        End If

        If Me.ShouldSerializeChecked() Then
            Utils.SerializeProperty(info, "Checked", Me.Checked)
        End If

    End Sub

    ''' <summary>
    ''' A previous element is reused only when its exact runtime type is PopupToolUIElement; a
    ''' subclass element is not reused. A reused element is re-initialized for the tool, and in
    ''' every other case a new one is built under parentElement.
    ''' </summary>
    Protected Overrides Function GetToolbarUIElement(ByVal tool As ToolBase, ByVal parentElement As Infragistics.Win.UIElement, ByVal previousElement As Infragistics.Win.UIElement, ByVal drawAsActive As Boolean, ByVal drawAsPressed As Boolean) As Infragistics.Win.UIElement

        Dim popupToolUIElem As Infragistics.Win.UltraWinToolbars.PopupToolUIElement = Nothing

        If (Not previousElement Is Nothing AndAlso _
                previousElement.GetType() Is GetType(Infragistics.Win.UltraWinToolbars.PopupToolUIElement)) Then
            popupToolUIElem = TryCast(previousElement, Infragistics.Win.UltraWinToolbars.PopupToolUIElement)
        End If

        If popupToolUIElem Is Nothing Then
            popupToolUIElem = New Infragistics.Win.UltraWinToolbars.PopupToolUIElement(parentElement, tool)
        Else
            popupToolUIElem.InitializeElement(tool)
        End If

        Return popupToolUIElem
    End Function

    Protected Friend Overrides Function GetToolbarUIElementType() As System.Type
        Return GetType(PopupToolUIElement)
    End Function

    ''' <summary>
    ''' Moves values held during deserialization into the extra shared-props slot, then drops the
    ''' holding object so SerializedProps starts fresh if it is used again.
    ''' </summary>
    Protected Friend Overrides Sub Initialize(ByVal parentCollection As ToolsCollectionBase)

        MyBase.Initialize(parentCollection)

        If serializedPropsValue IsNot Nothing Then
            Me.ExtraSharedProps.isChecked = serializedPropsValue.isChecked
            ' This goes through the checked setter, so it calls VerifyCanBeModified, validates the
            ' enum and raises a change notification when the style differs. isChecked on the line
            ' above is written directly and raises nothing.
            Me.ExtraSharedProps.DropDownArrowStyle = serializedPropsValue.dropDownArrowStyleValue
            serializedPropsValue = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Copies the popup-specific values only when cloneNewInstance is False. A source that is not a
    ''' PopupToolBase leaves them untouched.
    ''' </summary>
    Protected Friend Overrides Sub InitializeFrom(ByVal sourceTool As ToolBase, ByVal cloneNewInstance As Boolean)
        MyBase.InitializeFrom(sourceTool, cloneNewInstance)

        Dim menuToolBase As PopupToolBase = TryCast(sourceTool, PopupToolBase)

        If menuToolBase Is Nothing Then
            Return
        End If

        If Not cloneNewInstance Then
            ' Both fields are written directly, so no modification check, enum validation or
            ' change notification takes place.
            Me.ExtraSharedProps.dropDownArrowStyleValue = menuToolBase.ExtraSharedProps.DropDownArrowStyle
            Me.ExtraSharedProps.isChecked = menuToolBase.ExtraSharedProps.Checked
        End If

    End Sub

    ''' <summary>
    ''' Runs after the base close-up handling. Only the root tool invokes the provider's delegate,
    ''' so a provider is told once per close and not once for each instance.
    ''' </summary>
    Protected Friend Overrides Sub OnAfterToolCloseup(ByVal e As Infragistics.Win.UltraWinToolbars.ToolDropdownEventArgs)
        MyBase.OnAfterToolCloseup(e)

        ' When the popup closes, notify the popup provider (if one exists).
        If Not Me.SharedProps Is Nothing Then
            If Me.IsRootTool Then

                Dim closeDelegate As EventHandler = Me.ExtraSharedProps.popupProviderCloseDelegate
                If Not closeDelegate Is Nothing Then
                    ' Call the provider's delegate telling it that the popup has closed.
                    closeDelegate.Invoke(Me, New System.EventArgs())
                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Enter behaves like clicking the tool, which may toggle the state, fire the click, or open
    ''' the drop-down depending on the resolved arrow style.
    ''' </summary>
    Protected Friend Overrides Function OnEnterKeyPressed() As Boolean
        ' If the enter key was pressed, simulate the main button press.
        Me.OnToolClick()

        ' We do want to consume the key press event.
        Return True
    End Function

    ''' <summary>
    ''' Set only while the base mnemonic handling runs. If OnToolClick is reached during that call,
    ''' it activates the first item of the opened drop-down, as it does for a tool inside a menu.
    ''' </summary>
    Private isProcessingMnemonic As Boolean = False

    Protected Friend Overrides Function OnMnemonicPressed() As Boolean
        ' The Finally block clears the flag even when the base call throws, so a later ordinary
        ' click is not treated as a mnemonic.
        Try
            Me.isProcessingMnemonic = True
            Return MyBase.OnMnemonicPressed()
        Finally
            Me.isProcessingMnemonic = False
        End Try
    End Function

    ''' <summary>
    ''' An open drop-down is closed straight away, without delay, before the base removal runs. The
    ''' field check keeps a tool that never opened from creating an agent here.
    ''' </summary>
    Protected Overrides Sub OnRemovedFromCollection(ByVal collection As Infragistics.Shared.KeyedSubObjectsCollectionBase)

        If Not Me.menuAgentValue Is Nothing Then
            If Me.MenuAgent.IsOpen Then
                Me.MenuAgent.CloseDropDown(False)
            End If
        End If

        MyBase.OnRemovedFromCollection(collection)
    End Sub

    ''' <summary>
    ''' Compares the stored style rather than the resolved one, so a tool left at Default does not
    ''' toggle here even if its default resolves to SegmentedStateButton.
    ''' </summary>
    Protected Friend Overrides Sub OnShortcutKeyPressed()
        If Me.DropDownArrowStyle = Infragistics.Win.UltraWinToolbars.DropDownArrowStyle.SegmentedStateButton Then
            Me.Checked = Not Me.Checked
        Else
            MyBase.OnShortcutKeyPressed()
        End If

    End Sub

    ''' <summary>
    ''' How a click is handled depends on the resolved arrow style. Segmented on a toolbar fires the
    ''' click event, SegmentedStateButton toggles Checked, and every other case opens the drop-down
    ''' if it is closed and enabled.
    ''' </summary>
    Protected Friend Overrides Sub OnToolClick()

        ' A Segmented tool inside a menu does not return here; it falls through and opens its
        ' submenu like a plain popup.
        If Me.DropDownArrowStyleResolved = Infragistics.Win.UltraWinToolbars.DropDownArrowStyle.Segmented Then
            ' If this is not a root tool, i.e. this is a toolbar tool, then fire the click event.
            If Me.OwnerIsToolbarInternal Then
                MyBase.OnToolClick()
                Return
            End If
        ElseIf Me.DropDownArrowStyleResolved = Infragistics.Win.UltraWinToolbars.DropDownArrowStyle.SegmentedStateButton Then
            ' All open popups are closed before the state toggles, and no drop-down is opened for
            ' this style.
            Me.ToolbarsManagerInControl.PopupManager.CloseAllPopups()
            Me.Checked = Not Me.Checked
            Return
        End If

        ' If the menu is not up, pop it down.
        '
        If Me.IsOpen Then
            Return
        End If
        If Me.EnabledResolved = False Then
            Return
        End If
        ' This can throw from DropDown(delay) if the tool is a root tool or its owner is not
        ' showing.
        Me.DropDown(False)

        If Me.OwnerIsMenuInternal OrElse Me.isProcessingMnemonic Then
            ' Only when the agent opened with nothing active is the first suitable item activated,
            ' skipping non-recently-used items when the agent hides them.
            If Me.MenuAgent.IsOpen AndAlso Me.MenuAgent.ActiveMenuItem Is Nothing Then
                Dim itemToActivate As MenuItemBase = Me.MenuAgent.MenuItems.GetNextMenuItem(Nothing, True, Me.MenuAgent.HideNonRecentlyUsedItems, False)

                If itemToActivate IsNot Nothing Then
                    itemToActivate.Activate()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' In the ToolOwner phase, an open tool, or one whose attached parent popup is open, shows a
    ''' dropped border on a toolbar. That happens only when the manager reports
    ''' IsXpOr2003OrVS2005Style.
    ''' </summary>
    Protected Overrides Sub ResolveAppearancePhase(ByVal phase As Infragistics.Win.UltraWinToolbars.ToolBase.AppearanceResolutionPhase, ByVal manager As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager, ByVal menuSettings As Infragistics.Win.UltraWinToolbars.MenuSettings, ByVal toolbarSettings As Infragistics.Win.UltraWinToolbars.ToolbarSettings, ByRef appearance As Infragistics.Win.AppearanceData, ByRef requestedProps As Infragistics.Win.AppearancePropFlags, ByVal editArea As Boolean, ByVal drawAsActive As Boolean, ByVal drawAsPressed As Boolean, ByVal largeImages As Boolean)
        If phase = ToolBase.AppearanceResolutionPhase.ToolOwner Then
            Dim cancelAppearance As Boolean = Me.IsOpen

            If Not cancelAppearance Then
                Dim parent As PopupToolBase = TryCast(Me.AttachedParentTool, PopupToolBase)

                If Not parent Is Nothing AndAlso parent.IsOpen Then
                    cancelAppearance = True
                End If
            End If

            If (requestedProps And AppearancePropFlags.BorderColor) <> 0 AndAlso Me.OwnerIsToolbarInternal Then
                If cancelAppearance AndAlso manager.IsXpOr2003OrVS2005Style Then
                    If manager.Style = ToolbarStyle.Default Then
                        ' With ToolbarStyle.Default the fixed dropped-border color is used; every
                        ' other such style takes the popup border color from MSColors.
                        appearance.BorderColor = Infragistics.Shared.XPItemColor.MenuDroppedBorder
                    Else
                        appearance.BorderColor = manager.MSColors.PopupMenuBorder
                    End If

                    ' Clearing the flag marks BorderColor as resolved, so the base phase below
                    ' does not overwrite the color.
                    requestedProps = requestedProps And Not AppearancePropFlags.BorderColor
                End If
            End If
        End If


        MyBase.ResolveAppearancePhase(phase, manager, menuSettings, toolbarSettings, appearance, requestedProps, editArea, drawAsActive, drawAsPressed, largeImages)
    End Sub

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Public Overrides ReadOnly Property ShouldDisplayToolTip() As Boolean
        Get
            ' A tooltip needs the base to allow it, and then either a segmented arrow or a toolbar
            ' instance that shows no text.
            Return MyBase.ShouldDisplayToolTip AndAlso _
                (Me.DisplayDropDownArrowSegmented OrElse _
                (Me.OwnerIsToolbarInternal AndAlso Not Me.InstanceDisplaysText))
        End Get
    End Property

#End Region  'Base Class Overrides

#Region "PopupToolBase specific code"

#Region "Checked Property"

    <LocalizedDescription("LD_StateButtonTool_P_Checked")> _
    <LocalizedCategory("LC_Data")> _
    Public Property Checked() As Boolean
        Get
            ' Reads the shared value, so every instance reporting through ExtraSharedProps returns
            ' the same state.
            Return Me.ExtraSharedProps.Checked
        End Get

        Set(ByVal value As Boolean)
            If (Me.ExtraSharedProps.Checked = value) Then
                Return
            End If

            ' Stores the value through the holder's setter, which can throw when the tool may not
            ' be modified. After storing, a ToolClick event is fired, but only once the manager is
            ' initialized, so loading does not raise it.
            Me.ExtraSharedProps.Checked = value

            If Not Me.ToolbarsManager Is Nothing Then
                If Me.ToolbarsManager.Initialized AndAlso Me.ExtraSharedProps.Checked = value Then
                    ' Fire toolclick event telling the user that the state of the 
                    ' state button tool was toggled.
                    '
                    Dim clickArg As New ToolClickEventArgs(Me, Nothing)
                    Me.ToolbarsManager.FireEvent(ToolbarEventIds.ToolClick, clickArg)
                End If
            End If

        End Set
    End Property

    ''' <summary>
    ''' Writes straight to the holder, so unlike the Checked setter it never fires ToolClick.
    ''' </summary>
    <EditorBrowsableAttribute(EditorBrowsableState.Advanced)> _
    Public Sub ResetChecked()
        Me.ExtraSharedProps.Checked = False
    End Sub

#End Region 'Checked Property

#Region "DropDownArrowStyle"

    <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_PopupToolBase_P_DropDownArrowStyle")> _
    Public Property DropDownArrowStyle() As DropDownArrowStyle
        Get
            Return Me.ExtraSharedProps.DropDownArrowStyle
        End Get

        Set(ByVal value As DropDownArrowStyle)
            ' Validation and change notification happen in the holder; no event is fired here.
            Me.ExtraSharedProps.DropDownArrowStyle = value
        End Set
    End Property

    Protected Friend Function ShouldSerializeDropDownArrowStyle() As Boolean
        ' Only the root tool serializes the style, and only when it differs from the derived
        ' tool's default.
        Return Me.IsRootTool AndAlso Me.DropDownArrowStyle <> Me.DefaultDropDownArrowStyle
    End Function

    <EditorBrowsableAttribute(EditorBrowsableState.Advanced)> _
    Public Sub ResetDropDownArrowStyle()
        Me.DropDownArrowStyle = Me.DefaultDropDownArrowStyle
    End Sub

    ''' <summary>
    ''' Supplies the initial style of a new holder, the value Default resolves to, and the value
    ''' ResetDropDownArrowStyle restores.
    ''' </summary>
    Protected MustOverride ReadOnly Property DefaultDropDownArrowStyle() As DropDownArrowStyle

    ''' <summary>
    ''' Called lazily by MenuAgent and the full DropDown overload. The full DropDown overload
    ''' returns quietly if this gives Nothing.
    ''' </summary>
    Friend MustOverride Function CreateMenuAgent() As MenuAgentBase

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Public ReadOnly Property DropDownArrowStyleResolved() As DropDownArrowStyle
        Get
            ' Use the underlying tool as well since the arrow style
            ' is determined by the underlying tool.
            '
            If TypeOf Me Is PopupMenuTool AndAlso Me.IsMdiMergeTool AndAlso Not Me.UnderlyingTool Is Nothing AndAlso Me.UnderlyingTool IsNot Me Then
                Return CType(Me.UnderlyingTool, PopupToolBase).DropDownArrowStyleResolved
            End If

            ' Default is replaced by the derived default; any other stored value is returned as
            ' set.
            If Me.ExtraSharedProps.DropDownArrowStyle = Infragistics.Win.UltraWinToolbars.DropDownArrowStyle.Default Then
                Return Me.DefaultDropDownArrowStyle
            End If
            Return Me.ExtraSharedProps.DropDownArrowStyle
        End Get
    End Property

#End Region

#Region "IsOpen"

    <Browsable(False)> _
    Public ReadOnly Property IsOpen() As Boolean
        Get
            ' With no agent the tool counts as closed. This check keeps the property from creating
            ' an agent as a side effect.
            If Me.menuAgentValue Is Nothing Then
                Return False
            End If

            Return Me.menuAgentValue.IsOpen
        End Get
    End Property

#End Region 'IsOpen

#Region "PopupMenuTool"

    ''' <summary>
    ''' On a main menu bar, an instance whose underlying tool is a PopupMenuTool shows an arrow only
    ''' for the segmented styles. Everywhere else any resolved style other than None shows one.
    ''' </summary>
    Friend ReadOnly Property DisplayDropDownArrow() As Boolean
        Get
            If Me.UnderlyingTool IsNot Nothing AndAlso TypeOf Me.UnderlyingTool Is PopupMenuTool AndAlso Me.InstanceProps IsNot Nothing AndAlso Me.OwningToolbarInternal IsNot Nothing AndAlso Me.OwningToolbarInternal.IsMainMenuBar Then
                Return Me.IsSegmentedDropDownArrowStyle
            End If
            Return Me.DropDownArrowStyleResolved <> Infragistics.Win.UltraWinToolbars.DropDownArrowStyle.None

        End Get
    End Property

    ''' <summary>
    ''' True only when an arrow is shown and its resolved style is Segmented or
    ''' SegmentedStateButton.
    ''' </summary>
    Friend ReadOnly Property DisplayDropDownArrowSegmented() As Boolean
        Get
            If Not Me.DisplayDropDownArrow Then
                Return False
            End If
            Return Me.IsSegmentedDropDownArrowStyle
        End Get
    End Property

    ' We need to know the preferred location of the drop down list when it's about to drop down
    ' which is what the DropDownLocation returns.
    '
    Friend ReadOnly Property DropDownLocation() As DropDownLocation
        Get
            ' Only valid while open, because the answer compares the agent's open drop-down
            ' rectangle with the tool's own screen rectangle.
            If Not Me.IsOpen Then
                Throw New InvalidOperationException(SR.GetString("LE_V2_Exception_36"))
            End If

            Dim exclusionRect As New Rectangle()
            Dim uie As UIElement = Me.UIElement

            ' If the element or its control is missing or being disposed, the exclusion rectangle
            ' stays empty at the origin.
            If Not uie Is Nothing Then
                Dim control As Control = uie.Control

                If Not control Is Nothing AndAlso Not control.IsDisposed AndAlso Not control.Disposing Then

                    exclusionRect = control.RectangleToScreen(uie.Rect)

                End If  ' If Not control Is Nothing
            End If  ' If Not uie Is Nothing

            ' Check inside a toolbar ( because location for toolbars and menus is different ).
            If Me.OwnerIsToolbarInternal Then
                If Me.IsVertical Then
                    If (Me.MenuAgent.DropDownRect.Left < exclusionRect.Left) Then
                        Return Infragistics.Win.UltraWinToolbars.DropDownLocation.Left
                    Else
                        Return Infragistics.Win.UltraWinToolbars.DropDownLocation.Right
                    End If
                Else
                    If (Me.MenuAgent.DropDownRect.Bottom < exclusionRect.Bottom) Then
                        Return Infragistics.Win.UltraWinToolbars.DropDownLocation.Above
                    Else
                        Return Infragistics.Win.UltraWinToolbars.DropDownLocation.Below
                    End If
                End If
            ElseIf Me.OwnerIsMenuInternal Then
                If (Me.MenuAgent.DropDownRect.Left < exclusionRect.Left) Then
                    Return Infragistics.Win.UltraWinToolbars.DropDownLocation.Left
                Else
                    Return Infragistics.Win.UltraWinToolbars.DropDownLocation.Right
                End If
            Else
                Return Infragistics.Win.UltraWinToolbars.DropDownLocation.Right
            End If
        End Get
    End Property

    Friend ReadOnly Property HasPopupToolbar() As Boolean

        Get
            Return (Not Me.popupToolbarValue Is Nothing)
        End Get
    End Property

    ''' <summary>
    ''' Lets callers test for an agent without the MenuAgent getter creating one.
    ''' </summary>
    Friend ReadOnly Property IsMenuAgentCreated() As Boolean

        Get
            Return Not Me.menuAgentValue Is Nothing
        End Get
    End Property

    ''' <summary>
    ''' Both segmented styles count, so the state-button variant also gets the split arrow.
    ''' </summary>
    Friend ReadOnly Property IsSegmentedDropDownArrowStyle() As Boolean
        Get
            Dim dds As DropDownArrowStyle = Me.DropDownArrowStyleResolved

            Return (dds = Infragistics.Win.UltraWinToolbars.DropDownArrowStyle.Segmented OrElse _
                dds = Infragistics.Win.UltraWinToolbars.DropDownArrowStyle.SegmentedStateButton)
        End Get
    End Property

#Region "IsSubMenuAnimationActive Property"

    Friend Property IsSubMenuAnimationActive() As Boolean
        Get
            Return Me.submenuAnimationActive
        End Get
        Set(ByVal Value As Boolean)
            Me.submenuAnimationActive = Value
        End Set
    End Property

#End Region

#Region "MenuAgent"

    ''' <summary>
    ''' Creates the agent on first access and keeps it. Callers that must not create one check
    ''' IsMenuAgentCreated or the field first.
    ''' </summary>
    Friend ReadOnly Property MenuAgent() As MenuAgentBase
        Get
            If Me.menuAgentValue Is Nothing Then
                Me.menuAgentValue = Me.CreateMenuAgent()
            End If


            Return Me.menuAgentValue
        End Get
    End Property

#End Region  'MenuAgent

    Friend ReadOnly Property PopupToolbar() As UltraToolbar

        Get
            ' The cached toolbar is rebuilt when it is missing, disposed, or no longer tied to a
            ' manager. Building one needs a manager in a control, or InvalidOperationException is
            ' thrown.
            If (Me.popupToolbarValue Is Nothing OrElse Me.popupToolbarValue.Disposed OrElse Me.popupToolbarValue.ToolbarsManager Is Nothing) Then
                If (Me.ToolbarsManagerInControl Is Nothing) Then
                    Throw New InvalidOperationException(SR.GetString("LE_V2_Exception_37"))
                End If

                ' The new popup toolbar is owned by the attached parent tool when there is one,
                ' otherwise by this tool.
                Me.popupToolbarValue = New UltraToolbar(String.Empty, If(Not Me.AttachedParentTool Is Nothing, Me.AttachedParentTool, Me), ToolbarType.Popup)

                ' Runs after every rebuild, so derived tools can fill the new toolbar each time it
                ' is created.
                Me.OnPopupToolbarCreated()
            End If

            Return Me.popupToolbarValue
        End Get
    End Property

#End Region  'HasItems

    ''' <summary>
    ''' Adds HasPopup to whatever states the base reports.
    ''' </summary>
    Protected Friend Overrides ReadOnly Property AccessibleState() As System.Windows.Forms.AccessibleStates
        Get

            Dim states As AccessibleStates = MyBase.AccessibleState

            states = states Or System.Windows.Forms.AccessibleStates.HasPopup

            Return states
        End Get
    End Property

    Protected Friend Overridable ReadOnly Property ArrowSize() As ArrowUIElement.ArrowSize
        Get
            ' A segmented arrow next to text with no image is always small, even with large
            ' images. Otherwise large toolbar images give an extra-large arrow, and anything else
            ' gives a small one.
            If (Me.DisplayDropDownArrow AndAlso Me.DisplayDropDownArrowSegmented AndAlso Not Me.InstanceDisplaysImage AndAlso Me.InstanceDisplaysText) Then
                Return ArrowUIElement.ArrowSize.Small
            End If

            If (Me.UseLargeImagesOnToolbarResolved) Then
                Return ArrowUIElement.ArrowSize.ExtraLarge
            End If

            Return ArrowUIElement.ArrowSize.Small
        End Get
    End Property

    Protected Friend Overrides ReadOnly Property IsPressed() As Boolean
        Get
            ' For SegmentedStateButton the pressed look follows Checked; every other style asks
            ' the base.
            Select Case Me.DropDownArrowStyleResolved
                Case Infragistics.Win.UltraWinToolbars.DropDownArrowStyle.SegmentedStateButton
                    Return Me.Checked

                Case Else
                    Return MyBase.IsPressed
            End Select
        End Get
    End Property

#Region "SerializedProps"

    ''' <summary>
    ''' Holding object used only by the deserializing constructor; Initialize copies its values into
    ''' ExtraSharedProps and clears it.
    ''' </summary>
    Private ReadOnly Property SerializedProps() As PopupToolExtraSharedProps
        Get
            If Me.serializedPropsValue Is Nothing Then
                Me.serializedPropsValue = New PopupToolExtraSharedProps(Me)
            End If

            Return Me.serializedPropsValue
        End Get
    End Property
    Private serializedPropsValue As PopupToolExtraSharedProps = Nothing

#End Region  'SerializedProps

    ''' <summary>
    ''' Closes without delay.
    ''' </summary>
    Friend Sub CloseDropDown()
        Me.CloseDropDown(False)
    End Sub

    ''' <summary>
    ''' Does nothing when no agent exists, so closing a tool that never opened creates nothing.
    ''' </summary>
    Friend Sub CloseDropDown(ByVal delay As Boolean)
        If Not Me.menuAgentValue Is Nothing Then
            Me.menuAgentValue.CloseDropDown(delay)
        End If
    End Sub

    Friend Sub DropDown()
        Me.DropDown(False)
    End Sub

    ''' <summary>
    ''' Opens the drop-down of a tool instance. It throws for a root tool, an owner that is not
    ''' showing, a missing owner, or a disabled tool. It returns quietly if already open or if the
    ''' tool has no live UI element.
    ''' </summary>
    Friend Sub DropDown(ByVal delay As Boolean)
        If Me.IsRootTool Then
            Throw New InvalidOperationException(SR.GetString("LE_V2_Exception_38"))
        End If

        If Me.OwnerIsMenuInternal Then
            If Not Me.OwningMenuInternal.IsOpen Then
                Throw New InvalidOperationException(SR.GetString("LE_V2_Exception_39"))
            End If
        ElseIf Me.OwnerIsToolbarInternal() Then
            Dim parent As PopupToolBase = TryCast(Me.OwningToolbarInternal.TearawayToolOwner, PopupToolBase)

            ' A toolbar tool may still open while its toolbar is hidden if the toolbar's tearaway
            ' owner is a popup tool whose drop-down is open. Only when both fail does the call
            ' throw.
            If (parent Is Nothing OrElse Not parent.IsMenuAgentCreated OrElse Not parent.MenuAgent.IsOpen) AndAlso Not Me.OwningToolbarInternal.VisibleResolved Then
                Throw New InvalidOperationException(SR.GetString("LE_V2_Exception_40"))
            End If
        Else
            Throw New InvalidOperationException(SR.GetString("LE_V2_Exception_41"))
        End If

        If Me.EnabledResolved = False Then
            Throw New InvalidOperationException(SR.GetString("LE_V2_Exception_42"))
        End If

        ' If the tool is already open, don't do anything.
        ' -------------------------------------------------------------------------
        If Me.IsOpen Then
            Return
        End If

        Dim uie As UIElement = Me.UIElement

        If uie Is Nothing Then
            Return
        End If

        Dim control As Control = uie.Control

        If control Is Nothing OrElse control.IsDisposed OrElse control.Disposing Then
            Return
        End If

        Dim ownerControl As Control = Nothing
        Dim point As New Point()
        Dim dropDownPosition As DropDownPosition = Infragistics.Win.DropDownPosition.LeftOfExclusionRect
        ' The tool's element rectangle in screen coordinates; the popup is placed against it and
        ' avoids it.
        Dim exclusionRect As Rectangle = control.RectangleToScreen(uie.Rect)
        Dim alignRight As Boolean

        If Not Me.ToolbarsManager Is Nothing Then
            ' Right alignment follows the manager's resolved setting, or the system menu setting
            ' when there is no manager.
            alignRight = Me.ToolbarsManager.RightAlignedMenusResolved
        Else
            alignRight = System.Windows.Forms.SystemInformation.RightAlignedMenus
        End If

        ' Inside a menu the submenu opens beside the item, to the left when right-aligned and to
        ' the right otherwise, and the menu's popup control owns it.
        If Me.OwnerIsMenuInternal Then
            ownerControl = Me.OwningMenuInternal.MenuAgent.PopupControl
            If alignRight Then
                point = New Point(exclusionRect.Left, exclusionRect.Top)
                dropDownPosition = Infragistics.Win.DropDownPosition.LeftOfExclusionRect
            Else
                point = New Point(exclusionRect.Right, exclusionRect.Top)
                dropDownPosition = Infragistics.Win.DropDownPosition.RightOfExclusionRect
            End If
        Else
            ' This reads the manager's Style without a null check, so a tool not in a menu needs a
            ' manager here.
            Dim isOffice2000Style As Boolean = Me.ToolbarsManager.Style = ToolbarStyle.Office2000

            If TypeOf Me Is TaskPaneToolbarMenuTool Then
                dropDownPosition = Infragistics.Win.DropDownPosition.BelowExclusionRect
                If isOffice2000Style Then
                    ' The drop-down's right edge lines up with the tool's right edge: with Right
                    ' 200 and a required width of 150 the point's X is 50. When isOffice2000Style
                    ' is false the point is one pixel higher, so the popup overlaps the tool's
                    ' bottom edge.
                    point = New Point(exclusionRect.Right - Me.MenuAgent.CalculateRequiredDropDownSize().Width, exclusionRect.Bottom)
                Else
                    point = New Point(exclusionRect.Right - Me.MenuAgent.CalculateRequiredDropDownSize().Width, exclusionRect.Bottom - 1)
                End If
            ElseIf Me.IsVertical Then
                If alignRight Then
                    dropDownPosition = Infragistics.Win.DropDownPosition.LeftOfExclusionRect
                    point = New Point(exclusionRect.X, exclusionRect.Top)
                Else
                    dropDownPosition = Infragistics.Win.DropDownPosition.RightOfExclusionRect
                    If isOffice2000Style Then
                        point = New Point(exclusionRect.Right, exclusionRect.Top)
                    Else
                        ' When isOffice2000Style is false the popup starts one pixel inside the
                        ' tool's right edge, so the two share a border line.
                        point = New Point(exclusionRect.Right - 1, exclusionRect.Top)
                    End If
                End If
            Else
                ' A horizontal toolbar drops below the tool. For example, an exclusion rectangle
                ' at Y 20 with height 22 has Bottom 42, giving Y 41 when isOffice2000Style is
                ' false and 42 otherwise.
                dropDownPosition = Infragistics.Win.DropDownPosition.BelowExclusionRect
                If alignRight Then
                    If isOffice2000Style Then
                        point = New Point(exclusionRect.Right, exclusionRect.Bottom)
                    Else
                        point = New Point(exclusionRect.Right, exclusionRect.Bottom - 1)
                    End If
                Else
                    If (isOffice2000Style) Then
                        point = New Point(exclusionRect.X, exclusionRect.Bottom)
                    Else
                        point = New Point(exclusionRect.X, exclusionRect.Bottom - 1)
                    End If
                End If
            End If

            If Not isOffice2000Style Then
                ' When isOffice2000Style is false the exclusion rectangle is adjusted for the
                ' chosen side before it is passed on.
                exclusionRect = PopupToolUIElement.GetMenuDropDownExclusionRect(exclusionRect, dropDownPosition)
            End If

            ' The popup will be hidden when moving from one toolbar tool to
            ' another so we don't want to close the drop down if it is already
            ' being handled by a different popup, so store the toolbar 
            ' that is opening the drop down
            '
            Dim toolbar As UltraToolbar = Me.OwningToolbarInternal

            ' A docked toolbar's popup is owned by the manager's dock container; any other toolbar
            ' uses the element's own control.
            If toolbar.ToolbarType = ToolbarType.Docked Then
                ownerControl = Me.ToolbarsManager.DockWithinContainer
            Else
                ownerControl = uie.Control
            End If
        End If

        ' Closing an already open drop-down is turned off, popups close automatically unless the
        ' manager is customizing, and no source control is recorded.
        Me.DropDown(ownerControl, point, exclusionRect, dropDownPosition, delay, False, alignRight, _
            Not Me.ToolbarsManager.Customizing, Nothing)
    End Sub

    Friend Sub DropDown(ByVal owningControl As System.Windows.Forms.Control, _
        ByVal point As Point, _
        ByVal exclusionRect As Rectangle, _
        ByVal dropDownPosition As DropDownPosition, _
        ByVal delay As Boolean, _
        ByVal closeIfAlreadyOpen As Boolean, _
        ByVal alignRight As Boolean, _
        ByVal autocloseDropdown As Boolean, _
             ByVal sourceControl As System.Windows.Forms.Control)

        ' A new agent is created on first use; an existing agent first gets
        ' RefreshDropDownContents so derived tools can update items before reopening.
        If Me.menuAgentValue Is Nothing Then
            Me.menuAgentValue = Me.CreateMenuAgent()
        Else
            Me.RefreshDropDownContents()
        End If

        If Me.menuAgentValue Is Nothing Then
            Return
        End If

        ' The source control, which may be Nothing, is stored before opening so
        ' IPopupItem.SourceControl reports it during this drop-down.
        If TypeOf Me.menuAgentValue Is PopupToolAgentBase Then
            CType(Me.menuAgentValue, PopupToolAgentBase).InternalSetSourceControl(sourceControl)
        End If

        ' Call the menu agent to initiate a new drop down.
        Me.menuAgentValue.DropDown(owningControl, point, exclusionRect, dropDownPosition, delay, closeIfAlreadyOpen, alignRight, autocloseDropdown)

    End Sub

    ''' <summary>
    ''' Empty here; derived tools override it to rebuild contents before an existing agent drops
    ''' down again.
    ''' </summary>
    Protected Friend Overridable Sub RefreshDropDownContents()
    End Sub

    Friend Sub ReattachPopupToolbarOnMerge(ByVal toolbar As UltraToolbar)
        ' Replaces the cached toolbar without calling OnPopupToolbarCreated, and PopupToolbar
        ' keeps it while it stays alive and attached.
        Me.popupToolbarValue = toolbar
    End Sub

    Friend Sub RepositionDropDown(ByVal newLocation As Point, _
        ByVal newExclusionRect As Rectangle)

        ' Nothing to move while closed; this also keeps MenuAgent from creating an agent just to
        ' reposition it.
        If Not Me.IsOpen Then
            Return
        End If

        Me.MenuAgent.RepositionDropDown(newLocation, newExclusionRect)

    End Sub

    ''' <summary>
    ''' Closes every open drop-down linked to this tool: those of the attached parent's instances,
    ''' those of this tool's shared instances, and finally its own.
    ''' </summary>
    Public Sub ClosePopup()
        If Not Me.AttachedParentTool Is Nothing Then
            For Each tool As ToolBase In Me.AttachedParentTool.SharedProps.ToolInstances
                If Not tool Is Nothing Then
                    Dim smt As PopupToolBase = TryCast(tool.UnderlyingTool, PopupToolBase)
                    If smt.IsOpen Then
                        smt.CloseDropDown()
                    End If
                End If
            Next tool
        End If

        ' Each shared instance is cast to PopupToolBase, so every instance must be a popup tool.
        For Each tool As ToolBase In Me.SharedProps.ToolInstances
            Dim smt As PopupToolBase = DirectCast(tool, PopupToolBase)
            If Not smt Is Nothing Then

                If smt.IsOpen Then
                    smt.CloseDropDown()
                End If
            End If
        Next tool

        If IsOpen Then
            Me.CloseDropDown()
        End If
    End Sub

    ''' <summary>
    ''' After the base reset only the arrow style goes back to its default; Checked is not reset
    ''' here.
    ''' </summary>
    Public Overrides Sub Reset()
        MyBase.Reset()

        Me.ResetDropDownArrowStyle()
    End Sub

    Public Sub ShowPopup()
        ' Opens at the current mouse position in screen coordinates.
        Me.ShowPopup(Control.MousePosition)
    End Sub

    ''' <summary>
    ''' Needs a manager, or InvalidOperationException is thrown. Passes an empty exclusion rectangle
    ''' with the popup to the right of it.
    ''' </summary>
    Public Sub ShowPopup(ByVal screenPoint As Point)

        If Me.ToolbarsManager Is Nothing Then
            Throw New InvalidOperationException(SR.GetString("LE_V2_Exception_43"))
        End If

        Me.ToolbarsManager.ShowPopupHelper(Me, screenPoint, Rectangle.Empty, Infragistics.Win.DropDownPosition.RightOfExclusionRect, Nothing, Nothing)
    End Sub

    Public Sub ShowPopup(ByVal screenPoint As Point, ByVal owner As System.Windows.Forms.Control)
        If Me.ToolbarsManager Is Nothing Then
            Throw New InvalidOperationException(SR.GetString("LE_V2_Exception_43"))
        End If

        Me.ToolbarsManager.ShowPopupHelper(Me, screenPoint, Rectangle.Empty, Infragistics.Win.DropDownPosition.RightOfExclusionRect, Nothing, owner)
    End Sub

    Public Sub ShowPopup(ByVal screenPoint As Point, _
        ByVal exclusionRect As Rectangle, _
        ByVal dropdownPosition As Infragistics.Win.DropDownPosition)

        If Me.ToolbarsManager Is Nothing Then
            Throw New InvalidOperationException(SR.GetString("LE_V2_Exception_43"))
        End If

        ' Passes the caller's exclusion rectangle and side unchanged, with no owner control.
        Me.ToolbarsManager.ShowPopupHelper(Me, screenPoint, exclusionRect, dropdownPosition, Nothing, Nothing)
    End Sub

    Public Sub ShowPopup(ByVal screenPoint As Point, _
        ByVal exclusionRect As Rectangle, _
        ByVal dropdownPosition As Infragistics.Win.DropDownPosition, _
        ByVal owner As System.Windows.Forms.Control)

        If Me.ToolbarsManager Is Nothing Then
            Throw New InvalidOperationException(SR.GetString("LE_V2_Exception_43"))
        End If

        Me.ToolbarsManager.ShowPopupHelper(Me, screenPoint, exclusionRect, dropdownPosition, Nothing, owner)
    End Sub

#Region "Events"

#End Region  ' Events

#Region "Virtual Methods"

    ''' <summary>
    ''' Hook called by PopupToolbar each time it builds a new popup toolbar; empty here.
    ''' </summary>
    Protected Overridable Sub OnPopupToolbarCreated()

    End Sub

#End Region  'Virtual Methods

#End Region  'PopupToolBase specific code

#Region "ExtraSharedProps"
    ''' <summary>
    ''' The slot index is the base class's count, the first index past the slots the base uses. For
    ''' example, if the base reports 2, this holder lives in slot 2 and ExtraSharedPropsCount
    ''' reports 3. The holder is created on first read.
    ''' </summary>
    Private ReadOnly Property ExtraSharedProps() As PopupToolExtraSharedProps
        Get
            If Me.GetExtraSharedProps(MyBase.ExtraSharedPropsCount) Is Nothing Then
                Dim newProps As New PopupToolExtraSharedProps(Me)
                Me.SetExtraSharedProps(newProps, MyBase.ExtraSharedPropsCount)
            End If

            Return CType(Me.GetExtraSharedProps(MyBase.ExtraSharedPropsCount), PopupToolExtraSharedProps)
        End Get
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    <Browsable(False)> _
    Protected Overrides ReadOnly Property ExtraSharedPropsCount() As Integer
        Get
            ' Reserves one more slot past the base's, so a derived class that adds its own holder
            ' gets the next index.
            Return MyBase.ExtraSharedPropsCount + 1
        End Get
    End Property
#End Region  'ExtraSharedProps

End Class

End Namespace
