Imports System
Imports System.Runtime.Serialization
Imports System.ComponentModel
Imports Infragistics.Shared
Imports Infragistics.Shared.Serialization
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinExplorerBar

#Region "UltraExplorerBarItemAppearances"
Namespace Infragistics.Win.UltraWinExplorerBar
    ''' <summary>
    ''' Holds an item settings object's five appearances, each in a holder created lazily. While a
    ''' bar is reachable, each holder is bound to the bar's Appearances collection. A change in a
    ''' holder's root appearance is raised as a prop change under the matching PropertyIds value.
    ''' </summary>
    <Serializable(), TypeConverter(GetType(ExpandableObjectConverter))> Public Class UltraExplorerBarItemAppearances
        Inherits Infragistics.Shared.SubObjectBase
        Implements ISerializable

#Region "Private Members"

        ''' <summary>
        ''' The item settings that own these appearances. ExplorerBar reads the bar through it, and
        ''' Item reads through it with no Nothing check, so Item needs owner settings assigned
        ''' first. It stays Nothing after the parameterless constructor until Initialize sets it.
        ''' </summary>
        Private ownerSettings As UltraExplorerBarItemSettings = Nothing
        ''' <summary>
        ''' Each of the five holders stays Nothing until its property getter or setter first runs,
        ''' or until the deserialization constructor reads it from the stream. The Has,
        ''' ShouldSerialize and Reset members treat a Nothing holder like a holder with no
        ''' appearance, and none of them creates a holder.
        ''' </summary>
        Private activeAppearanceHolder As AppearanceHolder = Nothing
        Private appearanceHolder As AppearanceHolder = Nothing
        Private editAppearanceHolder As AppearanceHolder = Nothing
        Private hotTrackAppearanceHolder As AppearanceHolder = Nothing
        Private checkedAppearanceHolder As AppearanceHolder = Nothing
        ''' <summary>
        ''' True only inside InitializeFrom. It stops the setters from raising prop changes.
        ''' </summary>
        Private isInitializing As Boolean = False

#End Region 'Private Members

#Region "Constructor / Deserialization"

        ''' <summary>
        ''' Used by Clone. Without owner settings, ExplorerBar is Nothing until Initialize is
        ''' called.
        ''' </summary>
        Friend Sub New()

        End Sub 'New 

        Friend Sub New(ByVal itemSettings As UltraExplorerBarItemSettings)
            ' Only the owner is stored and no holder is made here. Each holder is created on its
            ' first read or set, and bound to the bar's Appearances then if the owner's
            ' ExplorerBar is not Nothing.
            Me.ownerSettings = itemSettings
        End Sub 'New 


        ''' <summary>
        ''' Entries are matched by name and unknown names are ignored. An appearance absent from the
        ''' stream leaves its holder Nothing, so its Has property is False. Holders read here get no
        ''' change handler and no collection until Initialize runs.
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            ' One entry variable is reused for every pass of the loop below.
            Dim de As SerializationEntry
            Dim serEnum As SerializationInfoEnumerator = info.GetEnumerator()

            ' Entries are visited in stream order. Each case simply assigns its field, so if a
            ' name appeared twice the later value would be kept.
            While serEnum.MoveNext
                de = serEnum.Current

                Select Case de.Name

                    Case "ActiveAppearance"
                        ' Each appearance case casts the deserialized value to AppearanceHolder
                        ' and stores it straight into the field. This bypasses the property
                        ' setters, so no notification is raised and no handler is attached at this
                        ' point.
                        Me.activeAppearanceHolder = CType(Utils.DeserializeProperty(de, GetType(AppearanceHolder), Nothing), AppearanceHolder)
                    Case "Appearance"
                        Me.appearanceHolder = CType(Utils.DeserializeProperty(de, GetType(AppearanceHolder), Nothing), AppearanceHolder)
                    Case "EditAppearance"
                        Me.editAppearanceHolder = CType(Utils.DeserializeProperty(de, GetType(AppearanceHolder), Nothing), AppearanceHolder)
                    Case "HotTrackAppearance"
                        Me.hotTrackAppearanceHolder = CType(Utils.DeserializeProperty(de, GetType(AppearanceHolder), Nothing), AppearanceHolder)
                    Case "CheckedAppearance"
                        Me.checkedAppearanceHolder = CType(Utils.DeserializeProperty(de, GetType(AppearanceHolder), Nothing), AppearanceHolder)
                    ' The tag entry's name comes from the base class constant, and reading it is
                    ' left to the base DeserializeTag.
                    Case TagSerializationName
                        Me.DeserializeTag(de)
                End Select
            End While
        End Sub 'New

        ''' <summary>
        ''' Writes only the holders that have something to save. The names must match the cases in
        ''' the deserialization constructor.
        ''' </summary>
        Private Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData

            ' Each check goes through the Has property, so a holder that is Nothing is never
            ' touched. An appearance that was never set, or was reset, is left out of the stream
            ' and comes back as a Nothing holder when read.
            If Me.ShouldSerializeActiveAppearance() Then
                Utils.SerializeProperty(info, "ActiveAppearance", Me.activeAppearanceHolder)
            End If
            If Me.ShouldSerializeAppearance() Then
                Utils.SerializeProperty(info, "Appearance", Me.appearanceHolder)
            End If
            If Me.ShouldSerializeEditAppearance() Then
                Utils.SerializeProperty(info, "EditAppearance", Me.editAppearanceHolder)
            End If
            If Me.ShouldSerializeHotTrackAppearance() Then
                Utils.SerializeProperty(info, "HotTrackAppearance", Me.hotTrackAppearanceHolder)
            End If
            If Me.ShouldSerializeCheckedAppearance() Then
                Utils.SerializeProperty(info, "CheckedAppearance", Me.checkedAppearanceHolder)
            End If
            ' The tag is handed to the base class on every call, and whether anything is written
            ' is decided there.
            Me.SerializeTag(info)

        End Sub 'GetObjectData 

#End Region 'Constructor / Deserialization

#Region "Event handler OnSubObjectPropChanged"
        ''' <summary>
        ''' Holders subscribed through SubObjectPropChangeHandler in the getters, setters and
        ''' Initialize report here. Each Has check comes before its holder is read, so a missing
        ''' holder is never dereferenced and an empty holder is never matched.
        ''' </summary>
        Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As Infragistics.Shared.PropChangeInfo)
            ' The source is matched against each root appearance by reference, in this order, and
            ' the first match wins. Changes from any other source raise no notification here.
            If Me.HasAppearance AndAlso DirectCast(Me.appearanceHolder.RootAppearance, Object) Is propChange.Source Then
                ' The incoming change is passed on with the item-level id, so a listener on this
                ' object learns which of the five appearances it came from.
                Me.NotifyPropChange(Infragistics.Win.UltraWinExplorerBar.PropertyIds.Appearance, propChange)
            ElseIf Me.HasActiveAppearance AndAlso DirectCast(Me.activeAppearanceHolder.RootAppearance, Object) Is propChange.Source Then
                Me.NotifyPropChange(Infragistics.Win.UltraWinExplorerBar.PropertyIds.ActiveAppearance, propChange)
            ElseIf Me.HasEditAppearance AndAlso DirectCast(Me.editAppearanceHolder.RootAppearance, Object) Is propChange.Source Then
                Me.NotifyPropChange(Infragistics.Win.UltraWinExplorerBar.PropertyIds.EditAppearance, propChange)
            ElseIf Me.HasHotTrackAppearance AndAlso DirectCast(Me.hotTrackAppearanceHolder.RootAppearance, Object) Is propChange.Source Then
                Me.NotifyPropChange(Infragistics.Win.UltraWinExplorerBar.PropertyIds.HotTrackAppearance, propChange)
            ElseIf Me.HasCheckedAppearance AndAlso DirectCast(Me.checkedAppearanceHolder.RootAppearance, Object) Is propChange.Source Then
                Me.NotifyPropChange(Infragistics.Win.UltraWinExplorerBar.PropertyIds.CheckedAppearance, propChange)
            End If
        End Sub 'OnSubObjectPropChanged
