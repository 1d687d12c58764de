Imports System.ComponentModel
Imports System.Drawing

Namespace Infragistics.Win.UltraWinToolbars

    ''' <summary>
    ''' Abstract base class for toolbar tools operating on a PopupToolbar, which often will
    ''' be custom toolbar tools for users or tools in an MdiMerge
    ''' </summary>
    Public MustInherit Class PopupControlContainerToolBase
        Inherits TearawayToolBase

        ''' <summary>
        ''' Holds the popup appearance read by the deserialization constructor until Initialize
        ''' moves it into the shared props. Initialize then clears it, so it is applied only once.
        ''' </summary>
        Private serializedPopupAppearanceHolder As AppearanceHolder = Nothing

#Region "Constructor"

        Protected Sub New(ByVal key As String)
            MyBase.New(key)
        End Sub

#Region "De-Serialization Constructor"
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)

            ' get all the serialized datamembers and properties
            For Each entry As System.Runtime.Serialization.SerializationEntry In info
                ' Only the "PopupAppearance" entry is read here. Every other entry is read by the
                ' base constructors.
                Select Case entry.Name
                    Case "PopupAppearance"
                        Me.serializedPopupAppearanceHolder = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(AppearanceHolder), _
                            Me.serializedPopupAppearanceHolder), AppearanceHolder)
                End Select
            Next
        End Sub
#End Region ' De-Serialization Constructor

#End Region ' Constructor

