' Holds the per-tab display and behavior settings of a tabbed MDI manager: four appearance slots
' (active, hot-tracked, selected and plain tabs), close, drag, hot-track, close-action, width and
' form-icon options, and a tag. Each setter validates and stores its value, then raises a
' property-change notification through NotifyPropChange. Appearance holders are created lazily,
' wired to the shared change handler, and pointed at the owning manager's Appearances collection
' on every access. Each option has a ShouldSerialize/Reset pair; the aggregate ShouldSerialize and
' Reset call all of them, and ISerializable_GetObjectData uses the same per-property checks to
' decide what it writes. After binary deserialization the holders exist without handlers, so
' IDeserializationCallback must run to reconnect them before their changes are forwarded.
#Region " Imports "
Imports System.ComponentModel
Imports System.Runtime.Serialization

Imports Infragistics.Shared
Imports Infragistics.Shared.Serialization

#End Region

Namespace Infragistics.Win.UltraWinTabbedMdi

    ''' <summary>
    ''' Creates an object to store information regarding how information is displayed in the tabs of the TabbedMdiManager.
    ''' </summary>
    <Serializable(), TypeConverter(GetType(ExpandableObjectConverter))> _
    Public Class MdiTabSettings
        Inherits SubObjectBase
        Implements IDeserializationCallback, ISerializable

#Region " Constructor "

        ''' <summary>
        ''' Sentinel for an unset tab width. It is the default stored in tabWidthValue and also the
        ''' lowest value the TabWidth setter accepts, so -1 means not set while 0 and larger are
        ''' explicit widths.
        ''' </summary>
        Private Const TabWidthDefault As Integer = -1

        ''' <summary>
        ''' Creates an object to store information regarding how information is displayed in the tabs of the TabbedMdiManager.
        ''' </summary>
        Public Sub New(ByVal owner As Object)
            ' The owner is kept as a plain Object because the Manager property accepts three owner
            ' kinds: the manager itself, a tab group or a single tab.
            Me.owner = owner
        End Sub


        ''' <summary>
        '''     Deserialization ctor
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            ' Rebuilds the settings from whatever named entries the stream holds. Entries are
            ' matched by name, so their order does not matter and unknown names fall through the
            ' Select without effect. Fields with no entry keep their field-initializer defaults,
            ' and owner stays Nothing until InitializeOwner is called.
            For Each entry As SerializationEntry In info
                Select Case entry.Name

                    Case "ActiveTabAppearance"
                        ' The current field value is passed as the fallback to
                        ' DeserializeProperty. The holder is restored without a
                        ' SubObjectPropChanged handler; IDeserializationCallback_OnDeserialization
                        ' attaches one once the whole graph is rebuilt.
                        Me.activeTabAppearanceHolder = CType(Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Me.activeTabAppearanceHolder), AppearanceHolder)
                        Continue For

                    Case "AllowClose"
                        ' Enum values read from the stream go straight into the fields, so the
                        ' IsDefined check and the notification of the AllowClose setter do not run
                        ' here.
                        Me.allowCloseValue = CType(Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), Me.allowCloseValue), DefaultableBoolean)
                        Continue For

                    Case "AllowDrag"
                        Me.allowDragValue = CType(Utils.DeserializeProperty(entry, GetType(MdiTabDragStyle), Me.allowDragValue), MdiTabDragStyle)
                        Continue For

                    Case "HotTrack"
                        Me.hotTrackValue = CType(Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), Me.hotTrackValue), DefaultableBoolean)
                        Continue For

                    Case "HotTrackTabAppearance"
                        Me.hotTrackTabAppearanceHolder = CType(Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Me.hotTrackTabAppearanceHolder), AppearanceHolder)
                        Continue For

                    Case "SelectedTabAppearance"
                        Me.selectedTabAppearanceHolder = CType(Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Me.selectedTabAppearanceHolder), AppearanceHolder)
                        Continue For

                    Case "TabAppearance"
                        Me.tabAppearanceHolder = CType(Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Me.tabAppearanceHolder), AppearanceHolder)
                        Continue For

                    Case "TabCloseAction"
                        Me.tabCloseActionValue = CType(Utils.DeserializeProperty(entry, GetType(MdiTabCloseAction), Me.tabCloseActionValue), MdiTabCloseAction)
                        Continue For

                    Case "TabWidth"
                        ' A stored width is taken as is, bypassing the TabWidth setter, so its
                        ' range check and notification do not run during deserialization.
                        Me.tabWidthValue = CType(Utils.DeserializeProperty(entry, GetType(Int32), Me.tabWidthValue), Int32)
                        Continue For

                    Case "DisplayFormIcon"
                        Me.displayFormIconValue = CType(Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), Me.displayFormIconValue), DefaultableBoolean)
                        Continue For

                    ' The tag key comes from a shared constant rather than a literal, and
                    ' DeserializeTag restores it through the base class, matching SerializeTag on
                    ' the write side.
                    Case MdiTabSettings.TagSerializationName
                        Me.DeserializeTag(entry)
                        Continue For
                End Select
            Next entry
        End Sub

#End Region

#Region " Propeties"

#Region "Manager"

        ''' <summary>
        ''' Property : returns reference to UltraTabbedMdiManager.
        ''' </summary>
        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property Manager() As UltraTabbedMdiManager
            Get
                ' Resolves the manager by walking up from the owner. A manager is returned
                ' directly, a tab group answers with its own Manager, and a tab goes through its
                ' TabGroup.
                If TypeOf Me.owner Is UltraTabbedMdiManager Then
                    ' After the TypeOf test this cast cannot fail, so the owner itself is
                    ' returned.
                    Return TryCast(Me.owner, UltraTabbedMdiManager)
                ElseIf TypeOf Me.owner Is MdiTabGroup Then
                    Return CType(Me.owner, MdiTabGroup).Manager
                ElseIf TypeOf Me.owner Is MdiTab Then
                    Dim tab As MdiTab = TryCast(Me.owner, MdiTab)
                    ' A tab that is not yet in a group has no path to a manager, so this case
                    ' falls through to Nothing.
                    If Not tab.TabGroup Is Nothing Then
                        Return tab.TabGroup.Manager
                    End If
                End If

                ' Reached for a Nothing owner, such as after OnDispose or on a deserialized
                ' instance before InitializeOwner, and for an owner of any other type. Every
                ' caller in this class checks for Nothing before using the result.
                Return Nothing
            End Get
        End Property

