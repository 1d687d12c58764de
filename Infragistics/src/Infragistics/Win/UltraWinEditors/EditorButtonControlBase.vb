Option Strict On

#Region "Using directives"
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Shared
Imports Infragistics.Win
#End Region	' Using directives

Namespace Infragistics.Win.UltraWinEditors

#Region "EditorButtonControlBase class"

	''' <summary>
	''' The EditorButtonControlBase class provides the core functionality of all
    ''' WinControls that contain a single embeddable editor that contains
    ''' <see cref="EditorButtonBase">editor buttons</see>
	''' </summary>
    Public MustInherit Class EditorButtonControlBase
        Inherits UltraControlBase
        Implements IImageListProvider

#Region "Constructor"

		''' <summary>
		''' Initializes a new <see cref="EditorButtonControlBase"/> instance.
		''' </summary>
        Protected Sub New()
            MyBase.New()
        End Sub

#End Region	' Constructor

#Region "Abstract Properties"

        ''' <summary>
        ''' Returns the editor the control interacts with directly.
        ''' </summary>
        Protected MustOverride ReadOnly Property InternalEditor() As EmbeddableEditorButtonBase

        ''' <summary>
        ''' Indicates if the internal editor has been created.
        ''' </summary>
        Protected MustOverride ReadOnly Property HasInternalEditor() As Boolean

        ''' <summary>
        ''' Returns the editor exposed to other owners.
        ''' </summary>
        Protected MustOverride ReadOnly Property ExternalEditor() As EmbeddableEditorButtonBase

        ''' <summary>
        ''' Indicates if the external editor has been created.
        ''' </summary>
        Protected MustOverride ReadOnly Property HasExternalEditor() As Boolean

        ''' <summary>
        ''' Returns the owner of the embeddable editor.
        ''' </summary>
        Protected MustOverride ReadOnly Property EditorOwner() As EmbeddableEditorOwnerBase

#End Region	' Abstract Properties

#Region "IImageListProvider Implementation"

        ''' <summary>
        ''' This is exposed only through the interface. The Appearances collection is created with
        ''' this control as its provider, so images resolve from ImageList.
        ''' </summary>
        Private ReadOnly Property IImageListProviderImageList() As System.Windows.Forms.ImageList Implements IImageListProvider.ImageList
            Get
                Return Me.ImageList
            End Get
        End Property

#End Region

#Region "ButtonsLeft"
        ''' <summary>
        ''' Returns a collection of <see cref="EditorButtonBase"/> instances that appear on the left of the editor.
        ''' </summary>
        <LocalizedDescription("LD_EditorButtonControlBase_P_ButtonsLeft")> _
        <MergableProperty(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property ButtonsLeft() As EditorButtonsCollection
            Get
                Dim internal As EmbeddableEditorButtonBase = Me.InternalEditor

                ' Returns Nothing until the internal editor exists.
                Return If(internal Is Nothing, Nothing, internal.ButtonsLeft)
            End Get
        End Property

		''' <summary>
		''' Returns a value indicating if the 
		''' <see cref="ButtonsLeft"/> collection has any objects in it.
		''' </summary>
		''' <returns>Returns true if the collection has any objects, otherwise false</returns>
		Protected Function ShouldSerializeButtonsLeft() As Boolean
            ' HasInternalEditor is checked first, so the serializer does not go through
            ' InternalEditor when no editor exists. The button list is serialized only when it has
            ' at least one button.
            Return Me.HasInternalEditor AndAlso _
                Me.InternalEditor.ButtonsLeft.Count > 0

		End Function

		''' <summary>
		''' Clears the <see cref="ButtonsLeft"/> collection.
		''' </summary>
		<EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
		Public Sub ResetButtonsLeft()
            ' If no editor exists there is nothing to clear, and no editor is created.
            If (Me.HasInternalEditor) Then
                Me.InternalEditor.ButtonsLeft.Clear()
            End If
		End Sub
#End Region

#Region "ButtonsRight"
        ''' <summary>
        ''' Returns a collection of <see cref="EditorButtonBase"/> instances that appear on the right of the editor.
        ''' </summary>
        <LocalizedDescription("LD_EditorButtonControlBase_P_ButtonsRight")> _
        <MergableProperty(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property ButtonsRight() As EditorButtonsCollection
            Get
                Dim internal As EmbeddableEditorButtonBase = Me.InternalEditor

                ' Returns Nothing until the internal editor exists.
                Return If(internal Is Nothing, Nothing, internal.ButtonsRight)
            End Get
        End Property

		''' <summary>
		''' Returns a value indicating if the 
		''' <see cref="ButtonsRight"/> collection has any objects in it.
		''' </summary>
		''' <returns>Returns true if the collection has any objects, otherwise false</returns>
		Protected Function ShouldSerializeButtonsRight() As Boolean
            ' HasInternalEditor is checked first, so no editor is reached when none exists. The
            ' list is serialized only when it is non-empty.
            Return Me.HasInternalEditor AndAlso _
                Me.InternalEditor.ButtonsRight.Count > 0
		End Function

		''' <summary>
		''' Clears the <see cref="ButtonsRight"/> collection.
		''' </summary>
		<EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
		Public Sub ResetButtonsRight()
            ' If no editor exists there is nothing to clear, and no editor is created.
            If (Me.HasInternalEditor) Then
                Me.InternalEditor.ButtonsRight.Clear()
            End If
		End Sub
#End Region

#Region " ShowInkButton property"

        Private _showInkButton As Infragistics.Win.ShowInkButton = Infragistics.Win.ShowInkButton.Default

        ''' <summary>
        ''' Determines whether to display a pen button on the edit control. The default value is Default.
        ''' </summary>
        <LocalizedCategory("LC_Appearance")> _
        <LocalizedDescription("LD_EditorButtonControlBase_P_ShowInkButton")> _
        <DefaultValue(Infragistics.Win.ShowInkButton.Default)> _
        Public Property ShowInkButton() As Infragistics.Win.ShowInkButton
            Get
                Return Me._showInkButton
            End Get
            Set(ByVal value As Infragistics.Win.ShowInkButton)
                ' An integer cast to the enum can lie outside its defined values, so the value is
                ' rejected before it is stored.
                If Not System.Enum.IsDefined(GetType(Infragistics.Win.ShowInkButton), value) Then
                    Throw New System.ComponentModel.InvalidEnumArgumentException("value", CType(value, Int32), GetType(Infragistics.Win.ShowInkButton))
                End If

                Me._showInkButton = value

                ' Child elements are rebuilt so the pen button appears or disappears. Before the
                ' UI element exists, only the field is stored.
                If Me.ControlUIElement IsNot Nothing Then
                    Me.ControlUIElement.DirtyChildElements()
                End If
            End Set
        End Property

#End Region

#Region " Appearances property"

        Private _appearances As AppearancesCollection = Nothing

        <LocalizedCategory("LC_Appearance")> _
        <LocalizedDescription("LD_EditorButtonControlBase_P_Appearances")> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property Appearances() As AppearancesCollection
            Get
                If Me._appearances Is Nothing Then
                    ' The collection is created on first access and is passed this control as its
                    ' image-list provider. Because button editors read this property when a button
                    ' is added, the collection may exist while empty. For that reason,
                    ' serialization checks Count and not just whether the collection exists.
                    Me._appearances = New AppearancesCollection(DirectCast(Me, IImageListProvider))
                End If
                Return Me._appearances
            End Get
        End Property

        <EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
        Protected Function ShouldSerializeAppearances() As Boolean
            Dim result As Boolean = False
            If Not (Me._appearances Is Nothing) Then
                If Me._appearances.Count > 0 Then
                    result = True
                End If
            End If

            Return result
        End Function

        Public Sub ResetAppearances()
            ' The collection is cleared rather than replaced, so buttons already holding a
            ' reference to it stay linked.
            If (Not Me._appearances Is Nothing) Then
                Me._appearances.Clear()
            End If
        End Sub

#End Region ' Appearances property

#Region "ImageList Property"

        Private _imageList As System.Windows.Forms.ImageList = Nothing

        <LocalizedCategory("LC_Data")> _
        <LocalizedDescription("LD_EditorButtonControlBase_P_ImageList")> _
        Public Property ImageList() As System.Windows.Forms.ImageList
            Get
                Return Me._imageList
            End Get

            Set(ByVal Value As System.Windows.Forms.ImageList)
                ' Only a different instance counts as a change. Setting the same list again
                ' neither repaints nor raises a property change.
                If (Value IsNot Me._imageList) Then
                    Me._imageList = Value
                    Me.ControlUIElement.DirtyChildElements(Me.IsHandleCreated)

                    NotifyPropChange(PropertyID.ImageList)
                End If
            End Set
        End Property

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Sub ResetImageList()
            Me._imageList = Nothing
            Me.ControlUIElement.DirtyChildElements()
        End Sub

        Protected Function ShouldSerializeImageList() As Boolean
            Return (Not Me._imageList Is Nothing)
        End Function

#End Region ' ImageList Property

#Region "ImageTransparentColor Property"

        Private transparentColor As Color = Color.Transparent

        ''' <summary>
        ''' The color used as transparent color for the images in the button
        ''' </summary>
        <LocalizedCategory("LC_Appearance")> _
        <LocalizedDescription("LD_EditorButtonControlBase_P_ImageTransparentColor")> _
        Public Property ImageTransparentColor() As System.Drawing.Color
            Get
                Return Me.transparentColor
            End Get

            Set(ByVal Value As System.Drawing.Color)
                ' Color equality also compares the name, so a color with the same ARGB as
                ' Color.Transparent still counts as a change.
                If Value <> Me.transparentColor Then
                    Me.transparentColor = Value
                    Me.ControlUIElement.DirtyChildElements(Me.IsHandleCreated)

                    NotifyPropChange(PropertyID.ImageTransparentColor)
                End If
            End Set
        End Property

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Sub ResetImageTransparentColor()
            Me.transparentColor = Color.Transparent
            Me.ControlUIElement.DirtyChildElements()
        End Sub

        Protected Function ShouldSerializeImageTransparentColor() As Boolean
            ' Any value other than Color.Transparent, including an unnamed color with the same
            ' ARGB, is written out.
            Return (Me.transparentColor <> Color.Transparent)
        End Function

#End Region ' ImageTransparentColor Property

#Region "Event Handlers"

#Region "Editor Button related"
        ''' <summary>
        ''' These forwarders drop the editor as sender. The On* methods re-raise with the control as
        ''' sender.
        ''' </summary>
        Private Sub internalOnInitializeCheckState(ByVal sender As Object, ByVal e As InitializeCheckStateEventArgs)
            Me.OnInitializeEditorButtonCheckState(e)
        End Sub

        Private Sub internalOnEditorButtonClick(ByVal sender As Object, ByVal e As EditorButtonEventArgs)
            Me.OnEditorButtonClick(e)
        End Sub

        Private Sub internalOnEditorButtonDropDown(ByVal sender As Object, ByVal e As BeforeEditorButtonDropDownEventArgs)
            Me.OnBeforeEditorButtonDropDown(e)
        End Sub

        Private Sub internalOnEditorButtonAfterCloseUp(ByVal sender As Object, ByVal e As EditorButtonEventArgs)
            Me.OnAfterEditorButtonCloseUp(e)
        End Sub

        Private Sub internalOnEditorButtonSpinClick(ByVal sender As Object, ByVal e As SpinButtonClickEventArgs)
            Me.OnEditorSpinButtonClick(e)
        End Sub

        Private Sub internalBeforeCheckStateChanged(ByVal sender As Object, ByVal e As BeforeCheckStateChangedEventArgs)
            Me.OnBeforeEditorButtonCheckStateChanged(e)
        End Sub

        Private Sub internalAfterCheckStateChanged(ByVal sender As Object, ByVal e As EditorButtonEventArgs)
            Me.OnAfterEditorButtonCheckStateChanged(e)
        End Sub
#End Region ' Editor Button related

        Private Sub OnEditorDisposed(ByVal editor As Infragistics.Shared.SubObjectBase)
            ' This mirrors the subscriptions made in OnEditorCreated. Keep both lists in step so a
            ' disposed editor holds no delegate that points back to this control.
            Dim embeddableButton As EmbeddableEditorButtonBase = TryCast(editor, EmbeddableEditorButtonBase)
            If Not embeddableButton Is Nothing Then
                RemoveHandler embeddableButton.AfterEditorButtonCloseUp, AddressOf Me.internalOnEditorButtonAfterCloseUp
                RemoveHandler embeddableButton.BeforeEditorButtonDropDown, AddressOf Me.internalOnEditorButtonDropDown
                RemoveHandler embeddableButton.EditorButtonClick, AddressOf Me.internalOnEditorButtonClick
                RemoveHandler embeddableButton.EditorSpinButtonClick, AddressOf Me.internalOnEditorButtonSpinClick
                RemoveHandler embeddableButton.InitializeEditorButtonCheckState, AddressOf Me.internalOnInitializeCheckState
                RemoveHandler embeddableButton.BeforeEditorButtonCheckStateChanged, AddressOf Me.internalBeforeCheckStateChanged
                RemoveHandler embeddableButton.AfterEditorButtonCheckStateChanged, AddressOf Me.internalAfterCheckStateChanged

                RemoveHandler embeddableButton.AfterEnterEditMode, AddressOf Me.OnAfterEditorEnterEditMode
                RemoveHandler embeddableButton.AfterExitEditMode, AddressOf Me.OnAfterEditorExitEditMode
            End If

            RemoveHandler editor.SubObjectDisposed, AddressOf Me.OnEditorDisposed
            RemoveHandler editor.SubObjectPropChanged, AddressOf Me.OnEditorPropertyChanged

            RemoveHandler embeddableButton.EditorButtonAdded, AddressOf Me.internalOnEditorButtonAdded
        End Sub

        Private Sub internalOnEditorButtonAdded(ByVal sender As Object, ByVal e As EditorButtonEventArgs)
            ' Every added button shares the control's single Appearances collection by reference.
            ' Its images therefore resolve through this control's ImageList via
            ' IImageListProvider.
            e.Button.Appearances = Me.Appearances
        End Sub

        ''' <summary>
        ''' Called when a new editor has been created. Overrides should call the base implementation after 
        ''' doing desired processing.
        ''' </summary>
        ''' <param name="editor">Editor instance. Will never be null.</param>
        ''' <param name="controlEditor">Whether the editor is the editor the control interacts with directly
        ''' (the editor that is the ControlEditor).</param>
        Protected Overridable Sub OnEditorCreated(ByVal editor As EmbeddableEditorBase, ByVal controlEditor As Boolean)
            ' Button events are forwarded for every button editor, so buttons of the external
            ' editor also raise this control's events. Property-change and edit-mode handlers are
            ' attached only for the control editor, so only its changes repaint the control or
            ' notify accessibility clients. Any handler added here must also be removed in
            ' OnEditorDisposed.
            Dim embeddableButton As EmbeddableEditorButtonBase = TryCast(editor, EmbeddableEditorButtonBase)
            If Not embeddableButton Is Nothing Then
                AddHandler embeddableButton.AfterEditorButtonCloseUp, AddressOf Me.internalOnEditorButtonAfterCloseUp
                AddHandler embeddableButton.BeforeEditorButtonDropDown, AddressOf Me.internalOnEditorButtonDropDown
                AddHandler embeddableButton.EditorButtonClick, AddressOf Me.internalOnEditorButtonClick
                AddHandler embeddableButton.EditorSpinButtonClick, AddressOf Me.internalOnEditorButtonSpinClick
                AddHandler embeddableButton.InitializeEditorButtonCheckState, AddressOf Me.internalOnInitializeCheckState
                AddHandler embeddableButton.BeforeEditorButtonCheckStateChanged, AddressOf Me.internalBeforeCheckStateChanged
                AddHandler embeddableButton.AfterEditorButtonCheckStateChanged, AddressOf Me.internalAfterCheckStateChanged
                AddHandler embeddableButton.SubObjectDisposed, AddressOf Me.OnEditorDisposed
                If controlEditor Then
                    AddHandler embeddableButton.SubObjectPropChanged, AddressOf Me.OnEditorPropertyChanged
                End If

                If controlEditor Then
                    AddHandler embeddableButton.AfterEnterEditMode, AddressOf Me.OnAfterEditorEnterEditMode
                    AddHandler embeddableButton.AfterExitEditMode, AddressOf Me.OnAfterEditorExitEditMode
                End If

                AddHandler embeddableButton.EditorButtonAdded, AddressOf Me.internalOnEditorButtonAdded
            End If
        End Sub

        Private Sub OnAfterEditorEnterEditMode(ByVal sender As Object, ByVal e As EventArgs)
            ' Entering or leaving edit mode can change the accessible children, so clients are
            ' told with -1 to re-read the control itself. No notification is sent before a window
            ' handle exists.
            If (Me.IsHandleCreated) Then
                Me.AccessibilityNotifyClients(System.Windows.Forms.AccessibleEvents.Reorder, -1)
            End If
        End Sub

        Private Sub OnAfterEditorExitEditMode(ByVal sender As Object, ByVal e As EventArgs)
            If (Me.IsHandleCreated) Then
                Me.AccessibilityNotifyClients(System.Windows.Forms.AccessibleEvents.Reorder, -1)
            End If
        End Sub

        Protected Overridable Sub OnEditorPropertyChanged(ByVal propChangeInfo As PropChangeInfo)

            ' FindTrigger(Nothing) walks to the root of the change chain. Any root change that is
            ' an editor-button property repaints the control's child elements.
            Dim topLevelPropChange As PropChangeInfo = propChangeInfo.FindTrigger(Nothing)

            If TypeOf topLevelPropChange.PropId Is EditorButtonPropertyId Then
                If Not Me.ControlUIElement Is Nothing Then
                    Me.ControlUIElement.DirtyChildElements()
                End If
            End If

            ' Only the immediate trigger is checked. A change that comes directly from the left or
            ' right button collection is raised again as this control's own ButtonsLeft or
            ' ButtonsRight change, carrying the original chain along. This handler is attached
            ' only for the control editor, so InternalEditor is expected to exist here.
            Dim pc As PropChangeInfo = propChangeInfo.Trigger
            If Not pc Is Nothing Then
                If pc.Source Is Me.InternalEditor.ButtonsLeft Then
                    Me.NotifyPropChange(EditorButtonPropertyId.ButtonsLeft, pc)
                ElseIf pc.Source Is Me.InternalEditor.ButtonsRight Then
                    Me.NotifyPropChange(EditorButtonPropertyId.ButtonsRight, pc)
                End If
            End If
        End Sub
#End Region	' Event Handlers

#Region "EditorButtonBase functionality"

        ''' <summary>
        ''' Closes any editor buttons that are currently dropped down.
        ''' </summary>
        Public Sub CloseEditorButtonDropDowns()
            ' Has* checks are used throughout, so closing drop-downs never creates an editor or a
            ' button collection. Both the internal and the external editor are covered.
            If (Me.HasInternalEditor) Then
                If (Me.InternalEditor.HasButtonsLeft) Then
                    CloseDropDownHelper(Me.InternalEditor.ButtonsLeft)
                End If

                If (Me.InternalEditor.HasButtonsRight) Then
                    CloseDropDownHelper(Me.InternalEditor.ButtonsRight)
                End If
            End If

            If (Me.HasExternalEditor) Then
                If (Me.ExternalEditor.HasButtonsLeft) Then
                    CloseDropDownHelper(Me.ExternalEditor.ButtonsLeft)
                End If

                If (Me.ExternalEditor.HasButtonsRight) Then
                    CloseDropDownHelper(Me.ExternalEditor.ButtonsRight)
                End If
            End If
        End Sub

        Private Sub CloseDropDownHelper(ByVal buttons As EditorButtonsCollection)
            Dim btn As DropDownEditorButtonBase
            ' Only drop-down buttons that are currently open are closed. Other button kinds are
            ' skipped.
            For Each b As EditorButtonBase In buttons
                btn = TryCast(b, DropDownEditorButtonBase)

                If btn IsNot Nothing AndAlso _
                    btn.IsDroppedDown Then
                    btn.CloseUp()
                End If
            Next
        End Sub

#End Region

#Region "CreateAccessibilityInstance"

        Protected Overrides Function CreateAccessibilityInstance() As System.Windows.Forms.AccessibleObject
            Return New EditorButtonControlAccessibleObject(Me)
        End Function

        Friend Sub InternalOnEditorAccessibleEventOccurred(ByVal eventId As System.Windows.Forms.AccessibleEvents)
            Me.OnEditorAccessibleEventOccurred(eventId)
        End Sub

        Protected Overridable Sub OnEditorAccessibleEventOccurred(ByVal eventId As System.Windows.Forms.AccessibleEvents)
            ' Notifications are dropped while the control has no window handle.
            If Not Me.IsHandleCreated Then
                Return
            End If

            Dim isWithMask As Boolean = TypeOf Me.InternalEditor Is EditorWithMask
            Select Case eventId
                Case System.Windows.Forms.AccessibleEvents.Reorder _
                   , System.Windows.Forms.AccessibleEvents.ValueChange
                    Me.AccessibilityNotifyClients(eventId, -1)
                    Exit Select
                Case System.Windows.Forms.AccessibleEvents.Selection
                    ' These child ids line up with GetChild: 1 is the selected object and 2 the
                    ' focused object that a masked editor adds, and 0 is the editor's own child.
                    ' Windows Forms adds one before raising the event, so -1 reports the control
                    ' itself.
                    Me.AccessibilityNotifyClients(eventId, If(isWithMask, 1, 0))
                    Exit Select
                Case System.Windows.Forms.AccessibleEvents.Focus
                    Me.AccessibilityNotifyClients(eventId, If(isWithMask, 2, 0))
                    Exit Select
            End Select

        End Sub

        Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
            MyBase.OnGotFocus(e)
        End Sub

#End Region	' CreateAccessibilityInstance

#Region "Events"

        ''' <summary>
        ''' Each event is stored in the control's Events list under its own shared key, so keys must
        ''' not be reused between events.
        ''' </summary>
        Private Shared EVENT_EDITORBUTTONCLICK As Object = New Object()

		''' <summary>
		''' Occurs after an editor button has been clicked.
		''' </summary>
		''' <remarks>
		''' <p class="body">This event is invoked after a user has clicked 
		''' one of the editor control's buttons.</p>
		''' </remarks>
        <LocalizedDescription("LD_EditorButtonControlBase_E_EditorButtonClick")> _
        <LocalizedCategory("LC_Action")> _
        Public Custom Event EditorButtonClick As EditorButtonEventHandler
            AddHandler(ByVal value As EditorButtonEventHandler)
                Me.Events.AddHandler(EVENT_EDITORBUTTONCLICK, value)
            End AddHandler
            RemoveHandler(ByVal value As EditorButtonEventHandler)
                Me.Events.RemoveHandler(EVENT_EDITORBUTTONCLICK, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As EditorButtonEventArgs)
                ' The RaiseEvent accessors pass the given sender straight through. The On* methods
                ' below always pass Me, so handlers see the control and not the editor.
                Dim handler As EditorButtonEventHandler = CType(Me.Events(EVENT_EDITORBUTTONCLICK), EditorButtonEventHandler)
                If handler IsNot Nothing Then handler.Invoke(sender, e)
            End RaiseEvent
        End Event

        Private Shared EVENT_EDITORSPINBUTTONCLICK As Object = New Object()

		''' <summary>
		''' Occurs after a spin button of the editor has been clicked.
		''' </summary>
        <LocalizedCategory("LC_Action")> _
        <LocalizedDescription("LD_EditorButtonControlBase_E_EditorSpinButtonClick")> _
        Public Custom Event EditorSpinButtonClick As SpinButtonClickEventHandler
            AddHandler(ByVal value As SpinButtonClickEventHandler)
                Me.Events.AddHandler(EVENT_EDITORSPINBUTTONCLICK, value)
            End AddHandler
            RemoveHandler(ByVal value As SpinButtonClickEventHandler)
                Me.Events.RemoveHandler(EVENT_EDITORSPINBUTTONCLICK, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As SpinButtonClickEventArgs)
                Dim handler As SpinButtonClickEventHandler = CType(Me.Events(EVENT_EDITORSPINBUTTONCLICK), SpinButtonClickEventHandler)
                If handler IsNot Nothing Then handler.Invoke(sender, e)
            End RaiseEvent
        End Event

        Private Shared EVENT_AFTEREDITORBUTTONCLOSEUP As Object = New Object()

		''' <summary>
		''' Occurs after a dropdown button has been closed up.
		''' </summary>
		''' <remarks>
		''' <p class="body">This event occurs when the dropdown button within the editor is closed. 
		''' The user can click on the dropdown button to close it, can make a selection from the 
		''' dropdown editor, or closes the dropdown editor in any other way. The dropdown button's 
		''' closeup can also be forced by calling the <see cref="DropDownEditorButtonBase.CloseUp"/> method.</p>
		''' </remarks>
        <LocalizedCategory("LC_Action")> _
        <LocalizedDescription("LD_EditorButtonControlBase_E_AfterEditorButtonCloseUp")> _
        Public Custom Event AfterEditorButtonCloseUp As EditorButtonEventHandler
            AddHandler(ByVal value As EditorButtonEventHandler)
                Me.Events.AddHandler(EVENT_AFTEREDITORBUTTONCLOSEUP, value)
            End AddHandler
            RemoveHandler(ByVal value As EditorButtonEventHandler)
                Me.Events.RemoveHandler(EVENT_AFTEREDITORBUTTONCLOSEUP, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As EditorButtonEventArgs)
                Dim handler As EditorButtonEventHandler = CType(Me.Events(EVENT_AFTEREDITORBUTTONCLOSEUP), EditorButtonEventHandler)
                If handler IsNot Nothing Then handler.Invoke(sender, e)
            End RaiseEvent
        End Event

        Private Shared EVENT_BEFOREEDITORBUTTONDROPDOWN As Object = New Object()

		''' <summary>
		''' Occurs before a dropdown button is about to be dropped down.
		''' </summary>
		''' <remarks>
		''' <p class="body">This event occurs before the dropdown button within the 
		''' editor is about to show its child dropdown/popup control. 
		''' This event can be cancelled to prevent the dropdown from being 
		''' shown.
		''' </p>
		''' </remarks>
        <LocalizedCategory("LC_Action")> _
        <LocalizedDescription("LD_EditorButtonControlBase_E_BeforeEditorButtonDropDown")> _
        Public Custom Event BeforeEditorButtonDropDown As BeforeEditorButtonDropDownEventHandler
            AddHandler(ByVal value As BeforeEditorButtonDropDownEventHandler)
                Me.Events.AddHandler(EVENT_BEFOREEDITORBUTTONDROPDOWN, value)
            End AddHandler
            RemoveHandler(ByVal value As BeforeEditorButtonDropDownEventHandler)
                Me.Events.RemoveHandler(EVENT_BEFOREEDITORBUTTONDROPDOWN, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As BeforeEditorButtonDropDownEventArgs)
                Dim handler As BeforeEditorButtonDropDownEventHandler = CType(Me.Events(EVENT_BEFOREEDITORBUTTONDROPDOWN), BeforeEditorButtonDropDownEventHandler)
                If handler IsNot Nothing Then handler.Invoke(sender, e)
            End RaiseEvent
        End Event

        Private Shared EVENT_INITIALIZEEDITORBUTTONCHECKSTATE As Object = New Object()

		''' <summary>
		''' Occurs when a button's check state has to be initialized.
		''' </summary>
		''' <remarks>
		''' <p class="body">This event can be used to send the correct check state 
		''' back to the button to display.</p>
		''' </remarks>
        <LocalizedDescription("LD_EditorButtonControlBase_E_InitializeEditorButtonCheckState")> _
        <LocalizedCategory("LC_Action")> _
        Public Custom Event InitializeEditorButtonCheckState As InitializeCheckStateEventHandler
            AddHandler(ByVal value As InitializeCheckStateEventHandler)
                Me.Events.AddHandler(EVENT_INITIALIZEEDITORBUTTONCHECKSTATE, value)
            End AddHandler
            RemoveHandler(ByVal value As InitializeCheckStateEventHandler)
                Me.Events.RemoveHandler(EVENT_INITIALIZEEDITORBUTTONCHECKSTATE, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As InitializeCheckStateEventArgs)
                Dim handler As InitializeCheckStateEventHandler = CType(Me.Events(EVENT_INITIALIZEEDITORBUTTONCHECKSTATE), InitializeCheckStateEventHandler)
                If handler IsNot Nothing Then handler.Invoke(sender, e)
            End RaiseEvent
        End Event

        Private Shared EVENT_BEFORECHECKSTATECHANGED As Object = New Object()

		''' <summary>
		''' Occurs before a button's check state is changed by the user.
		''' </summary>
		''' <remarks>
		''' <p class="body">This event occurs when an editor button is about to be checked or unchecked. The user
		''' can use this event to disallow the button from changing its check state or perform other actions before
		''' the check state changes.</p> 
		''' </remarks>
        <LocalizedCategory("LC_Action")> _
        <LocalizedDescription("LD_EditorButtonControlBase_E_BeforeEditorButtonCheckStateChanged")> _
        Public Custom Event BeforeEditorButtonCheckStateChanged As BeforeCheckStateChangedEventHandler
            AddHandler(ByVal value As BeforeCheckStateChangedEventHandler)
                Me.Events.AddHandler(EVENT_BEFORECHECKSTATECHANGED, value)
            End AddHandler
            RemoveHandler(ByVal value As BeforeCheckStateChangedEventHandler)
                Me.Events.RemoveHandler(EVENT_BEFORECHECKSTATECHANGED, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As BeforeCheckStateChangedEventArgs)
                Dim handler As BeforeCheckStateChangedEventHandler = CType(Me.Events(EVENT_BEFORECHECKSTATECHANGED), BeforeCheckStateChangedEventHandler)
                If handler IsNot Nothing Then handler.Invoke(sender, e)
            End RaiseEvent
        End Event

        Private Shared EVENT_AFTERCHECKSTATECHANGED As Object = New Object()

		''' <summary>
		''' Occurs after a buttons check state changes.
		''' </summary>
		''' <remarks>
		''' <p class="body">This event occurs when the editor control's button's check state
		''' has changed.</p>
		''' </remarks>
		<LocalizedCategory("LC_Action")> _
		<LocalizedDescription("LD_EditorButtonControlBase_E_AfterEditorButtonCheckStateChanged")> _
        Public Custom Event AfterEditorButtonCheckStateChanged As EditorButtonEventHandler
            AddHandler(ByVal value As EditorButtonEventHandler)
                Me.Events.AddHandler(EVENT_AFTERCHECKSTATECHANGED, value)
            End AddHandler
            RemoveHandler(ByVal value As EditorButtonEventHandler)
                Me.Events.RemoveHandler(EVENT_AFTERCHECKSTATECHANGED, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As EditorButtonEventArgs)
                Dim handler As EditorButtonEventHandler = CType(Me.Events(EVENT_AFTERCHECKSTATECHANGED), EditorButtonEventHandler)
                If handler IsNot Nothing Then handler.Invoke(sender, e)
            End RaiseEvent
        End Event

		''' <summary>
		''' Raises the <see cref="BeforeEditorButtonCheckStateChanged"/> event.
		''' </summary>
		''' <param name="e">An EventArgs containing the event data.</param>
        Protected Overridable Sub OnBeforeEditorButtonCheckStateChanged(ByVal e As BeforeCheckStateChangedEventArgs)
            ' Handlers receive the same args instance the editor created, so any change they make,
            ' such as cancelling, is seen by the editor after this returns.
            Dim handler As BeforeCheckStateChangedEventHandler = CType(Me.Events(EVENT_BEFORECHECKSTATECHANGED), BeforeCheckStateChangedEventHandler)
            If Nothing IsNot handler Then

                handler.Invoke(Me, e)
            End If
        End Sub

		''' <summary>
		''' Raises the <see cref="AfterEditorButtonCheckStateChanged"/> event.
		''' </summary>
		''' <param name="e">An EventArgs containing the event data.</param>
		Protected Overridable Sub OnAfterEditorButtonCheckStateChanged(ByVal e As EditorButtonEventArgs)
			Dim handler As EditorButtonEventHandler = CType(Me.Events(EVENT_AFTERCHECKSTATECHANGED), EditorButtonEventHandler)
			If Not handler Is Nothing Then

				handler.Invoke(Me, e)
			End If
		End Sub

		''' <summary>
		''' Raises the <see cref="EditorButtonClick"/> event.
		''' </summary>
		''' <param name="e">An EventArgs containing the event data.</param>
        Protected Overridable Sub OnEditorButtonClick(ByVal e As EditorButtonEventArgs)
            Dim handler As EditorButtonEventHandler = CType(Me.Events(EVENT_EDITORBUTTONCLICK), EditorButtonEventHandler)
            If Not handler Is Nothing Then

                handler.Invoke(Me, e)
            End If
        End Sub


		''' <summary>
		''' Raises the <see cref="InitializeEditorButtonCheckState"/> event.
		''' </summary>
		''' <param name="e">An EventArgs containing the event data.</param>
        Protected Overridable Sub OnInitializeEditorButtonCheckState(ByVal e As InitializeCheckStateEventArgs)
            Dim handler As InitializeCheckStateEventHandler = _
                CType(Me.Events(EVENT_INITIALIZEEDITORBUTTONCHECKSTATE), InitializeCheckStateEventHandler)

            If Not handler Is Nothing Then

                handler.Invoke(Me, e)
            End If
        End Sub

		''' <summary>
		''' Raises the <see cref="EditorSpinButtonClick"/> event.
		''' </summary>
		''' <param name="e">An EventArgs containing the event data.</param>
        Protected Overridable Sub OnEditorSpinButtonClick(ByVal e As SpinButtonClickEventArgs)
            Dim handler As SpinButtonClickEventHandler = _
                CType(Me.Events(EVENT_EDITORSPINBUTTONCLICK), SpinButtonClickEventHandler)
            If Not handler Is Nothing Then

                handler.Invoke(Me, e)
            End If
        End Sub


		''' <summary>
		''' Raises the <see cref="BeforeEditorButtonDropDown"/> event.
		''' </summary>
		''' <param name="e">An EventArgs containing the event data.</param>
        Protected Overridable Sub OnBeforeEditorButtonDropDown(ByVal e As BeforeEditorButtonDropDownEventArgs)
            ' The event can be cancelled through the args, which stops the drop-down from being
            ' shown.
            Dim handler As BeforeEditorButtonDropDownEventHandler = _
                CType(Me.Events(EVENT_BEFOREEDITORBUTTONDROPDOWN), BeforeEditorButtonDropDownEventHandler)
            If Not handler Is Nothing Then

                handler.Invoke(Me, e)
            End If
        End Sub

		''' <summary>
		''' Raises the <see cref="AfterEditorButtonCloseUp"/> event.
		''' </summary>
		''' <param name="e">An EventArgs containing the event data.</param>
        Protected Overridable Sub OnAfterEditorButtonCloseUp(ByVal e As EditorButtonEventArgs)
            Dim handler As EditorButtonEventHandler = _
                CType(Me.Events(EVENT_AFTEREDITORBUTTONCLOSEUP), EditorButtonEventHandler)
            If Not handler Is Nothing Then

                handler.Invoke(Me, e)
            End If
        End Sub

#End Region	' Events

#Region "DataFilter"

        ''' <summary>
        ''' Gets or sets the data filter used by the editors of the control.
        ''' </summary>
        <DefaultValue(CType(Nothing, String))> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property DataFilter() As IEditorDataFilter
            Get
                Dim filter As IEditorDataFilter = Me.InternalEditor.DataFilter
                Return filter
            End Get
            Set(ByVal value As IEditorDataFilter)
                ' The same filter goes to both editors so values convert alike wherever the editor
                ' is used. The getter reads only the internal editor. Both editors are used
                ' directly here, so they must be available.
                Me.InternalEditor.DataFilter = value
                Me.ExternalEditor.DataFilter = value
            End Set
        End Property

#End Region	' DataFilter

#Region "EditorButtonControlAccessibleObject class"

        Protected Class EditorButtonControlAccessibleObject
            Inherits UltraControlBase.UltraControlAccessibleObject

            Private _editor As System.Windows.Forms.AccessibleObject = Nothing

            Public Sub New(ByVal ownerControl As EditorButtonControlBase)
                MyBase.New(DirectCast(ownerControl, UltraControlBase))
            End Sub

            ' Provides access to the editor of the owner control.
            Private ReadOnly Property Editor() As EmbeddableEditorBase
                Get
                    Return DirectCast(Me.Owner, EditorButtonControlBase).InternalEditor
                End Get
            End Property

            ' Overrode the Name and Role of the accessible object to return those of the child's.
            '
            ' --------------------------------------------------------------------------------
            Public Overrides Property Name() As String
                Get
                    ' When the base has no name, the name of the editor's child is used, so screen
                    ' readers announce the editor.
                    Dim ret As String = MyBase.Name
                    If ret Is Nothing AndAlso Me.GetChildCount() > 0 Then
                        ret = Me.GetChild(0).Name
                    End If
                    Return ret
                End Get
                Set(ByVal Value As String)
                    MyBase.Name = Value
                End Set
            End Property

            Public Overrides ReadOnly Property Role() As System.Windows.Forms.AccessibleRole
                Get
                    ' An explicit AccessibleRole set on the control wins. Otherwise the editor
                    ' child's role is used, and the base role applies only when there are no
                    ' children.
                    If Me.Owner.AccessibleRole <> System.Windows.Forms.AccessibleRole.Default Then
                        Return Me.Owner.AccessibleRole
                    End If

                    If Me.GetChildCount() > 0 Then
                        Return Me.GetChild(0).Role
                    End If

                    Return MyBase.Role
                End Get
            End Property

            ''' <summary>
            ''' Index 0 is always the editor's own accessible object, built once and cached. For an
            ''' EditorWithMask, index 1 is the selected object and index 2 the focused one, but
            ''' index 2 exists only while the owner control has focus. The remaining indexes shift
            ''' down onto the base children. For example, a focused masked control with 3 base
            ''' children has 6 children, and index 4 maps to base index 1. This mapping must stay in
            ''' step with GetChildCount.
            ''' </summary>
            Public Overrides Function GetChild(ByVal index As Integer) As System.Windows.Forms.AccessibleObject
                If index = 0 Then
                    If _editor Is Nothing Then
                        _editor = Me.Editor.CreateAccessibilityInstance(Me, DirectCast(Me.Owner, EditorButtonControlBase).EditorOwner, Me.Owner)
                    End If
                    Return _editor
                End If

                index -= 1

                Dim isWithMask As Boolean = TypeOf Me.Editor Is EditorWithMask
                If isWithMask Then
                    If index = 0 Then
                        Return Me.GetSelected()
                    End If
                    index -= 1

                    If Me.Owner.Focused Then
                        If index = 0 Then
                            Return Me.GetFocused()
                        End If
                        index -= 1
                    End If
                End If

                Return MyBase.GetChild(index)
            End Function

            Public Overrides Function GetChildCount() As Integer
                ' Counts the editor child, plus one for the selected object and one more for the
                ' focused object when the editor is an EditorWithMask and the control is focused,
                ' plus the base children. This must match the index mapping in GetChild.
                Dim cnt As Integer = 1

                Dim wme As EmbeddableEditorBase = Me.Editor
                Dim isWithMask As Boolean = TypeOf Me.Editor Is EditorWithMask

                If isWithMask Then
                    cnt += 1
                    If Me.Owner.Focused Then
                        cnt += 1
                    End If
                End If

                cnt += MyBase.GetChildCount()

                Return cnt
            End Function

            Public Overrides Property Value() As String
                Get
                    If Me.GetChildCount() > 0 Then
                        Return Me.GetChild(0).Value
                    Else
                        Return MyBase.Value
                    End If
                End Get
                Set(ByVal Value As String)
                    ' The value is written to both the editor's child and the base object.
                    If Me.GetChildCount() > 0 Then
                        Me.GetChild(0).Value = Value
                    End If

                    MyBase.Value = Value
                End Set
            End Property

            ' Override the GetFocused and GetSelected. The super class implementations of these 
            ' just returns Me.
            '
            Public Overrides Function GetFocused() As System.Windows.Forms.AccessibleObject
                ' While the control is focused, focus is reported from inside the editor's
                ' accessible object instead of on the control itself.
                If Me.Owner.Focused Then
                    Return Me.GetChild(0).GetFocused()
                End If
                Return MyBase.GetFocused()
            End Function

            Public Overrides Function GetSelected() As System.Windows.Forms.AccessibleObject
                Return Me.GetChild(0).GetSelected()
            End Function
        End Class

#End Region 'EditorButtonControlAccessibleObject class

#Region "EditorButtonOwnerInfo class"

		''' <summary>
		''' Derived from <see cref="EmbeddableEditorOwnerBase"/>, this class provides
        ''' the base owner functionality for embeddable editors within a WinControl 
        ''' based on <see cref="EditorButtonControlBase"/>.
		''' </summary>
		''' <seealso cref="Infragistics.Win.EmbeddableEditorOwnerBase"/>
        Public MustInherit Class EditorButtonOwnerInfo
            Inherits EmbeddableEditorOwnerBase
#Region "Private Vars"

            Private control As EditorButtonControlBase

#End Region ' Private Vars

#Region "Constructor"

			''' <summary>
			''' Initializes a new <see cref="EditorButtonOwnerInfo"/> instance.
			''' </summary>
            ''' <param name="control">The control to use for this instance.</param>
            Protected Sub New(ByVal control As EditorButtonControlBase)
                Me.control = control
            End Sub

#End Region	' Constructor

#Region "AccessibilityNotifyClients"

			''' <summary>
			''' Raises an accessibility event.
			''' </summary>
			''' <param name="ownerContext">The control as an UltraControlBase.</param>
			''' <param name="eventId">An AccessibleEvents enumeration containing the event data.</param>
            Public Overrides Sub AccessibilityNotifyClients(ByVal ownerContext As Object, ByVal eventId As System.Windows.Forms.AccessibleEvents)
                ' Editor accessibility events go to the control, which maps them to child ids and
                ' ignores them before a window handle exists.
                Me.control.OnEditorAccessibleEventOccurred(eventId)
            End Sub

#End Region	' AccessibilityNotifyClients

#Region "GetShowInkButton"

			''' <summary>
			''' Returns the ShowInkButton value to be applied to the embeddable editor.
			''' </summary>
			''' <param name="ownerContext">The control as an UltraControlBase</param>
			''' <returns>The ShowInkButton value</returns>
            Public Overrides Function GetShowInkButton(ByVal ownerContext As Object) As Infragistics.Win.ShowInkButton
                ' An explicit value on the control wins. Default defers to the base owner
                ' behaviour.
                If Me.control.ShowInkButton <> Infragistics.Win.ShowInkButton.Default Then
                    Return Me.control.ShowInkButton
                End If

                Return MyBase.GetShowInkButton(ownerContext)
            End Function

#End Region	' GetShowInkButton

#Region "GetEditor"

			''' <summary>
			''' Returns the embeddable editor.
			''' </summary>
			''' <param name="ownerContext">The control as an UltraControlBase</param>
			''' <returns>The embeddable editor</returns>
            Public Overrides Function GetEditor(ByVal ownerContext As Object) As EmbeddableEditorBase
                ' Always the internal editor, whatever ownerContext is passed.
                Return control.InternalEditor
            End Function

#End Region	' GetEditor

#Region "GetEditorElement"
            ' Returns the actual editor element that the editor object uses.
            '
            Public Overrides Function GetEditorElement(ByVal ownerContext As Object) As EmbeddableUIElementBase
                ' Returns Nothing before the main UI element exists. Otherwise it returns the
                ' first descendant that is an EmbeddableUIElementBase.
                Dim element As UIElement = DirectCast(Me.control, IUltraControlElement).MainUIElement

                If element Is Nothing Then
                    Return Nothing
                End If

                Return TryCast(element.GetDescendant(GetType(EmbeddableUIElementBase)), EmbeddableUIElementBase)
            End Function

#End Region	' GetEditorElement

#Region "DesignMode"

			''' <summary>
			''' Indicates if the control is in design mode.
			''' </summary>
			''' <returns>True if control is in design mode.</returns>
            Public Overrides ReadOnly Property DesignMode() As Boolean
                Get
                    Return control.DesignMode
                End Get
            End Property

#End Region	' DesignMode

#Region "GetControl"

			''' <summary>
			''' Returns the UltraControlBase derived control that owns the editor.
			''' </summary>
            ''' <param name="ownerContext">The UltraControlBase that owns the editor.</param>
            ''' <returns>An UltraControlBase derived control</returns>
            Public Overrides Function GetControl(ByVal ownerContext As Object) As System.Windows.Forms.Control
                Return Me.control
            End Function

#End Region	' GetControl

#Region "IsEnabled"

			''' <summary>
			''' Indicates if the owner of the editor is enabled.
			''' </summary>
			''' <returns>True if the owner is enabled.</returns>
            Public Overrides Function IsEnabled(ByVal ownerContext As Object) As Boolean
                Return (Me.control.Enabled)
            End Function

#End Region	' IsEnabled

#Region "OnEditorMouseDown"

            ' Gets called before the editor notifies the owner via OnEditorButtonMouseDown.
            ' This method ensures that the control gets the focus before the 
            ' button can get the click. This ensures that the control's ContainsFocus 
            ' property returns true before the click occurs.
            ' 
            Public Overrides Sub OnEditorMouseDown(ByVal embeddableElem As EmbeddableUIElementBase, ByVal e As EmbeddableMouseDownEventArgs)
                Dim control As System.Windows.Forms.Control = Me.control
                ' The click is eaten by default. It is let through only when it lands inside this
                ' control, the control is enabled, and the control ends up holding the focus.
                Dim eatMessage As Boolean = True

                If Not control Is Nothing AndAlso control.Enabled AndAlso _
                    Not embeddableElem Is Nothing AndAlso _
                    embeddableElem.HasAncestor(CType(control, IUltraControlElement).MainUIElement) Then

                    ' We only want to eat the MouseDown message when the control gets the focus.
                    ' Otherwise, there could be controls on the parent and bad things could happen.
                    ' 
                    If Not control.ContainsFocus Then
                        Try
                            Dim perm As System.Security.Permissions.UIPermission = Nothing
                            ' The UI permission is asserted only for control types signed with the
                            ' same public key as the shared assembly. The assert is reverted right
                            ' after Focus.
                            If Infragistics.Shared.DisposableObject.HasSamePublicKey(control.[GetType]()) Then
                                perm = New System.Security.Permissions.UIPermission(System.Security.Permissions.UIPermissionWindow.AllWindows)
                                perm.Assert()
                            End If

                            ' Focus is taken before the button sees the click, so ContainsFocus is
                            ' already true when the click is handled. Any exception while focusing
                            ' is ignored, and the ContainsFocus check below decides the outcome.
                            control.Focus()

                            If Not perm Is Nothing Then
                                System.Security.CodeAccessPermission.RevertAssert()
                            End If
                        Catch
                        End Try
                    End If

                    ' After giving the focus we check to see if we got the focus.
                    ' If we did then we should not eat the click. We should eat the
                    ' click only if user canceled the WM_SETFOCUS.
                    ' 
                    eatMessage = Not control.Enabled OrElse Not control.ContainsFocus
                End If

                ' This is also true when the element is not under this control's main element or
                ' the control is disabled, so such clicks never reach the editor.
                e.EatMessage = eatMessage
            End Sub

#End Region	' OnEditorMouseDown

#Region "EnterEditModeOnClick"

			''' <summary>
			''' Allows the owner of the editor to control whether or not to allow clicking on the editor to enter edit mode.
			''' </summary>
			''' <param name="ownerContext">The control as an UltraControlBase</param>
			''' <returns>True if the editor should be switched into edit mode.</returns>
            Public Overrides Function EnterEditModeOnClick(ByVal ownerContext As Object) As Boolean
                ' Edit mode starts on a click only once the control holds the focus, which
                ' OnEditorMouseDown tries to give it before the click is passed on.
                Return Me.control.ContainsFocus
            End Function

#End Region	' EnterEditModeOnClick

        End Class

#End Region	' EditorButtonOwnerInfo class

    End Class

#End Region	' EditorButtonControlBase class

#Region "TextEditorControlOwnerBase class"

    Public MustInherit Class TextEditorControlOwnerBase
        Inherits EditorButtonControlBase.EditorButtonOwnerInfo

        Private control As TextEditorControlBase = Nothing
        Private editor As EditorWithText = Nothing

        Protected Sub New(ByVal control As TextEditorControlBase)
            ' MyBase.New must come first in Visual Basic, so the base owner is handed the control
            ' before the null check runs. A null control still ends in an ArgumentException.
            MyBase.New(control)

            If control Is Nothing Then
                Throw New System.ArgumentException(SR.GetString("LE_V2_Exception_3"))
            End If

            Me.control = control
            Me.editor = control.ControlEditor
        End Sub

        Public Overrides Function GetDataType(ByVal ownerContext As Object) As System.Type
            Return GetType(String)
        End Function

        Public Overrides Function GetValue(ByVal ownerContext As Object) As Object
            Try
                ' The flag is set only while Value is read for the editor and is cleared in
                ' Finally even if the getter throws. This lets the control tell an owner read from
                ' any other read.
                Me.control.isInGetValue = True
                Return Me.control.Value

            Finally
                Me.control.isInGetValue = False
            End Try
        End Function

        Public Overrides Function IsNullable(ByVal ownerContext As Object) As Boolean
            Return Me.control.Nullable
        End Function

        Public Overrides Function ResolveAppearance(ByVal ownerContext As Object, ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags, ByVal area As EmbeddableEditorArea, ByVal hotTracking As Boolean, ByVal customArea As String) As Boolean
            Dim isHandled As Boolean = False

            ' The null-text area resolves with the extra True argument. Default and Text share the
            ' normal path. Other areas return False so the caller falls back to its own
            ' resolution.
            If EmbeddableEditorArea.NullText = area Then
                Me.control.ResolveAppearance(appearance, requestedProps, True)
                isHandled = True
            ElseIf EmbeddableEditorArea.Default = area OrElse EmbeddableEditorArea.Text = area Then

                Me.control.ResolveAppearance(appearance, requestedProps)
                isHandled = True
            End If

            Return isHandled
        End Function

        Public Overrides Function ShouldDrawFocus(ByVal ownerContext As Object) As Boolean
            Return False
        End Function

        Public Overrides Function GetCharacterCasing(ByVal ownerContext As Object) As System.Windows.Forms.CharacterCasing
            Return Me.control.CharacterCasing
        End Function

        ''' <summary>
        ''' True means the control's MaxLength is the value to use.
        ''' </summary>
        Public Overrides Function GetMaxLength(ByVal ownerContext As Object, ByRef maxLength As Integer) As Boolean
            maxLength = Me.control.MaxLength
            Return True
        End Function

        Public Overrides Function GetMaxValue(ByVal ownerContext As Object) As Object
            Return Nothing
        End Function

        Public Overrides Function GetMinValue(ByVal ownerContext As Object) As Object
            Return Nothing
        End Function

        Public Overrides Function GetNullText(ByVal ownerContext As Object, ByRef nullText As String) As Boolean
            nullText = Me.control.NullText

            Return True
        End Function

        Public Overrides Function GetPasswordChar(ByVal ownerContext As Object, ByRef passwordChar As Char) As Boolean
            ' ChrW(0) returned with True means no password character, stated explicitly rather
            ' than left to the default.
            passwordChar = ChrW(0)
            Return True
        End Function

        Public Overrides Function IsMultiLine(ByVal ownerContext As Object) As Boolean
            Return Me.control.IsMultiline
        End Function

        Public Overrides Function IsReadOnly(ByVal ownerContext As Object) As Boolean
            Return Me.control.ReadOnly
        End Function

        Public Overrides Function WrapText(ByVal ownerContext As Object) As Boolean
            Return False
        End Function

        Public Overrides Function GetBorderStyle(ByVal ownerContext As Object, ByRef borderStyle As Infragistics.Win.UIElementBorderStyle) As Boolean
            borderStyle = Me.control.BorderStyleResolved
            Return True
        End Function

        Public Overrides Function GetDisplayStyle(ByVal ownerContext As Object) As Infragistics.Win.EmbeddableElementDisplayStyle
            Return Me.control.DisplayStyle
        End Function

        Public Overrides Function GetImageList(ByVal ownerContext As Object) As System.Windows.Forms.ImageList
            Return Me.control.ImageList
        End Function

        Public Overrides Function GetContextMenu(ByVal ownerContext As Object) As System.Windows.Forms.ContextMenu
            Return Me.control.ContextMenu
        End Function

        Public Overrides Function GetImageTransparentColor(ByVal ownerContext As Object) As System.Drawing.Color
            Return Me.control.ImageTransparentColor
        End Function

        Public Overrides Sub ShouldShowOverflowIndicator(ByVal ownerContext As Object, ByRef showOverflowIndicator As Boolean, ByRef showToolTip As Boolean, ByRef indicatorImage As Image)
            ' The tooltip is always on. Only the indicator itself follows the control setting.
            showOverflowIndicator = Me.control.ShowOverflowIndicator
            showToolTip = True
            indicatorImage = Me.control.OverflowIndicatorImage
        End Sub
    End Class
#End Region ' TextEditorControlOwnerBase class

#Region "EditorWithTextDropDownControlOwnerBase Class"

    Public Class EditorWithTextDropDownControlOwnerBase
        Inherits TextEditorControlOwnerBase

        Private control As EditorWithTextDropDownControlBase = Nothing
        Private embeddableEditor As EditorWithText = Nothing

        Public Sub New(ByVal control As EditorWithTextDropDownControlBase)
            MyBase.New(control)
            If control Is Nothing Then
                Throw New System.ArgumentException(SR.GetString("LE_V2_Exception_3"))
            End If

            Me.control = control
            Me.embeddableEditor = control.ControlEditor
        End Sub

        Public Overrides Function GetDataType(ByVal ownerContext As Object) As System.Type
            ' Object rather than String, so the drop-down owner passes values of any type through
            ' unchanged.
            Return GetType(Object)
        End Function

        Public Overrides Function ResolveAppearance(ByVal ownerContext As Object, ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags, ByVal area As EmbeddableEditorArea, ByVal hotTracking As Boolean, ByVal customArea As String) As Boolean
            Dim isHandled As Boolean = False

            ' Same as the text owner, with the Button area added and resolved from the control's
            ' button appearance.
            If EmbeddableEditorArea.NullText = area Then
                Me.control.ResolveAppearance(appearance, requestedProps, True)
                isHandled = True
            ElseIf EmbeddableEditorArea.Button = area Then
                Me.control.ResolveButtonAppearance(appearance, requestedProps)
                isHandled = True
            ElseIf EmbeddableEditorArea.Default = area OrElse EmbeddableEditorArea.Text = area Then
                Me.control.ResolveAppearance(appearance, requestedProps)
                isHandled = True
            End If

            Return isHandled
        End Function

        Public Overrides Function ShouldDrawFocus(ByVal ownerContext As Object) As Boolean
            ' Focus is drawn only for the DropDownList style, only while the list is closed, and
            ' only while the control is focused.
            Return DropDownStyle.DropDownList = Me.control.DropDownStyle AndAlso _
                            False = Me.embeddableEditor.IsDroppedDown AndAlso _
                            True = Me.control.Focused
        End Function

        Public Overrides Function GetButtonStyle(ByVal ownerContext As Object, ByRef buttonStyle As UIElementButtonStyle) As Boolean
            buttonStyle = Me.control.ButtonStyleResolved

            Return True
        End Function

        Public Overrides Function DrawAsActive(ByVal ownerContext As Object) As DefaultableBoolean
            ' The checks run in order. Design mode always draws active, and a disabled control
            ' never does.
            If Me.DesignMode Then
                Return DefaultableBoolean.True
            End If

            ' If the control is disabled, then don't draw active.
            '
            If Not Me.control.Enabled Then
                Return DefaultableBoolean.False
            End If

            ' For AlwaysInEditMode with a non-Standard display style, the control draws active
            ' while it holds focus or the mouse is over its combo element, and inactive otherwise.
            ' If it has no combo element, the later checks apply.
            If Me.control.AlwaysInEditMode AndAlso _
                EmbeddableElementDisplayStyle.Standard <> Me.control.DisplayStyle Then

                If Me.control.ContainsFocus Then
                    Return DefaultableBoolean.True
                End If

                Dim uceUIElement As UltraComboEditorUIElement = TryCast(Me.control.GetControlUIElement(), UltraComboEditorUIElement)
                If uceUIElement IsNot Nothing Then
                    If uceUIElement.IsMouseOverElement Then
                        Return DefaultableBoolean.True
                    End If

                    Return DefaultableBoolean.False
                End If
            End If

            TextEditorControlBase.GetParentForm(Me.control)
            ' A non-Standard display style draws inactive when the control is not on the active
            ' form. Standard falls through to Default.
            If EmbeddableElementDisplayStyle.Standard <> Me.control.DisplayStyle AndAlso Not Infragistics.Win.Utilities.IsControlOnActiveForm(Me.control) Then
                Return DefaultableBoolean.False
            End If

            Return DefaultableBoolean.Default
        End Function

        Public Overrides Function IsKeyMapped(ByVal keyData As Keys, ByVal element As EmbeddableUIElementBase) As Boolean
            ' Only plain Tab and Shift+Tab are always claimed. Other combinations such as Ctrl+Tab
            ' are decided by InternalIsInputKey.
            If keyData = System.Windows.Forms.Keys.Tab OrElse keyData = (System.Windows.Forms.Keys.Tab Or Keys.Shift) Then
                Return True
            End If

            Return Me.control.InternalIsInputKey(keyData)
        End Function
    End Class
#End Region ' EditorWithTextDropDownControlOwnerBase

End Namespace