#Region "Methods"

        ''' <summary>
        ''' Returns the size of an instance of the tool in it's owning toolbar.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">For tools with expansion indicators, this will include space for the indicator.</p>
        ''' </remarks>
        Protected Friend Overrides Function CalculateLogicalSizeOfToolInstance() As Size


            ' The hosted control sets the size only when the tool is drawn as a drop-down control
            ' on a tearaway toolbar. Every other placement uses the base sizing.
            If Me.ShowAsDropDownControl Then
                Dim toolbar As UltraToolbar = Me.OwningToolbarInternal

                ' In WordPad like application if there's a combo box in the menu and if you 
                ' do convert menu to float dragging the thumb, it just crashed. That's because
                ' in the toolbar drawing code we try to initialize and draw the combo in this
                ' tearaway toolbar that was torn off the menu. Therefore add the check for if 
                ' the tear away tool is assigned to the toolbar or not.
                '				
                If Not toolbar.TearawayToolOwner Is Nothing Then
                    If Not Me.Control Is Nothing Then
                        ' A vertical toolbar swaps width and height, so a 120x22 control takes
                        ' 22x120.
                        If Me.IsVertical Then
                            Return New Size(Me.Control.Size.Height, Me.Control.Size.Width)
                        Else
                            Return Me.Control.Size
                        End If
                    End If

                    ' With no control assigned, the toolbar still reserves DefaultSize for the
                    ' tool.
                    Return Me.DefaultSize

                End If
            End If

            Return MyBase.CalculateLogicalSizeOfToolInstance()
        End Function

        Friend Overrides Function CreateMenuAgent() As MenuAgentBase
            ' When there is an attached parent tool, the menu agent is built for it instead of for
            ' this instance.
            Return New PopupControlContainerAgent(If(Me.AttachedParentTool IsNot Nothing, Me.AttachedParentTool, Me))
        End Function

        Protected Overrides ReadOnly Property DefaultDropDownArrowStyle() As DropDownArrowStyle
            Get
                Return Infragistics.Win.UltraWinToolbars.DropDownArrowStyle.Segmented
            End Get
        End Property

        Protected Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.GetObjectData(info, context)

            ' Only the root tool writes the popup appearance, and only when one is set and the
            ' holder says it needs serializing.
            If Me.ShouldSerializePopupAppearance() Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "PopupAppearance", Me.ExtraSharedProps.popupAppearanceHolder)
            End If
        End Sub

        Protected Overrides Function GetToolbarUIElement(ByVal tool As ToolBase, ByVal parentElement As UIElement, ByVal previousElement As UIElement, ByVal drawAsActive As Boolean, ByVal drawAsPressed As Boolean) As UIElement
            If Me.ShowAsDropDownControl Then
                Dim controlContainerPreviousElement As ControlContainerUIElement = Nothing
                ' The exact type is compared, not TypeOf, so only a plain
                ' ControlContainerUIElement from the previous layout is reused.
                If (Not previousElement Is Nothing) AndAlso (previousElement.GetType() Is GetType(ControlContainerUIElement)) Then
                    controlContainerPreviousElement = TryCast(previousElement, ControlContainerUIElement)
                End If

                ' Create the new ControlContainerUIElement
                '
                If controlContainerPreviousElement Is Nothing Then
                    Return New ControlContainerUIElement(parentElement, _
                        tool, Me.Control)
                Else ' Reuse the old ControlContainerUIElement
                    ' Reusing the previous element rebinds it to the current tool and control, so
                    ' no new element is allocated on each layout pass.
                    controlContainerPreviousElement.InitializeElement(tool, _
                        Me.Control)
                    Return controlContainerPreviousElement
                End If
            Else
                ' Call the base to draw the toolbar
                '
                Return MyBase.GetToolbarUIElement(tool, parentElement, previousElement, drawAsActive, drawAsPressed)
            End If
        End Function

        ''' <summary>
        ''' Returns the type of the UIElement that will be created to display the tool.
        ''' </summary>
        Protected Friend Overrides Function GetToolbarUIElementType() As System.Type
            ' This must agree with GetToolbarUIElement, which builds a ControlContainerUIElement
            ' under the same condition.
            If Me.ShowAsDropDownControl Then
                Return GetType(ControlContainerUIElement)
            End If

            Return MyBase.GetToolbarUIElementType()
        End Function

        Protected Friend Overrides Sub Initialize(ByVal parentCollection As ToolsCollectionBase)
            MyBase.Initialize(parentCollection)

            ' The restored holder is applied after the base Initialize. Its changes are routed to
            ' this tool's handler, which reports them as PopupAppearance.
            If Not Me.serializedPopupAppearanceHolder Is Nothing Then
                Me.ExtraSharedProps.popupAppearanceHolder = Me.serializedPopupAppearanceHolder
                AddHandler Me.ExtraSharedProps.popupAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler

                ' Clearing the field keeps a later Initialize from reapplying the same holder.
                Me.serializedPopupAppearanceHolder = Nothing
            End If

            ' When a manager exists, the holder uses the manager's Appearances collection. Without
            ' one, the holder keeps its current collection.
            If Not Me.ToolbarsManager Is Nothing AndAlso Not Me.ExtraSharedProps.popupAppearanceHolder Is Nothing Then
                Me.ExtraSharedProps.popupAppearanceHolder.Collection = Me.ToolbarsManager.Appearances
            End If
        End Sub

        Public Overrides ReadOnly Property IsControlContainer() As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' A popup toolbar of this tool can only float, so every dock side is turned off as soon as
        ''' it is created.
        ''' </summary>
        Protected Overrides Sub OnPopupToolbarCreated()
            Me.PopupToolbar.Settings.AllowDockTop = DefaultableBoolean.False
            Me.PopupToolbar.Settings.AllowDockBottom = DefaultableBoolean.False
            Me.PopupToolbar.Settings.AllowDockLeft = DefaultableBoolean.False
            Me.PopupToolbar.Settings.AllowDockRight = DefaultableBoolean.False
        End Sub

        Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As Infragistics.Shared.PropChangeInfo)
            ' Changes from the popup appearance are raised as PopupAppearance and do not reach the
            ' base handler. HasPopupAppearance is checked first so the holder is never read while
            ' it is Nothing.
            If Me.HasPopupAppearance AndAlso propChange.Source Is Me.ExtraSharedProps.popupAppearanceHolder.RootAppearance Then
                Me.NotifyPropChange(PropertyIds.PopupAppearance, propChange)
                Return
            End If

            MyBase.OnSubObjectPropChanged(propChange)
        End Sub

        ''' <summary>
        ''' A tearaway toolbar of this tool can only float, just like its popup toolbar.
        ''' </summary>
        Protected Overrides Sub OnTearawayToolbarCreated()
            Me.TearawayToolbar.Settings.AllowDockTop = DefaultableBoolean.False
            Me.TearawayToolbar.Settings.AllowDockBottom = DefaultableBoolean.False
            Me.TearawayToolbar.Settings.AllowDockLeft = DefaultableBoolean.False
            Me.TearawayToolbar.Settings.AllowDockRight = DefaultableBoolean.False
        End Sub

        ''' <summary>
        ''' Returns or sets the appearance that will be used in the PopupWindow. The Popup appearance
        ''' is also used for the TearawayToolbar that is spawned by this tool. If the tool is inside an 
        ''' UltraToolbarsManager then the UltraToolbarsManager.Appearances is used as the owning collection; 
        ''' if the tool is outside the context of the UltraToolbarsManager.Toolbars collection 
        ''' then a local collection maintained on this object is used instead. 
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">If you set the Popup Appearance AllowAppearanceOverride must be true on the parent
        ''' appearance so that properites can be fully resolved.  This is set True by the appearance
        ''' object itself defaults when initialized.</p>
        ''' </remarks>
        <LocalizedDescription("LD_PopupControlContainerToolBase_P_PopupAppearance")> _
        <LocalizedCategory("LC_Appearance")> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public Property PopupAppearance() As AppearanceBase
            Get
                Return Me.ExtraSharedProps.PopupAppearance
            End Get
            Set(ByVal Value As AppearanceBase)
                Me.ExtraSharedProps.PopupAppearance = Value
            End Set
        End Property

        ''' <summary>
        ''' Returns true if the PopupAppearance has been set
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Public ReadOnly Property HasPopupAppearance() As Boolean
            Get
                Return Me.ExtraSharedProps.HasPopupAppearance
            End Get
        End Property

        ''' <summary>
        ''' Helper function for determining whether or not to serialize the PopupAppearance property of the PopupControlContainerToolBase.
        ''' </summary>
        Protected Function ShouldSerializePopupAppearance() As Boolean
            ' Non-root instances share the root's props, so only the root tool serializes them.
            Return Me.IsRootTool AndAlso Me.ExtraSharedProps.ShouldSerializePopupAppearance()
        End Function

        ''' <summary>
        ''' Resets the PopupAppearance to it's default state.
        ''' </summary>
        ''' <remarks>
        ''' <p class="note"><b>Note:</b> To make the PopupAppearance very useful is should be set with a parent appearance object since
        ''' the AllowOverride property must be set to true.  This is done by default when the appearance is first accessed.</p>
        ''' </remarks>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetPopupAppearance()
            Me.ExtraSharedProps.ResetPopupAppearance()
        End Sub