#End Region

#Region "ActiveTabAppearance"

        ''' <summary>
        ''' Property: controls the appearance properties used for the active tab.
        ''' </summary>
        <LocalizedCategory("LC_Appearance")> _
        <LocalizedDescription("LD_MdiTabSettings_P_ActiveTabAppearance")> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public Property ActiveTabAppearance() As AppearanceBase
            Get
                ' Reading the property creates and hooks a holder even on a plain read.
                ' HasActiveTabAppearance still stays false until an appearance is actually
                ' assigned to that holder.
                If Me.activeTabAppearanceHolder Is Nothing Then
                    Me.activeTabAppearanceHolder = New AppearanceHolder
                    AddHandler Me.activeTabAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
                ' The Collection is re-pointed on every read rather than once at creation. A
                ' holder created while no manager was reachable therefore picks up the manager's
                ' Appearances as soon as the owner chain leads to one.
                Dim manager As UltraTabbedMdiManager = Me.Manager
                If manager IsNot Nothing Then
                    Me.activeTabAppearanceHolder.Collection = manager.Appearances
                End If

                Return Me.activeTabAppearanceHolder.Appearance
            End Get
            Set(ByVal value As AppearanceBase)
                ' Proceeds if there is no holder yet, the holder has no appearance, or a different
                ' object is being assigned. Assigning the very object already held is a no-op and
                ' raises no notification.
                If Me.activeTabAppearanceHolder Is Nothing OrElse (Me.activeTabAppearanceHolder.HasAppearance = False) OrElse ((value Is Me.activeTabAppearanceHolder.Appearance) = False) Then
                    ' The holder can only be missing here in the first case of the guard. Creating
                    ' it also hooks the shared handler, just as the getter does.
                    If Me.activeTabAppearanceHolder Is Nothing Then
                        Me.activeTabAppearanceHolder = New AppearanceHolder
                        AddHandler Me.activeTabAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If

                    ' Skipped when no manager is reachable, which leaves the holder with whatever
                    ' Collection it already had.
                    Dim manager As UltraTabbedMdiManager = Me.Manager
                    If Not manager Is Nothing Then
                        Me.activeTabAppearanceHolder.Collection = manager.Appearances
                    End If
                    ' Collection is set before Appearance so that the assignment sees the
                    ' manager's Appearances collection when one is reachable.
                    Me.activeTabAppearanceHolder.Appearance = value
                    ' Notifies with only the property id. Changes made inside the appearance
                    ' itself arrive later through OnSubObjectPropChanged, with the nested change
                    ' attached.
                    Me.NotifyPropChange(TabbedMdiPropertyIds.ActiveTabAppearance)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns true if the ActiveTabAppearance is set to a non-default value.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <Browsable(False)> _
        Public ReadOnly Property HasActiveTabAppearance() As Boolean
            Get
                ' Checks the field rather than the property, because reading ActiveTabAppearance
                ' would create a holder as a side effect.
                Return Me.activeTabAppearanceHolder IsNot Nothing AndAlso Me.activeTabAppearanceHolder.HasAppearance
            End Get
        End Property

        ''' <summary>
        ''' Design-time serializer hook found by naming convention. It requires both an assigned
        ''' appearance and a holder that reports something to serialize, and it also gates the
        ''' binary write in ISerializable_GetObjectData.
        ''' </summary>
        Protected Function ShouldSerializeActiveTabAppearance() As Boolean
            Return Me.HasActiveTabAppearance AndAlso Me.activeTabAppearanceHolder.ShouldSerialize()
        End Function

        ''' <summary>
        ''' Removes the active tab appearance from this object.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">ResetActiveTabAppearance() Removes the active tab appearance from this object.</p>
        ''' <seealso cref="MdiTabSettings.ResetActiveTabAppearance"></seealso>
        ''' </remarks>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetActiveTabAppearance()
            ' When nothing is assigned this does nothing and raises no notification, so Reset on a
            ' fresh instance is silent for the appearances.
            If Me.HasActiveTabAppearance Then
                ' Resets the holder but keeps it and its handler, so later reads reuse the same
                ' holder.
                Me.activeTabAppearanceHolder.Reset()
                Me.NotifyPropChange(TabbedMdiPropertyIds.ActiveTabAppearance)
            End If
        End Sub

#End Region