#End Region 'Event handler OnSubObjectPropChanged

#Region "Help function for ToString( implementation "

        Public Overrides Function ToString() As String
            ' Empty text, so an expandable property grid entry shows no value beside this object.
            Return String.Empty
        End Function

#End Region 'Help function for ToString( implementation 

#Region "Property - Appearance (Base)"
        '		
        <LocalizedDescription("LD_UltraExplorerBarItemAppearances_P_Appearance"), LocalizedCategory("LC_Appearance"), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property Appearance() As AppearanceBase
            Get
                ' The holder is created on first read and subscribed, and it is re-bound to the
                ' bar's collection on every read.
                If Me.appearanceHolder Is Nothing Then
                    ' A fresh holder starts with no collection. The check below binds it only if a
                    ' bar is reachable at this moment.
                    Me.appearanceHolder = New AppearanceHolder()
                    ' Without this subscription, edits made through the returned appearance would
                    ' not reach OnSubObjectPropChanged and no prop change would be raised for
                    ' them.
                    AddHandler Me.appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
                If Not Me.ExplorerBar Is Nothing Then
                    ' Binding on each read lets a holder created while no bar was reachable pick
                    ' up the bar's collection on a later read, once the owner has a bar.
                    Me.appearanceHolder.Collection = Me.ExplorerBar.Appearances
                End If

                Return Me.appearanceHolder.Appearance
            End Get

            Set(ByVal Value As AppearanceBase)
                ' Assigning the instance already held does nothing and raises no notification.
                If Me.appearanceHolder Is Nothing OrElse Not Me.appearanceHolder.HasAppearance OrElse DirectCast(Value, Object) IsNot Me.appearanceHolder.Appearance Then
                    ' Example: with no holder, or a holder that holds nothing, the body runs even
                    ' when Value is Nothing. With a holder holding appearance A, assigning A again
                    ' skips everything, while assigning B replaces it and notifies.
                    If Me.appearanceHolder Is Nothing Then
                        Me.appearanceHolder = New AppearanceHolder()
                        AddHandler Me.appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If

                    If Not Me.ExplorerBar Is Nothing Then
                        ' The collection is bound before the value is stored, so the holder
                        ' already has the bar's collection when it takes the new appearance.
                        Me.appearanceHolder.Collection = Me.ExplorerBar.Appearances
                    End If


                    Me.appearanceHolder.Appearance = Value

                    ' No notification is raised while InitializeFrom copies values.
                    If Not Me.isInitializing Then
                        Me.NotifyPropChange(Infragistics.Win.UltraWinExplorerBar.PropertyIds.Appearance)
                    End If
                End If
            End Set
        End Property
        '		
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Public ReadOnly Property HasAppearance() As Boolean
            Get
                ' True only when the holder exists and holds an appearance.
                Return Not Me.appearanceHolder Is Nothing AndAlso Me.appearanceHolder.HasAppearance
            End Get
        End Property
        '		
        Protected Function ShouldSerializeAppearance() As Boolean
            ' Saved only when an appearance is held and its holder reports something to save.
            Return Me.HasAppearance AndAlso Me.appearanceHolder.ShouldSerialize()
        End Function
        '		
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetAppearance()
            ' Resetting when nothing is held raises no notification.
            If Me.HasAppearance Then
                ' The holder is reset in place rather than set to Nothing, so its subscription
                ' stays attached for later edits.
                Me.appearanceHolder.Reset()
                ' The notification follows the reset, so listeners see the cleared state.
                Me.NotifyPropChange(Infragistics.Win.UltraWinExplorerBar.PropertyIds.Appearance)
            End If
        End Sub