#End Region ' Methods

#Region "Properties"

        ''' <summary>
        ''' True only on a toolbar torn off from a tool that is not a PopupMenuTool. That toolbar
        ''' must also be a tearaway toolbar, or be owned by a tool held directly by the manager, or
        ''' be owned by an MdiMergePlaceholderTool. Tearaways of popup menus always draw the tool
        ''' the normal way.
        ''' </summary>
        Private ReadOnly Property ShowAsDropDownControl() As Boolean
            Get
                If Me.OwnerIsToolbarInternal Then
                    Dim toolbar As UltraToolbar = Me.OwningToolbarInternal

                    If Not toolbar.TearawayToolOwner Is Nothing Then
                        If TypeOf toolbar.TearawayToolOwner Is PopupMenuTool Then
                            Return False
                        ElseIf toolbar.ToolbarType = Infragistics.Win.UltraWinToolbars.ToolbarType.Tearaway OrElse toolbar.TearawayToolOwner.OwnerIsToolbarsManager OrElse TypeOf toolbar.TearawayToolOwner Is MdiMergePlaceholderTool Then
                            Return True
                        End If
                    End If
                End If

                Return False
            End Get
        End Property

#End Region ' Properties

#Region "Reset Methods"

        Public Overrides Sub Reset()
            MyBase.Reset()

            Me.ResetPopupAppearance()
        End Sub

#End Region ' Reset Methods

#Region "ExtraSharedProps"

#Region "ExtraSharedPropsMemberList"

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Protected Overrides ReadOnly Property ExtraSharedPropsCount() As Integer
            Get
                ' This class adds one slot after the base slots. Its index is
                ' MyBase.ExtraSharedPropsCount, so a subclass that adds more must build on this
                ' count.
                Return MyBase.ExtraSharedPropsCount + 1
            End Get
        End Property