#Region "HotTrackTabAppearance"

        ''' <summary>
        ''' Property : controls hot track tab appearance.
        ''' </summary>
        <LocalizedCategory("LC_Appearance")> _
        <LocalizedDescription("LD_MdiTabSettings_P_HotTrackTabAppearance")> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public Property HotTrackTabAppearance() As AppearanceBase
            Get
                ' Same lazy create-and-hook pattern as ActiveTabAppearance, with its own holder
                ' and property id so that OnSubObjectPropChanged can tell the four slots apart.
                If Me.hotTrackTabAppearanceHolder Is Nothing Then
                    Me.hotTrackTabAppearanceHolder = New AppearanceHolder
                    AddHandler Me.hotTrackTabAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
                Dim manager As UltraTabbedMdiManager = Me.Manager
                If Not manager Is Nothing Then
                    Me.hotTrackTabAppearanceHolder.Collection = manager.Appearances
                End If

                Return Me.hotTrackTabAppearanceHolder.Appearance
            End Get
            Set(ByVal value As AppearanceBase)
                ' Same guard as the active-tab setter: re-assigning the object already held is
                ' ignored without a notification.
                If Me.hotTrackTabAppearanceHolder Is Nothing OrElse (Me.hotTrackTabAppearanceHolder.HasAppearance = False) OrElse ((value Is Me.hotTrackTabAppearanceHolder.Appearance) = False) Then
                    If Me.hotTrackTabAppearanceHolder Is Nothing Then
                        Me.hotTrackTabAppearanceHolder = New AppearanceHolder
                        AddHandler Me.hotTrackTabAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If

                    Dim manager As UltraTabbedMdiManager = Me.Manager
                    If Not manager Is Nothing Then
                        Me.hotTrackTabAppearanceHolder.Collection = manager.Appearances
                    End If
                    Me.hotTrackTabAppearanceHolder.Appearance = value
                    Me.NotifyPropChange(TabbedMdiPropertyIds.HotTrackTabAppearance)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns true if the HotTrackTabAppearance is set to a non-default value
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <Browsable(False)> _
        Public ReadOnly Property HasHotTrackTabAppearance() As Boolean
            Get
                Return Me.hotTrackTabAppearanceHolder IsNot Nothing AndAlso Me.hotTrackTabAppearanceHolder.HasAppearance
            End Get
        End Property

        ''' <summary>
        ''' True only when an appearance is assigned and its holder reports serializable content.
        ''' Used by the designer, the aggregate ShouldSerialize and the binary writer.
        ''' </summary>
        Protected Function ShouldSerializeHotTrackTabAppearance() As Boolean
            Return Me.HasHotTrackTabAppearance AndAlso Me.hotTrackTabAppearanceHolder.ShouldSerialize()
        End Function

        ''' <summary>
        ''' Removes the hot track tab appearance from this object.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">ResetHotTrackTabAppearance() Removes the hot track tab appearance from this object.</p>
        ''' <seealso cref="MdiTabSettings.ResetHotTrackTabAppearance"></seealso>
        ''' </remarks>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetHotTrackTabAppearance()
            ' A no-op, with no notification, when no hot-track appearance is assigned.
            If Me.HasHotTrackTabAppearance Then
                Me.hotTrackTabAppearanceHolder.Reset()
                Me.NotifyPropChange(TabbedMdiPropertyIds.HotTrackTabAppearance)
            End If
        End Sub

#End Region

#Region "SelectedTabAppearance"

        ''' <summary>
        ''' Property :controls selected tab appearance.
        ''' </summary>
        <LocalizedCategory("LC_Appearance")> _
        <LocalizedDescription("LD_MdiTabSettings_P_SelectedTabAppearance")> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public Property SelectedTabAppearance() As AppearanceBase
            Get
                ' Lazily created holder for the selected tab; reading the property is enough to
                ' create and hook it.
                If Me.selectedTabAppearanceHolder Is Nothing Then
                    Me.selectedTabAppearanceHolder = New AppearanceHolder
                    AddHandler Me.selectedTabAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                Dim manager As UltraTabbedMdiManager = Me.Manager
                If Not manager Is Nothing Then
                    Me.selectedTabAppearanceHolder.Collection = manager.Appearances
                End If

                Return Me.selectedTabAppearanceHolder.Appearance
            End Get
            Set(ByVal value As AppearanceBase)
                ' Skips re-assignment of the object already held; otherwise it creates the holder
                ' if needed, refreshes its Collection, assigns the value and notifies.
                If Me.selectedTabAppearanceHolder Is Nothing OrElse (Me.selectedTabAppearanceHolder.HasAppearance = False) OrElse ((value Is Me.selectedTabAppearanceHolder.Appearance) = False) Then
                    If Me.selectedTabAppearanceHolder Is Nothing Then
                        Me.selectedTabAppearanceHolder = New AppearanceHolder
                        AddHandler Me.selectedTabAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If

                    Dim manager As UltraTabbedMdiManager = Me.Manager
                    If Not manager Is Nothing Then
                        Me.selectedTabAppearanceHolder.Collection = manager.Appearances
                    End If
                    Me.selectedTabAppearanceHolder.Appearance = value
                    Me.NotifyPropChange(TabbedMdiPropertyIds.SelectedTabAppearance)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns true if SelectedTabAppearance is set to a non-default value.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <Browsable(False)> _
        Public ReadOnly Property HasSelectedTabAppearance() As Boolean
            Get
                Return Me.selectedTabAppearanceHolder IsNot Nothing AndAlso Me.selectedTabAppearanceHolder.HasAppearance
            End Get
        End Property


        ''' <summary>
        ''' Same two-part test as the other appearance checks: an assignment must exist and the
        ''' holder must report content.
        ''' </summary>
        Protected Function ShouldSerializeSelectedTabAppearance() As Boolean
            Return Me.HasSelectedTabAppearance AndAlso Me.selectedTabAppearanceHolder.ShouldSerialize()
        End Function

        ''' <summary>
        '''  Removes the selected tab appearance from this object.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">ResetSelectedTabAppearance() removes the selected tab appearance from this object.</p>
        ''' <seealso cref="MdiTabSettings.ResetSelectedTabAppearance"></seealso>
        ''' </remarks>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetSelectedTabAppearance()
            ' Silent when no selected-tab appearance is assigned.
            If Me.HasSelectedTabAppearance Then
                Me.selectedTabAppearanceHolder.Reset()
                Me.NotifyPropChange(TabbedMdiPropertyIds.SelectedTabAppearance)
            End If
        End Sub