#End Region 'Property - Appearance (Base)

#Region "Property - ActiveAppearance (Base)"
        '		
        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_UltraExplorerBarItemAppearances_P_ActiveAppearance"), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property ActiveAppearance() As AppearanceBase
            Get
                ' Same create-and-bind-on-read rule as Appearance.
                If Me.activeAppearanceHolder Is Nothing Then
                    ' As with Appearance, the new holder is subscribed at once, so edits to the
                    ' returned appearance raise ActiveAppearance changes.
                    Me.activeAppearanceHolder = New AppearanceHolder()
                    AddHandler Me.activeAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
                If Not Me.ExplorerBar Is Nothing Then
                    ' Without a bar the holder stays unbound until a later read, a set or
                    ' Initialize binds it.
                    Me.activeAppearanceHolder.Collection = Me.ExplorerBar.Appearances
                End If

                Return Me.activeAppearanceHolder.Appearance
            End Get

            Set(ByVal Value As AppearanceBase)
                ' Same-instance assignments are ignored, as for Appearance.
                If Me.activeAppearanceHolder Is Nothing OrElse Not Me.activeAppearanceHolder.HasAppearance OrElse DirectCast(Value, Object) IsNot Me.activeAppearanceHolder.Appearance Then
                    If Me.activeAppearanceHolder Is Nothing Then
                        Me.activeAppearanceHolder = New AppearanceHolder()
                        ' A holder first created by the setter is subscribed here, so subscription
                        ' does not depend on the getter having run before.
                        AddHandler Me.activeAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If

                    If Not Me.ExplorerBar Is Nothing Then
                        Me.activeAppearanceHolder.Collection = Me.ExplorerBar.Appearances
                    End If


                    Me.activeAppearanceHolder.Appearance = Value

                    If Not Me.isInitializing Then
                        ' InitializeFrom assigns through this setter with isInitializing set, so
                        ' copying a source raises no ActiveAppearance change.
                        Me.NotifyPropChange(Infragistics.Win.UltraWinExplorerBar.PropertyIds.ActiveAppearance)
                    End If
                End If
            End Set
        End Property
        '		
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Public ReadOnly Property HasActiveAppearance() As Boolean
            Get
                ' False both when the holder was never created and when it exists but reports no
                ' appearance.
                Return Not Me.activeAppearanceHolder Is Nothing AndAlso Me.activeAppearanceHolder.HasAppearance
            End Get
        End Property
        '		
        Protected Function ShouldSerializeActiveAppearance() As Boolean
            ' The Has check comes first, so ShouldSerialize is never called on a Nothing holder.
            Return Me.HasActiveAppearance AndAlso Me.activeAppearanceHolder.ShouldSerialize()
        End Function

        '		
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetActiveAppearance()
            If Me.HasActiveAppearance Then
                ' Both steps run only when something is held, so resetting twice in a row notifies
                ' once.
                Me.activeAppearanceHolder.Reset()
                Me.NotifyPropChange(Infragistics.Win.UltraWinExplorerBar.PropertyIds.ActiveAppearance)
            End If
        End Sub