#End Region ' ExtraSharedPropsMemberList

#Region "ExtraSharedProps Class"

        Private ReadOnly Property ExtraSharedProps() As PopupControlContainerToolBaseSharedProps
            Get
                ' The props are created on first use. When a root tool exists, the root becomes
                ' their owner, so all instances share the root's notifications.
                If Me.GetExtraSharedProps(MyBase.ExtraSharedPropsCount) Is Nothing Then
                    Dim props As PopupControlContainerToolBaseSharedProps
                    If Not Me.SharedProps.RootTool Is Nothing Then
                        props = New PopupControlContainerToolBaseSharedProps(TryCast(Me.SharedProps.RootTool, PopupControlContainerToolBase))
                    Else
                        props = New PopupControlContainerToolBaseSharedProps(Me)
                    End If

                    Me.SetExtraSharedProps(props, MyBase.ExtraSharedPropsCount)
                End If

                Return DirectCast(Me.GetExtraSharedProps(MyBase.ExtraSharedPropsCount), PopupControlContainerToolBaseSharedProps)
            End Get
        End Property

        Private Class PopupControlContainerToolBaseSharedProps
            Inherits Infragistics.Shared.SubObjectBase

            Private owningTool As PopupControlContainerToolBase = Nothing

            Friend Sub New(ByVal owningTool As PopupControlContainerToolBase)
                Me.owningTool = owningTool
            End Sub


#Region "PopupAppearance"

            ''' <summary>
            ''' The holder is created on the first read or write of PopupAppearance. While it is
            ''' Nothing, HasPopupAppearance reports no appearance.
            ''' </summary>
            Friend popupAppearanceHolder As AppearanceHolder = Nothing

            Friend Property PopupAppearance() As AppearanceBase
                Get
                    If Me.popupAppearanceHolder Is Nothing Then
                        Me.popupAppearanceHolder = New AppearanceHolder()
                        AddHandler Me.popupAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If

                    ' The collection is reassigned on every read, so a tool added to a manager
                    ' after the holder was created picks up the manager's Appearances.
                    If Not Me.owningTool.ToolbarsManager Is Nothing Then
                        Me.popupAppearanceHolder.Collection = Me.owningTool.ToolbarsManager.Appearances
                    End If

                    Return Me.popupAppearanceHolder.Appearance
                End Get
                Set(ByVal Value As AppearanceBase)
                    ' The write is skipped only when the holder already has an appearance and that
                    ' appearance is this exact instance. Assigning the same object again raises no
                    ' notification.
                    If Me.popupAppearanceHolder Is Nothing OrElse Not Me.popupAppearanceHolder.HasAppearance OrElse Value IsNot Me.popupAppearanceHolder.Appearance Then
                        If Me.popupAppearanceHolder Is Nothing Then
                            Me.popupAppearanceHolder = New AppearanceHolder()
                            AddHandler Me.popupAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                        End If

                        If Not Me.owningTool.ToolbarsManager Is Nothing Then
                            Me.popupAppearanceHolder.Collection = Me.owningTool.ToolbarsManager.Appearances
                        End If

                        Me.popupAppearanceHolder.Appearance = Value
                        Me.owningTool.CallNotifyPropChange(PropertyIds.PopupAppearance)
                    End If
                End Set
            End Property

            Friend ReadOnly Property HasPopupAppearance() As Boolean
                Get
                    Return Not Me.popupAppearanceHolder Is Nothing AndAlso Me.popupAppearanceHolder.HasAppearance
                End Get
            End Property

            Friend Function ShouldSerializePopupAppearance() As Boolean
                Return Me.HasPopupAppearance AndAlso Me.popupAppearanceHolder.ShouldSerialize()
            End Function

            Friend Sub ResetPopupAppearance()
                ' A change is raised only when there was an appearance to clear.
                If Me.HasPopupAppearance Then
                    Me.popupAppearanceHolder.Reset()
                    Me.owningTool.CallNotifyPropChange(PropertyIds.PopupAppearance)
                End If
            End Sub

#End Region ' PopupAppearance

        End Class

#End Region ' ExtraSharedProps Class

#End Region ' ExtraSharedProps

    End Class

End Namespace