#End Region

#Region "TabAppearance"

        ''' <summary>
        '''  Property : controls tab appearance.
        ''' </summary>
        <LocalizedCategory("LC_Appearance")> _
        <LocalizedDescription("LD_MdiTabSettings_P_TabAppearance")> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public Property TabAppearance() As AppearanceBase
            Get
                ' Lazily created holder for the plain tab appearance, refreshed against the
                ' manager's Appearances on each read.
                If Me.tabAppearanceHolder Is Nothing Then
                    Me.tabAppearanceHolder = New AppearanceHolder
                    AddHandler Me.tabAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                Dim manager As UltraTabbedMdiManager = Me.Manager
                If Not manager Is Nothing Then
                    Me.tabAppearanceHolder.Collection = manager.Appearances
                End If

                Return Me.tabAppearanceHolder.Appearance
            End Get
            Set(ByVal value As AppearanceBase)
                ' Same identity guard as the other appearance setters.
                If Me.tabAppearanceHolder Is Nothing OrElse (Me.tabAppearanceHolder.HasAppearance = False) OrElse ((value Is Me.tabAppearanceHolder.Appearance) = False) Then
                    If Me.tabAppearanceHolder Is Nothing Then
                        Me.tabAppearanceHolder = New AppearanceHolder
                        AddHandler Me.tabAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If

                    Dim manager As UltraTabbedMdiManager = Me.Manager
                    If Not manager Is Nothing Then
                        Me.tabAppearanceHolder.Collection = manager.Appearances
                    End If
                    Me.tabAppearanceHolder.Appearance = value
                    Me.NotifyPropChange(TabbedMdiPropertyIds.TabAppearance)
                End If
            End Set
        End Property

        ''' <summary>
        '''  Returns true if TabAppearance is set to a non-default value.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <Browsable(False)> _
        Public ReadOnly Property HasTabAppearance() As Boolean
            Get
                Return Me.tabAppearanceHolder IsNot Nothing AndAlso Me.tabAppearanceHolder.HasAppearance
            End Get
        End Property

        ''' <summary>
        ''' Requires an assigned appearance whose holder reports content; feeds both the designer
        ''' and ISerializable_GetObjectData.
        ''' </summary>
        Protected Function ShouldSerializeTabAppearance() As Boolean
            Return Me.HasTabAppearance AndAlso Me.tabAppearanceHolder.ShouldSerialize()
        End Function

        ''' <summary>
        ''' Removes the tab appearance from this object.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">ResetTabAppearance() removes the tab appearance from this object.</p>
        ''' <seealso cref="MdiTabSettings.ResetTabAppearance"></seealso>
        ''' </remarks>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetTabAppearance()
            ' Silent when no tab appearance is assigned.
            If Me.HasTabAppearance Then
                Me.tabAppearanceHolder.Reset()
                Me.NotifyPropChange(TabbedMdiPropertyIds.TabAppearance)
            End If
        End Sub
#End Region

#Region " AllowClose"

        ''' <summary>
        '''  Property : controls whether user can close individual tab.
        ''' </summary>
        <LocalizedCategory("LC_Behavior")> _
        <LocalizedDescription("LD_MdiTabSettings_P_AllowClose")> _
        Public Property AllowClose() As DefaultableBoolean
            Get
                ' Returns the stored value as is; DefaultableBoolean.Default is not resolved to
                ' True or False here.
                Return Me.allowCloseValue
            End Get

            Set(ByVal value As DefaultableBoolean)
                ' The equality check comes before validation, so re-assigning the current value
                ' returns early without a notification.
                If Me.allowCloseValue = value Then
                    Return
                End If

                ' Rejects a value cast from an integer that names no DefaultableBoolean member,
                ' throwing InvalidEnumArgumentException with the offending value.
                If Not System.Enum.IsDefined(GetType(DefaultableBoolean), value) Then
                    Throw New InvalidEnumArgumentException(SR.GetString(Nothing, "LE_V2_Exception_8"), CInt(value), GetType(Infragistics.Win.DefaultableBoolean))
                End If

                Me.allowCloseValue = value
                ' Raised only after the field has changed, so listeners see the new value.
                Me.NotifyPropChange(TabbedMdiPropertyIds.AllowClose)
            End Set
        End Property

        ''' <summary>
        '''   Returns true if this property is not defaulted.
        ''' </summary>
        Public Function ShouldSerializeAllowClose() As Boolean
            ' Default is the only value not persisted; an explicit True or False is written by
            ' both design-time and binary serialization.
            Return Me.AllowClose <> DefaultableBoolean.Default
        End Function

        ''' <summary>
        '''   Resets this property to its default value.
        ''' </summary>
        Public Sub ResetAllowClose()
            ' Goes through the setter, so it notifies only if the value was not already Default.
            Me.AllowClose = DefaultableBoolean.Default
        End Sub

#End Region