#End Region 'Property - ActiveAppearance (Base)

#Region "Property - EditAppearance (Base)"
        '		
        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_UltraExplorerBarItemAppearances_P_EditAppearance"), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property EditAppearance() As AppearanceBase
            Get
                ' Same create-and-bind-on-read rule as Appearance.
                If Me.editAppearanceHolder Is Nothing Then
                    Me.editAppearanceHolder = New AppearanceHolder()
                    ' The handler attached here routes later edits to the EditAppearance branch of
                    ' OnSubObjectPropChanged.
                    AddHandler Me.editAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
                If Not Me.ExplorerBar Is Nothing Then
                    Me.editAppearanceHolder.Collection = Me.ExplorerBar.Appearances
                End If

                ' By this point the holder exists, even when no bar is reachable.
                Return Me.editAppearanceHolder.Appearance
            End Get

            Set(ByVal Value As AppearanceBase)
                ' Same-instance assignments are ignored, as for Appearance.
                If Me.editAppearanceHolder Is Nothing OrElse Not Me.editAppearanceHolder.HasAppearance OrElse DirectCast(Value, Object) IsNot Me.editAppearanceHolder.Appearance Then
                    If Me.editAppearanceHolder Is Nothing Then
                        Me.editAppearanceHolder = New AppearanceHolder()
                        AddHandler Me.editAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If

                    If Not Me.ExplorerBar Is Nothing Then
                        Me.editAppearanceHolder.Collection = Me.ExplorerBar.Appearances
                    End If


                    ' As in the other setters, the value is stored only after the holder exists
                    ' and, where a bar is reachable, is bound to its collection.
                    Me.editAppearanceHolder.Appearance = Value

                    If Not Me.isInitializing Then
                        Me.NotifyPropChange(Infragistics.Win.UltraWinExplorerBar.PropertyIds.EditAppearance)
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Hidden from the designer and the property grid. It only reports state and is not itself
        ''' saved.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Public ReadOnly Property HasEditAppearance() As Boolean
            Get
                ' Same two-part test as the other Has properties: the holder is present and it
                ' reports an appearance.
                Return Not Me.editAppearanceHolder Is Nothing AndAlso Me.editAppearanceHolder.HasAppearance
            End Get
        End Property

        Protected Function ShouldSerializeEditAppearance() As Boolean
            ' Used both by GetObjectData and by ShouldSerialize, so the two agree on whether
            ' EditAppearance is written.
            Return Me.HasEditAppearance AndAlso Me.editAppearanceHolder.ShouldSerialize()
        End Function
        '		
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetEditAppearance()
            If Me.HasEditAppearance Then
                Me.editAppearanceHolder.Reset()
                ' Raised under EditAppearance only after the holder was reset.
                Me.NotifyPropChange(Infragistics.Win.UltraWinExplorerBar.PropertyIds.EditAppearance)
            End If
        End Sub

#End Region 'Property - EditAppearance (Base)


#Region "Property - HotTrackAppearance (Base)"
        '		
        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_UltraExplorerBarItemAppearances_P_HotTrackAppearance"), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property HotTrackAppearance() As AppearanceBase
            Get
                ' Same create-and-bind-on-read rule as Appearance.
                If Me.hotTrackAppearanceHolder Is Nothing Then
                    Me.hotTrackAppearanceHolder = New AppearanceHolder()
                    ' The handler routes later edits to the HotTrackAppearance branch of
                    ' OnSubObjectPropChanged.
                    AddHandler Me.hotTrackAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
                If Not Me.ExplorerBar Is Nothing Then
                    Me.hotTrackAppearanceHolder.Collection = Me.ExplorerBar.Appearances
                End If

                Return Me.hotTrackAppearanceHolder.Appearance
            End Get

            Set(ByVal Value As AppearanceBase)
                ' Same-instance assignments are ignored, as for Appearance.
                If Me.hotTrackAppearanceHolder Is Nothing OrElse Not Me.hotTrackAppearanceHolder.HasAppearance OrElse DirectCast(Value, Object) IsNot Me.hotTrackAppearanceHolder.Appearance Then
                    If Me.hotTrackAppearanceHolder Is Nothing Then
                        Me.hotTrackAppearanceHolder = New AppearanceHolder()
                        AddHandler Me.hotTrackAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If

                    If Not Me.ExplorerBar Is Nothing Then
                        Me.hotTrackAppearanceHolder.Collection = Me.ExplorerBar.Appearances
                    End If


                    ' Stored after binding, in the same order as the other four setters.
                    Me.hotTrackAppearanceHolder.Appearance = Value

                    If Not Me.isInitializing Then
                        ' Skipped while InitializeFrom copies a source's HotTrackAppearance.
                        Me.NotifyPropChange(Infragistics.Win.UltraWinExplorerBar.PropertyIds.HotTrackAppearance)
                    End If
                End If
            End Set
        End Property
        '		
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Public ReadOnly Property HasHotTrackAppearance() As Boolean
            Get
                Return Not Me.hotTrackAppearanceHolder Is Nothing AndAlso Me.hotTrackAppearanceHolder.HasAppearance
            End Get
        End Property
        '		
        Protected Function ShouldSerializeHotTrackAppearance() As Boolean
            ' Same guard order as the other ShouldSerialize helpers, with HasHotTrackAppearance
            ' checked first.
            Return Me.HasHotTrackAppearance AndAlso Me.hotTrackAppearanceHolder.ShouldSerialize()
        End Function
        '		
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetHotTrackAppearance()
            If Me.HasHotTrackAppearance Then
                Me.hotTrackAppearanceHolder.Reset()
                ' Notifies under HotTrackAppearance, the same id OnSubObjectPropChanged uses for
                ' changes inside this appearance.
                Me.NotifyPropChange(Infragistics.Win.UltraWinExplorerBar.PropertyIds.HotTrackAppearance)
            End If
        End Sub

#End Region 'Property - HotTrackAppearance (Base)


#Region "Property - CheckedAppearance (Base)"
        '		
        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_UltraExplorerBarItemAppearances_P_CheckedAppearance"), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property CheckedAppearance() As AppearanceBase
            Get
                ' Same create-and-bind-on-read rule as Appearance.
                If Me.checkedAppearanceHolder Is Nothing Then
                    Me.checkedAppearanceHolder = New AppearanceHolder()
                    ' Subscribed at creation like the other holders, so CheckedAppearance edits
                    ' are reported.
                    AddHandler Me.checkedAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
                If Not Me.ExplorerBar Is Nothing Then
                    ' Bound again on every read while a bar is reachable.
                    Me.checkedAppearanceHolder.Collection = Me.ExplorerBar.Appearances
                End If

                Return Me.checkedAppearanceHolder.Appearance
            End Get

            Set(ByVal Value As AppearanceBase)
                ' Same-instance assignments are ignored, as for Appearance.
                If Me.checkedAppearanceHolder Is Nothing OrElse Not Me.checkedAppearanceHolder.HasAppearance OrElse DirectCast(Value, Object) IsNot Me.checkedAppearanceHolder.Appearance Then
                    If Me.checkedAppearanceHolder Is Nothing Then
                        Me.checkedAppearanceHolder = New AppearanceHolder()
                        AddHandler Me.checkedAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If

                    If Not Me.ExplorerBar Is Nothing Then
                        Me.checkedAppearanceHolder.Collection = Me.ExplorerBar.Appearances
                    End If


                    ' Reached only when the holder is new, empty, or holds a different instance
                    ' than Value.
                    Me.checkedAppearanceHolder.Appearance = Value

                    If Not Me.isInitializing Then
                        ' Skipped while InitializeFrom copies a source's CheckedAppearance.
                        Me.NotifyPropChange(Infragistics.Win.UltraWinExplorerBar.PropertyIds.CheckedAppearance)
                    End If
                End If
            End Set
        End Property
        '		
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Public ReadOnly Property HasCheckedAppearance() As Boolean
            Get
                ' False when the holder is Nothing, so no holder is created just by asking.
                Return Not Me.checkedAppearanceHolder Is Nothing AndAlso Me.checkedAppearanceHolder.HasAppearance
            End Get
        End Property
        '		
        Protected Function ShouldSerializeCheckedAppearance() As Boolean
            Return Me.HasCheckedAppearance AndAlso Me.checkedAppearanceHolder.ShouldSerialize()
        End Function
        '		
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetCheckedAppearance()
            ' A CheckedAppearance that was never set raises nothing here.
            If Me.HasCheckedAppearance Then
                Me.checkedAppearanceHolder.Reset()
                Me.NotifyPropChange(Infragistics.Win.UltraWinExplorerBar.PropertyIds.CheckedAppearance)
            End If
        End Sub

#End Region 'Property - CheckedAppearance (Base)

#Region "Properties ItemSettings, Item, ExplorerBar"

        Friend ReadOnly Property ItemSettings() As Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarItemSettings
            Get
                ' Returns the stored owner as it is, Nothing for a copy not yet initialized.
                Return Me.ownerSettings
            End Get
        End Property

        Friend ReadOnly Property Item() As Infragistics.Win.UltraWinExplorerBar.UltraExplorerBarItem
            Get
                ' Reached through ItemSettings with no Nothing check, so owner settings must be
                ' assigned before this is read.
                Return Me.ItemSettings.Item
            End Get
        End Property

        ''' <summary>
        ''' Nothing until owner settings are assigned. Until then, holders are not bound to any
        ''' collection.
        ''' </summary>
        Friend ReadOnly Property ExplorerBar() As UltraExplorerBar
            Get
                ' Covers the cloned and deserialized cases where no owner has been set yet.
                If Me.ownerSettings Is Nothing Then
                    Return Nothing
                Else
                    ' The owner's bar may itself be Nothing, in which case the holders stay
                    ' unbound too.
                    Return Me.ownerSettings.ExplorerBar
                End If
            End Get
        End Property

#End Region 'Properties ItemSettings, Item, ExplorerBar

#Region "Reset"
        ''' <summary>
        ''' Each reset notifies only for an appearance that was held.
        ''' </summary>
        Public Overridable Sub Reset()
            ' Each reset below checks its own Has property first, so calling Reset on an object
            ' with no appearances raises no appearance notification.
            Me.ResetAppearance()
            Me.ResetActiveAppearance()
            Me.ResetEditAppearance()
            Me.ResetHotTrackAppearance()
            Me.ResetCheckedAppearance()
            ' The tag reset is left to the base class.
            Me.ResetTag()
        End Sub 'Reset