#Region " HotTrack"

        ''' <summary>
        ''' Property : controls hot track tab appearance.
        ''' </summary>
        <LocalizedCategory("LC_Behavior")> _
        <LocalizedDescription("LD_MdiTabSettings_P_HotTrack")> _
        Public Property HotTrack() As DefaultableBoolean
            Get
                Return Me.hotTrackValue
            End Get

            Set(ByVal value As DefaultableBoolean)
                ' Unchanged values return before validation and raise nothing.
                If Me.hotTrackValue = value Then
                    Return
                End If

                ' Same membership check as AllowClose, against DefaultableBoolean.
                If Not System.Enum.IsDefined(GetType(DefaultableBoolean), value) Then
                    Throw New InvalidEnumArgumentException(SR.GetString(Nothing, "LE_V2_Exception_8"), CInt(value), GetType(Infragistics.Win.DefaultableBoolean))
                End If

                Me.hotTrackValue = value
                Me.NotifyPropChange(TabbedMdiPropertyIds.HotTrack)
            End Set
        End Property

        ''' <summary>
        '''   Returns true if this property is not defaulted.
        ''' </summary>
        Public Function ShouldSerializeHotTrack() As Boolean
            ' Persisted only when set explicitly to True or False.
            Return Me.HotTrack <> DefaultableBoolean.Default
        End Function

        ''' <summary>
        '''   Resets this property to its default value.
        ''' </summary>
        Public Sub ResetHotTrack()
            ' Through the setter, so it is silent when already Default.
            Me.HotTrack = DefaultableBoolean.Default
        End Sub
#End Region

#Region "AllowDrag"

        ''' <summary>
        ''' Property : Controls if tabs can be dragged or not.
        ''' </summary>
        <LocalizedDescription("LD_MdiTabSettings_P_AllowDrag")> _
        <LocalizedCategory("LC_Behavior")> _
        Public Property AllowDrag() As MdiTabDragStyle
            Get
                Return Me.allowDragValue
            End Get

            Set(ByVal value As MdiTabDragStyle)
                ' Unchanged values return early, before validation.
                If Me.allowDragValue = value Then
                    Return
                End If

                ' Validates against MdiTabDragStyle members rather than DefaultableBoolean.
                If Not System.Enum.IsDefined(GetType(MdiTabDragStyle), value) Then
                    Throw New InvalidEnumArgumentException(SR.GetString(Nothing, "LE_V2_Exception_8"), CInt(value), GetType(MdiTabDragStyle))
                End If

                Me.allowDragValue = value
                Me.NotifyPropChange(TabbedMdiPropertyIds.AllowDrag)
            End Set
        End Property

        ''' <summary>
        ''' Design-time hook found by naming convention; the aggregate ShouldSerialize and the
        ''' binary writer also consult it.
        ''' </summary>
        Public Function ShouldSerializeAllowDrag() As Boolean
            Return Me.AllowDrag <> MdiTabDragStyle.Default
        End Function

        ''' <summary>
        ''' Through the setter, so it is silent when already Default.
        ''' </summary>
        Public Sub ResetAllowDrag()
            Me.AllowDrag = MdiTabDragStyle.Default
        End Sub

#End Region

#Region " TabCloseAction"

        ''' <summary>
        ''' Property : controls behavior tab can be closed by user.
        ''' </summary>
        <LocalizedCategory("LC_Behavior")> _
        <LocalizedDescription("LD_MdiTabSettings_P_TabCloseAction")> _
        Public Property TabCloseAction() As MdiTabCloseAction
            Get
                Return Me.tabCloseActionValue
            End Get

            Set(ByVal value As MdiTabCloseAction)
                ' Unchanged values return early without a notification.
                If Me.tabCloseActionValue = value Then
                    Return
                End If

                ' Rejects integers cast to MdiTabCloseAction that name no member.
                If Not System.Enum.IsDefined(GetType(MdiTabCloseAction), value) Then
                    Throw New InvalidEnumArgumentException(SR.GetString(Nothing, "LE_V2_Exception_8"), CInt(value), GetType(MdiTabCloseAction))
                End If

                Me.tabCloseActionValue = value
                Me.NotifyPropChange(TabbedMdiPropertyIds.TabCloseAction)
            End Set
        End Property

        ''' <summary>
        '''   Returns true if this property is not defaulted.
        ''' </summary>
        Public Function ShouldSerializeTabCloseAction() As Boolean
            ' Any member other than Default is persisted.
            Return Me.TabCloseAction <> MdiTabCloseAction.Default
        End Function

        ''' <summary>
        '''   Resets this property to its default value.
        ''' </summary>
        Public Sub ResetTabCloseAction()
            ' Through the setter, so it notifies only on an actual change.
            Me.TabCloseAction = MdiTabCloseAction.Default
        End Sub
#End Region

#Region " TabWidth"

        ''' <summary>
        ''' Property : controls tab width.
        ''' </summary>
        <LocalizedCategory("LC_Appearance")> _
        <LocalizedDescription("LD_MdiTabSettings_P_TabWidth")> _
        Public Property TabWidth() As Integer
            Get
                Return Me.tabWidthValue
            End Get

            Set(ByVal value As Integer)
                ' An unchanged width returns early, before the range check.
                If Me.tabWidthValue = value Then
                    Return
                End If
                ' Anything below -1 throws. For example, -1 is accepted as the unset sentinel, 0
                ' and 120 are accepted as explicit widths, and -2 throws
                ' ArgumentOutOfRangeException.
                If value < MdiTabSettings.TabWidthDefault Then
                    Throw New ArgumentOutOfRangeException(SR.GetString(Nothing, "LE_V2_Exception_8"), CObj(value), SR.GetString(Nothing, "LE_V2_Exception_27"))
                End If
                Me.tabWidthValue = value
                Me.NotifyPropChange(TabbedMdiPropertyIds.TabWidth)
            End Set
        End Property

        ''' <summary>
        '''   Returns true if this property is not defaulted.
        ''' </summary>
        Public Function ShouldSerializeTabWidth() As Boolean
            ' Only -1 counts as default, so a width of 0 is persisted.
            Return Me.TabWidth <> MdiTabSettings.TabWidthDefault
        End Function

        ''' <summary>
        '''   Resets this property to its default value.
        ''' </summary>
        Public Sub ResetTabWidth()
            ' Through the setter, so a notification is raised only if a width had been set.
            Me.TabWidth = MdiTabSettings.TabWidthDefault
        End Sub

#End Region

#Region " DisplayFormIcon"

        ''' <summary>
        ''' Property : controls whether Form icon is displayed in MdiTab.
        ''' </summary>
        ''' <seealso cref="MdiTabSettings.TabWidth"></seealso>
        <LocalizedCategory("LC_Behavior")> _
        <LocalizedDescription("LD_MdiTabSettings_P_DisplayFormIcon")> _
        Public Property DisplayFormIcon() As DefaultableBoolean
            Get
                Return Me.displayFormIconValue
            End Get

            Set(ByVal value As DefaultableBoolean)
                ' Unchanged values return before validation.
                If Me.displayFormIconValue = value Then
                    Return
                End If

                ' Same DefaultableBoolean membership check as the other boolean-style options.
                If Not System.Enum.IsDefined(GetType(DefaultableBoolean), value) Then
                    Throw New InvalidEnumArgumentException(SR.GetString(Nothing, "LE_V2_Exception_8"), CInt(value), GetType(DefaultableBoolean))
                End If

                Me.displayFormIconValue = value
                Me.NotifyPropChange(TabbedMdiPropertyIds.DisplayFormIcon)
            End Set
        End Property

        ''' <summary>
        '''   Returns true if this property is not defaulted.
        ''' </summary>
        Public Function ShouldSerializeDisplayFormIcon() As Boolean
            ' Persisted only when set explicitly to True or False.
            Return Me.DisplayFormIcon <> DefaultableBoolean.Default
        End Function

        ''' <summary>
        '''   Resets this property to its default value.
        ''' </summary>
        Public Sub ResetDisplayFormIcon()
            ' Through the setter, so it is silent when already Default.
            Me.DisplayFormIcon = DefaultableBoolean.Default
        End Sub

#End Region

#Region "ForceSerialization"

        ''' <summary>
        ''' Used to force serialization of MdiTabSettings during design time.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        <EditorBrowsable(EditorBrowsableState.Never)> _
        <Browsable(False)> _
        <DefaultValue(False)> _
        Public Property ForceSerialization() As Boolean
            Get

                ' The getter returns True only in a narrow case: a manager is reachable, it is in
                ' design mode, this instance is the manager's own TabSettings, the manager carries
                ' an InheritanceAttribute, and that attribute's level is Inherited.
                Dim tabbedMdiManager As UltraTabbedMdiManager = Me.Manager

                If Not tabbedMdiManager Is Nothing AndAlso _
                   tabbedMdiManager.IsDesignMode AndAlso _
                   Object.ReferenceEquals(Me, tabbedMdiManager.TabSettings) Then

                    Dim attribute As InheritanceAttribute = Utilities.GetInheritanceAttribute(tabbedMdiManager)
                    If Not attribute Is Nothing Then
                        If attribute.InheritanceLevel = InheritanceLevel.Inherited Then
                            ' Inverts the aggregate check. An inherited manager whose settings are
                            ' all at defaults yields True, so this property differs from its
                            ' DefaultValue and is written; any non-default setting yields False.
                            Return Not Me.ShouldSerialize()
                        End If
                    End If

                End If
                ' Every other case answers False, including run time and tab-group or tab owners.
                ' False matches DefaultValue(False), so nothing is emitted for it.
                Return False
            End Get
            Set(ByVal Value As Boolean)
            End Set
        End Property

#End Region

#End Region ' Propeties

#Region "ShouldSerialize / Reset"

        Public Function ShouldSerialize() As Boolean

            ' True as soon as any single setting differs from its default. OrElse stops at the
            ' first True, so the order only affects how many checks run, not the result.
            Return Me.ShouldSerializeTag() OrElse _
                    Me.ShouldSerializeAllowClose() OrElse _
                    Me.ShouldSerializeAllowDrag() OrElse _
                    Me.ShouldSerializeHotTrack() OrElse _
                    Me.ShouldSerializeTabCloseAction() OrElse _
                    Me.ShouldSerializeTabWidth() OrElse _
                    Me.ShouldSerializeActiveTabAppearance() OrElse _
                    Me.ShouldSerializeHotTrackTabAppearance() OrElse _
                    Me.ShouldSerializeTabAppearance() OrElse _
                    Me.ShouldSerializeDisplayFormIcon() OrElse _
                    Me.ShouldSerializeSelectedTabAppearance()

        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub Reset()

            ' Resets the four appearances first, then the tag, then the six scalar options. Each
            ' reset is individually guarded, so only settings that actually change notify; with
            ' only TabWidth set to 80, ResetTabWidth is the only option or appearance reset that
            ' raises a notification.
            Me.ResetActiveTabAppearance()
            Me.ResetHotTrackTabAppearance()
            Me.ResetTabAppearance()
            Me.ResetSelectedTabAppearance()
            Me.ResetTag()
            Me.ResetAllowClose()
            Me.ResetAllowDrag()
            Me.ResetHotTrack()
            Me.ResetTabCloseAction()
            Me.ResetTabWidth()
            Me.ResetDisplayFormIcon()

        End Sub

#End Region

#Region "ToString"

        Public Overrides Function ToString() As String
            ' Returns an empty string for every instance, whatever settings it holds.
            Return String.Empty
        End Function

#End Region

#Region " Methods "

#Region " Overrides "

        Friend Sub InitializeOwner(ByVal owner As Object)
            ' Assigning the current owner again returns early. A new owner changes what Manager
            ' resolves to; the holders' Collection is refreshed against it on the next appearance
            ' read.
            If owner Is Me.owner Then Return

            Dim oldOwner As Object = Me.owner

            Me.owner = owner

        End Sub  'InitializeOwner


        ''' <summary>
        ''' Copies the properties of the passed-in object into this instance. 
        ''' </summary>
        ''' <param name="source">The source instance to copy from.</param>
        Friend Sub InitializeFrom(ByVal source As MdiTabSettings)
            ' Starts from defaults so that any setting the source lacks ends up cleared. Reset
            ' goes through the guarded resets, so this step can raise notifications for the old
            ' values.
            Me.Reset()
            ' A Nothing source leaves this instance fully reset.
            If source Is Nothing Then
                Return
            End If

            If source.HasActiveTabAppearance Then
                ' The property is read only to force the holder into existence, hooked to the
                ' change handler and pointed at the manager's Appearances, before copying into it.
                Dim ignored As AppearanceBase = Me.ActiveTabAppearance
                ' Copies from the source's holder field directly, so reading the source does not
                ' create holders on it.
                Me.activeTabAppearanceHolder.InitializeFrom(source.activeTabAppearanceHolder)
            ElseIf Me.HasActiveTabAppearance Then
                ' Clears a locally held appearance when the source has none.
                Me.activeTabAppearanceHolder.Reset()
            End If

            If source.HasHotTrackTabAppearance Then
                Dim ignored As AppearanceBase = Me.HotTrackTabAppearance
                Me.hotTrackTabAppearanceHolder.InitializeFrom(source.hotTrackTabAppearanceHolder)
            ElseIf Me.HasHotTrackTabAppearance Then
                Me.hotTrackTabAppearanceHolder.Reset()
            End If

            If source.HasSelectedTabAppearance Then
                Dim ignored As AppearanceBase = Me.SelectedTabAppearance
                Me.selectedTabAppearanceHolder.InitializeFrom(source.selectedTabAppearanceHolder)
            ElseIf Me.HasSelectedTabAppearance Then
                Me.selectedTabAppearanceHolder.Reset()
            End If

            If source.HasTabAppearance Then
                Dim ignored As AppearanceBase = Me.TabAppearance
                Me.tabAppearanceHolder.InitializeFrom(source.tabAppearanceHolder)
            ElseIf Me.HasTabAppearance Then
                Me.tabAppearanceHolder.Reset()
            End If

            ' Scalar options are copied straight into the fields, bypassing the setters. No enum
            ' or range validation runs, and no per-property notification is raised for them.
            Me.allowCloseValue = source.AllowClose
            Me.allowDragValue = source.AllowDrag
            Me.hotTrackValue = source.HotTrack
            Me.tabWidthValue = source.TabWidth
            Me.tabCloseActionValue = source.TabCloseAction
            ' Read from the source's field rather than its property; for this option both hold the
            ' same value.
            Me.displayFormIconValue = source.displayFormIconValue

            ' The tag is taken only when the source would serialize it; otherwise it is cleared to
            ' Nothing.
            If source.ShouldSerializeTag Then
                Me.tagValue = source.Tag
            Else
                Me.tagValue = Nothing
            End If
        End Sub


        ''' <summary>
        '''    Disposes this object by removing all references.
        ''' </summary>
        ''' <remarks>Dispose is called by the UltraTabbedMdiManager's Dispose method.</remarks>
        Protected Overrides Sub OnDispose()

            ' Drops the owner first, so Manager returns Nothing from here on.
            Me.owner = Nothing

            If Not Me.activeTabAppearanceHolder Is Nothing Then
                ' Each holder is unhooked before it is reset and released, so this instance's
                ' handler stops receiving changes from it.
                RemoveHandler Me.activeTabAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                Me.activeTabAppearanceHolder.Reset()
                Me.activeTabAppearanceHolder = Nothing
            End If

            If Not Me.hotTrackTabAppearanceHolder Is Nothing Then
                RemoveHandler Me.hotTrackTabAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                Me.hotTrackTabAppearanceHolder.Reset()
                Me.hotTrackTabAppearanceHolder = Nothing
            End If

            If Not Me.tabAppearanceHolder Is Nothing Then
                RemoveHandler Me.tabAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                Me.tabAppearanceHolder.Reset()
                Me.tabAppearanceHolder = Nothing
            End If

            If Not Me.selectedTabAppearanceHolder Is Nothing Then
                RemoveHandler Me.selectedTabAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                Me.selectedTabAppearanceHolder.Reset()
                Me.selectedTabAppearanceHolder = Nothing

            End If

            ' The base OnDispose runs last, after every holder has been unhooked and released.
            MyBase.OnDispose()
        End Sub 'OnDispose


        ''' <summary>
        ''' Called during serialization to allow derived classes to add their own data.
        ''' </summary>
        Protected Overridable Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        End Sub


        ''' <summary>
        '''   Called by the OnDeserialization method to allow any derived
        '''   classes to get the OnDeserialization method.
        ''' </summary>
        Protected Overridable Sub OnDeserialization(ByVal sender As Object)
        End Sub


        ''' <summary>
        '''   Called when an object implementing IserializationCallback has been
        '''   deserialized.
        ''' </summary>        
        Private Sub IDeserializationCallback_OnDeserialization(ByVal sender As Object) Implements IDeserializationCallback.OnDeserialization

            ' Reattaches the change handler to each holder restored by the deserialization
            ' constructor, which created them without handlers. Holders that were not in the
            ' stream stay Nothing and are created lazily later.
            If Not Me.activeTabAppearanceHolder Is Nothing Then
                AddHandler Me.activeTabAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            If Not Me.hotTrackTabAppearanceHolder Is Nothing Then
                AddHandler Me.hotTrackTabAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            If Not Me.tabAppearanceHolder Is Nothing Then
                AddHandler Me.tabAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            If Not Me.selectedTabAppearanceHolder Is Nothing Then
                AddHandler Me.selectedTabAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            ' The derived-class hook runs last, after all four holders are wired.
            Me.OnDeserialization(sender)
        End Sub


        ''' <summary>
        ''' Sub object property changes are passed through here
        ''' </summary>
        ''' <param name="propChange"></param>
        Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As PropChangeInfo)
            ' Routes a nested appearance change to its property id by comparing the source with
            ' each holder's RootAppearance. The first match wins, and the Has checks skip holders
            ' with no assigned appearance.
            If HasActiveTabAppearance AndAlso propChange.Source Is activeTabAppearanceHolder.RootAppearance Then
                Me.NotifyPropChange(TabbedMdiPropertyIds.ActiveTabAppearance, propChange)
            ElseIf HasHotTrackTabAppearance AndAlso propChange.Source Is hotTrackTabAppearanceHolder.RootAppearance Then
                Me.NotifyPropChange(TabbedMdiPropertyIds.HotTrackTabAppearance, propChange)
            ElseIf HasTabAppearance AndAlso propChange.Source Is tabAppearanceHolder.RootAppearance Then
                Me.NotifyPropChange(TabbedMdiPropertyIds.TabAppearance, propChange)
            ElseIf HasSelectedTabAppearance AndAlso propChange.Source Is selectedTabAppearanceHolder.RootAppearance Then
                Me.NotifyPropChange(TabbedMdiPropertyIds.SelectedTabAppearance, propChange)
            End If

            ' The base handler runs in every case, whether or not one of the four appearances
            ' matched.
            MyBase.OnSubObjectPropChanged(propChange)
        End Sub