#End Region 'Reset

        ''' <summary>
        ''' True when any of the five appearances or the tag has something to save.
        ''' </summary>
        Protected Friend Overridable Function ShouldSerialize() As Boolean
            ' OrElse stops at the first True, so later holders are not asked once one has
            ' something to save.
            Return Me.ShouldSerializeAppearance() OrElse Me.ShouldSerializeActiveAppearance() OrElse Me.ShouldSerializeEditAppearance() OrElse Me.ShouldSerializeHotTrackAppearance() OrElse Me.ShouldSerializeCheckedAppearance() OrElse Me.ShouldSerializeTag()
        End Function 'ShouldSerialize 

#Region "Clone/InitializeFrom"
        ''' <summary>
        ''' The copy has no owner settings until Initialize is called. The tag is not part of the
        ''' copy.
        ''' </summary>
        Friend Function Clone() As UltraExplorerBarItemAppearances
            ' The parameterless constructor leaves the owner Nothing, so the setters that run
            ' during InitializeFrom find no bar and bind no collection.
            Dim newObj As New UltraExplorerBarItemAppearances()
            ' Copying runs with isInitializing set, so building the copy raises no prop change.
            newObj.InitializeFrom(Me)
            Return newObj
        End Function

        ''' <summary>
        ''' Binds and subscribes only the holders that already exist, and only when a bar is
        ''' reachable through the new owner. Holders created later are bound by the property
        ''' getters.
        ''' </summary>
        Friend Sub Initialize(ByVal itemSettings As UltraExplorerBarItemSettings)
            ' Stored first, so ExplorerBar below reads through the new owner.
            Me.ownerSettings = itemSettings

            ' With no reachable bar this method only records the owner, and existing holders stay
            ' unbound and gain no handler here.
            If Not Me.ExplorerBar Is Nothing Then
                If Not Me.appearanceHolder Is Nothing Then
                    Me.appearanceHolder.Collection = Me.ExplorerBar.Appearances
                    ' Holders read by the deserialization constructor get their only subscription
                    ' here. Holders created by a getter or setter were subscribed when made.
                    AddHandler Me.appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                If Not Me.activeAppearanceHolder Is Nothing Then
                    ' The same bind-then-subscribe step is repeated for each holder that exists.
                    Me.activeAppearanceHolder.Collection = Me.ExplorerBar.Appearances
                    AddHandler Me.activeAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                If Not Me.editAppearanceHolder Is Nothing Then
                    Me.editAppearanceHolder.Collection = Me.ExplorerBar.Appearances
                    AddHandler Me.editAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                If Not Me.hotTrackAppearanceHolder Is Nothing Then
                    Me.hotTrackAppearanceHolder.Collection = Me.ExplorerBar.Appearances
                    AddHandler Me.hotTrackAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                If Not Me.checkedAppearanceHolder Is Nothing Then
                    Me.checkedAppearanceHolder.Collection = Me.ExplorerBar.Appearances
                    AddHandler Me.checkedAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
            End If
        End Sub

        ''' <summary>
        ''' Copies only the appearances the source holds, each as a clone rather than the source's
        ''' instance. Appearances the source lacks are left as they are here.
        ''' </summary>
        Friend Sub InitializeFrom(ByVal source As UltraExplorerBarItemAppearances)
            ' Set before any copy, so each setter below skips its NotifyPropChange call.
            Me.isInitializing = True
            Try
                ' Initialize the appearance(s)
                '
                If source.HasAppearance Then
                    ' The clone goes through the Appearance setter, which creates and subscribes a
                    ' holder if none exists and binds it when a bar is reachable. Example: for an
                    ' object made by Clone, the owner is Nothing, so the holder takes the clone
                    ' but gets no collection until Initialize.
                    Me.Appearance = CType(source.Appearance.Clone(), Infragistics.Win.AppearanceBase)
                End If

                If source.HasActiveAppearance Then
                    ' HasActiveAppearance was checked first, so reading the source's getter here
                    ' finds an existing holder and does not create one on the source.
                    Me.ActiveAppearance = CType(source.ActiveAppearance.Clone(), Infragistics.Win.AppearanceBase)
                End If

                If source.HasEditAppearance Then
                    Me.EditAppearance = CType(source.EditAppearance.Clone(), Infragistics.Win.AppearanceBase)
                End If

                If source.HasHotTrackAppearance Then
                    Me.HotTrackAppearance = CType(source.HotTrackAppearance.Clone(), Infragistics.Win.AppearanceBase)
                End If

                If source.HasCheckedAppearance Then
                    ' Last of the five copies. The tag is not copied.
                    Me.CheckedAppearance = CType(source.CheckedAppearance.Clone(), Infragistics.Win.AppearanceBase)
                End If
            Finally
                ' Cleared in Finally, so later setter calls raise notifications again even if a
                ' clone throws.
                Me.isInitializing = False
            End Try
        End Sub

#End Region 'Clone/InitializeFrom

    End Class 'UltraExplorerBarItemAppearances

End Namespace 'Infragistics.Win.UltraWinExplorerBar
#End Region ' UltraExplorerBarItemAppearances