#End Region

#Region " ISerializable "

        ''' <summary>
        ''' Writes only settings that differ from their defaults, under the same names the
        ''' deserialization constructor matches; omitted entries fall back to field defaults on
        ''' read. An instance with only AllowDrag changed produces one entry from this method, plus
        ''' any tag or derived-class entries.
        ''' </summary>
        Private Sub ISerializable_GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData

            ' Appearance entries store the holder object itself, which the constructor reads back
            ' as an AppearanceHolder.
            If Me.ShouldSerializeActiveTabAppearance() Then
                Utils.SerializeProperty(info, "ActiveTabAppearance", Me.activeTabAppearanceHolder)
            End If

            If Me.ShouldSerializeAllowClose() Then
                Utils.SerializeProperty(info, "AllowClose", Me.allowCloseValue)
            End If

            If Me.ShouldSerializeAllowDrag() Then
                Utils.SerializeProperty(info, "AllowDrag", Me.allowDragValue)
            End If

            If Me.ShouldSerializeDisplayFormIcon() Then
                Utils.SerializeProperty(info, "DisplayFormIcon", Me.displayFormIconValue)
            End If

            If Me.ShouldSerializeHotTrack() Then
                Utils.SerializeProperty(info, "HotTrack", Me.hotTrackValue)
            End If

            If Me.ShouldSerializeHotTrackTabAppearance() Then
                Utils.SerializeProperty(info, "HotTrackTabAppearance", Me.hotTrackTabAppearanceHolder)
            End If

            If Me.ShouldSerializeSelectedTabAppearance() Then
                Utils.SerializeProperty(info, "SelectedTabAppearance", Me.selectedTabAppearanceHolder)
            End If

            If Me.ShouldSerializeTabAppearance() Then
                Utils.SerializeProperty(info, "TabAppearance", Me.tabAppearanceHolder)
            End If

            If Me.ShouldSerializeTabCloseAction() Then
                Utils.SerializeProperty(info, "TabCloseAction", Me.tabCloseActionValue)
            End If

            If Me.ShouldSerializeTabWidth() Then
                Utils.SerializeProperty(info, "TabWidth", Me.tabWidthValue)
            End If

            If Me.ShouldSerializeTag() Then
                Me.SerializeTag(info)
            End If

            ' Derived classes append their own entries after the base ones through the overridable
            ' GetObjectData.
            Me.GetObjectData(info, context)
        End Sub

#End Region

#End Region

#Region "Private Members"

        ''' <summary>
        ''' The four holders stay Nothing until their property is first read or assigned, or until
        ''' deserialization restores them. Code that reads the fields directly checks for Nothing
        ''' first.
        ''' </summary>
        Private activeTabAppearanceHolder As AppearanceHolder = Nothing
        Private hotTrackTabAppearanceHolder As AppearanceHolder = Nothing
        Private selectedTabAppearanceHolder As AppearanceHolder = Nothing
        Private tabAppearanceHolder As AppearanceHolder = Nothing
        ''' <summary>
        ''' The enum options start at their Default members, which are exactly what the
        ''' ShouldSerialize checks compare against.
        ''' </summary>
        Private allowCloseValue As DefaultableBoolean = DefaultableBoolean.Default
        Private hotTrackValue As DefaultableBoolean = DefaultableBoolean.Default
        Private allowDragValue As MdiTabDragStyle = MdiTabDragStyle.Default
        Private tabCloseActionValue As MdiTabCloseAction = MdiTabCloseAction.Default
        ''' <summary>
        ''' Starts at the -1 sentinel, so a fresh instance persists no width.
        ''' </summary>
        Private tabWidthValue As Integer = MdiTabSettings.TabWidthDefault
        Private displayFormIconValue As DefaultableBoolean = DefaultableBoolean.Default
        ''' <summary>
        ''' The manager, a tab group or a tab, as resolved by Manager; Nothing after OnDispose.
        ''' </summary>
        Private owner As Object = Nothing
#End Region ' Private Members

    End Class
End Namespace
