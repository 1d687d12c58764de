' Holds per-group docking display options (caption and tab placement, tab sizing and style, close
' and pin button behavior, sliding-group button style and orientation, tab area appearance) and
' resolves them into effective values. GroupSettings stores raw values in which each enum's
' Default member means unset. It validates each enum on assignment, raises a property-change
' notification, and serializes only non-default values. GroupSettingsResolved checks a group's own
' GroupSettings first, then the manager's DefaultGroupSettings, then a fixed or layout-derived
' fallback. The tab area appearance lives in a lazily created AppearanceHolder whose change events
' are forwarded to the owning settings object and are resubscribed after deserialization.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Infragistics.Shared
Imports Infragistics.Shared.Serialization

Namespace Infragistics.Win.UltraWinDock

    ''' <summary>
    ''' Settings object held by a group pane, or used as the manager's DefaultGroupSettings. Every
    ''' enum field starts at its Default member, which GroupSettingsResolved treats as unset and
    ''' falls through.
    ''' </summary>
    <Serializable()>
    <TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))>
    Public Class GroupSettings
        Inherits Infragistics.Shared.SubObjectBase
        Implements ISerializable, IDeserializationCallback

#Region "Private variables"

        ''' <summary>
        ''' Owning dock manager. It is set through InitControl, cleared in OnDispose, and stays
        ''' Nothing until InitControl runs. It supplies the Appearances collection for the tab area
        ''' holder and the design-mode test in ForceSerialization.
        ''' </summary>
        Private manager As UltraDockManager = Nothing
        Private _captionLocation As Location = Location.Default
        Private _closeButtonBehavior As CloseButtonBehavior = Infragistics.Win.UltraWinDock.CloseButtonBehavior.Default
        Private _pinButtonBehavior As PinButtonBehavior = Infragistics.Win.UltraWinDock.PinButtonBehavior.Default
        Private _slidingGroupOrientation As DefaultableOrientation = DefaultableOrientation.Default
        Private _slidingGroupButtonStyle As UIElementButtonStyle = UIElementButtonStyle.Default
        ''' <summary>
        ''' Created lazily on first access of TabAreaAppearance, or restored by deserialization.
        ''' Nothing means no tab area appearance exists, which HasTabAreaAppearance reports as
        ''' False.
        ''' </summary>
        Private tabAreaAppearanceHolder As AppearanceHolder = Nothing
        Private _tabLocation As Location = Location.Default
        Private _tabSizing As UltraWinTabs.TabSizing = UltraWinTabs.TabSizing.Default
        Private _tabStyle As UltraWinTabs.TabStyle = UltraWinTabs.TabStyle.Default

#End Region ' Private Variables

#Region "Constructors"

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Deserialization constructor. It walks every entry in the stream and assigns only the
        ''' names it recognizes, so a missing or unknown entry leaves the field at its Default
        ''' initializer. Each DeserializeProperty call is passed the current field value as its
        ''' fallback.
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            Dim member As SerializationEntry
            For Each member In info
                Select Case member.Name
                    Case "CaptionLocation"
                        Me._captionLocation = CType(Utils.DeserializeProperty(member, GetType(Location), Me._captionLocation), Location)
                    Case "CloseButtonBehavior"
                        Me._closeButtonBehavior = CType(Utils.DeserializeProperty(member, GetType(CloseButtonBehavior), Me._closeButtonBehavior), CloseButtonBehavior)
                    Case "PinButtonBehavior"
                        Me._pinButtonBehavior = CType(Utils.DeserializeProperty(member, GetType(PinButtonBehavior), Me._pinButtonBehavior), PinButtonBehavior)
                    Case "TabAreaAppearance"
                        ' A holder restored here has no SubObjectPropChanged subscription yet;
                        ' IDeserializationCallback_OnDeserialization adds it once the whole object
                        ' graph is complete.
                        Me.tabAreaAppearanceHolder = CType(Utils.DeserializeProperty(member, GetType(AppearanceHolder), Me.tabAreaAppearanceHolder), AppearanceHolder)
                    ' The tag entry uses the base class name TagSerializationName and is read and
                    ' written through DeserializeTag and SerializeTag.
                    Case TagSerializationName
                        Me.DeserializeTag(member)
                    ' The stream name is SlidingButtonGroupStyle, not the property name. It must
                    ' match the name written in ISerializable_GetObjectData, or the value is lost
                    ' on a round trip.
                    Case "SlidingButtonGroupStyle"
                        Me._slidingGroupButtonStyle = CType(Utils.DeserializeProperty(member, GetType(UIElementButtonStyle), Me._slidingGroupButtonStyle), UIElementButtonStyle)
                    Case "SlidingGroupOrientation"
                        Me._slidingGroupOrientation = CType(Utils.DeserializeProperty(member, GetType(DefaultableOrientation), Me._slidingGroupOrientation), DefaultableOrientation)
                    Case "TabLocation"
                        Me._tabLocation = CType(Utils.DeserializeProperty(member, GetType(Location), Me._tabLocation), Location)
                    Case "TabSizing"
                        Me._tabSizing = CType(Utils.DeserializeProperty(member, GetType(UltraWinTabs.TabSizing), Me._tabSizing), UltraWinTabs.TabSizing)
                    Case "TabStyle"
                        Me._tabStyle = CType(Utils.DeserializeProperty(member, GetType(UltraWinTabs.TabStyle), Me._tabStyle), UltraWinTabs.TabStyle)
                End Select
            Next member
        End Sub

#End Region ' Constructors

#Region "ISerializable Members"

        ''' <summary>
        ''' Writes only the fields that differ from Default, so an all-default object produces at
        ''' most the tag entry. Entry names must stay in step with those read by the deserialization
        ''' constructor. After the built-in fields, the overridable GetObjectData lets a derived
        ''' class append its own entries.
        ''' </summary>
        Private Sub ISerializable_GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
            If Me._captionLocation <> Location.Default Then
                Utils.SerializeProperty(info, "CaptionLocation", Me._captionLocation)
            End If
            If Me._closeButtonBehavior <> Infragistics.Win.UltraWinDock.CloseButtonBehavior.Default Then
                Utils.SerializeProperty(info, "CloseButtonBehavior", Me._closeButtonBehavior)
            End If
            If Me._pinButtonBehavior <> Infragistics.Win.UltraWinDock.PinButtonBehavior.Default Then
                Utils.SerializeProperty(info, "PinButtonBehavior", Me._pinButtonBehavior)
            End If
            ' Goes through ShouldSerializeTabAreaAppearance rather than a Nothing test, so a
            ' holder that exists but has nothing worth saving is skipped.
            If Me.ShouldSerializeTabAreaAppearance() Then
                Utils.SerializeProperty(info, "TabAreaAppearance", Me.tabAreaAppearanceHolder)
            End If
            ' Write order does not matter to reading, because the constructor matches entries by
            ' name.
            Me.SerializeTag(info)
            If Me._slidingGroupButtonStyle <> UIElementButtonStyle.Default Then
                Utils.SerializeProperty(info, "SlidingButtonGroupStyle", Me._slidingGroupButtonStyle)
            End If
            If Me._slidingGroupOrientation <> DefaultableOrientation.Default Then
                Utils.SerializeProperty(info, "SlidingGroupOrientation", Me._slidingGroupOrientation)
            End If
            If Me._tabLocation <> Location.Default Then
                Utils.SerializeProperty(info, "TabLocation", Me._tabLocation)
            End If
            If Me._tabSizing <> UltraWinTabs.TabSizing.Default Then
                Utils.SerializeProperty(info, "TabSizing", Me._tabSizing)
            End If
            If Me._tabStyle <> UltraWinTabs.TabStyle.Default Then
                Utils.SerializeProperty(info, "TabStyle", Me._tabStyle)
            End If
            ' Hook for derived classes; the base implementation writes nothing.
            Me.GetObjectData(info, context)
        End Sub

#End Region ' ISerializable Members

#Region "Clone"

        ''' <summary>
        ''' Creates a copy of this instance.
        ''' </summary>
        ''' <returns>Returns a copy of this instance.</returns>
        Public Function Clone() As Object
            ' The copy is built fresh and filled through InitializeFrom, so it gets its own tab
            ' area holder initialized from this one rather than sharing the holder. The manager
            ' reference is not copied, so the clone stays unattached until InitControl is called.
            Dim groupSettings As New GroupSettings
            groupSettings.InitializeFrom(Me)

            Return groupSettings
        End Function

#End Region ' Clone

#Region "Appearances"

        ''' <summary>
        ''' Specifies the location of  the caption. Default value is Default. Default location is Top.
        ''' </summary>
        <LocalizedDescription("LD_GroupSettings_P_CaptionLocation")> _
        <LocalizedCategory("LC_Appearance")> _
        <DefaultValue(Location.Default)> _
        Public Property CaptionLocation() As Location
            Get
                Return Me._captionLocation
            End Get
            Set(ByVal value As Location)
                ' Setter pattern shared by every enum property here. An equal value is a no-op
                ' with no notification. An undefined numeric value throws
                ' InvalidEnumArgumentException before anything changes. Otherwise the field is
                ' stored and NotifyPropChange raises a change with this property's id. For
                ' example, assigning CType(999, Location), when 999 is not a member, throws and
                ' keeps the old value.
                If Me._captionLocation <> value Then
                    If Not System.Enum.IsDefined(GetType(Location), value) Then
                        Throw New InvalidEnumArgumentException("value", CType(value, Integer), GetType(Location))
                    End If
                    Me._captionLocation = value
                    Me.NotifyPropChange(PropertyIds.CaptionLocation)
                End If
            End Set
        End Property

#End Region ' Appearances

#Region "Behavior"

        ''' <summary>
        ''' Default defers to the manager's DefaultGroupSettings and then to CloseActiveTab, as
        ''' resolved in GroupSettingsResolved.
        ''' </summary>
        <LocalizedCategory("LC_Behavior")> _
        <LocalizedDescription("LD_GroupSettings_P_CloseButtonBehavior")> _
        <DefaultValue(Infragistics.Win.UltraWinDock.CloseButtonBehavior.Default)> _
        Public Property CloseButtonBehavior() As CloseButtonBehavior
            Get
                Return Me._closeButtonBehavior
            End Get
            Set(ByVal value As CloseButtonBehavior)
                If Me._closeButtonBehavior <> value Then
                    If Not System.Enum.IsDefined(GetType(CloseButtonBehavior), value) Then
                        Throw New InvalidEnumArgumentException("value", CType(value, Integer), GetType(CloseButtonBehavior))
                    End If
                    Me._closeButtonBehavior = value
                    Me.NotifyPropChange(PropertyIds.CloseButtonBehavior)
                End If
            End Set
        End Property

        ''' <summary>
        ''' When true, serialization is always enabled for this object, even if its property values are the defaults.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        <Browsable(False)> _
        <DefaultValue(False)> _
        Public Property ForceSerialization() As Boolean
            Get
                ' Only the manager's own DefaultGroupSettings, in design mode, can report True. A
                ' settings object owned by a group pane, or one with no manager, returns False.
                If (Not Me.manager Is Nothing AndAlso Me.manager.IsDesignMode AndAlso Me Is Me.manager.DefaultGroupSettings) Then
                    ' InheritanceLevel.Inherited marks a component declared in a base class of the
                    ' type being designed.
                    Dim inheritAttribute As System.ComponentModel.InheritanceAttribute = Infragistics.Win.Utilities.GetInheritanceAttribute(Me.manager)
                    If Not inheritAttribute Is Nothing Then
                        If inheritAttribute.InheritanceLevel = InheritanceLevel.Inherited Then
                            ' For an inherited manager this is True exactly when ShouldSerialize
                            ' is False, that is, when every value is at its default. A True value
                            ' differs from the DefaultValue(False) attribute, so the designer
                            ' writes the property out. When any value is set, ShouldSerialize is
                            ' True and this returns False.
                            Return Not Me.ShouldSerialize()
                        End If
                    End If
                End If
                Return False
            End Get
            Set(ByVal value As Boolean)
            End Set
        End Property

#Region "PinButtonBehavior"

        ''' <summary>
        ''' Default falls through to the manager default and then to PinTabGroup in
        ''' GroupSettingsResolved.
        ''' </summary>
        <LocalizedDescription("LD_GroupSettings_P_PinButtonBehavior")> _
        <LocalizedCategory("LC_Behavior")> _
        <DefaultValue(Infragistics.Win.UltraWinDock.PinButtonBehavior.Default)> _
        Public Property PinButtonBehavior() As PinButtonBehavior
            Get
                Return Me._pinButtonBehavior
            End Get
            Set(ByVal value As PinButtonBehavior)
                If Me._pinButtonBehavior <> value Then
                    If Not System.Enum.IsDefined(GetType(PinButtonBehavior), value) Then
                        Throw New InvalidEnumArgumentException("value", CType(value, Integer), GetType(PinButtonBehavior))
                    End If
                    Me._pinButtonBehavior = value
                    Me.NotifyPropChange(PropertyIds.PinButtonBehavior)
                End If
            End Set
        End Property

#End Region ' PinButtonBehavior

#End Region ' Behavior

#Region "SlidingGroupButtonStyle"

        ''' <summary>
        ''' Default resolves through the manager's DefaultGroupSettings and then to
        ''' SlidingGroupButtonStyleDefault, which is Button3D.
        ''' </summary>
        <LocalizedDescription("LD_GroupSettings_P_SlidingGroupButtonStyle")> _
        <LocalizedCategory("LC_Appearance")> _
        <DefaultValue(UIElementButtonStyle.Default)> _
        Public Property SlidingGroupButtonStyle() As UIElementButtonStyle
            Get
                Return Me._slidingGroupButtonStyle
            End Get
            Set(ByVal value As UIElementButtonStyle)
                If Me._slidingGroupButtonStyle <> value Then
                    If Not System.Enum.IsDefined(GetType(UIElementButtonStyle), value) Then
                        Throw New InvalidEnumArgumentException("value", CType(value, Integer), GetType(UIElementButtonStyle))
                    End If
                    Me._slidingGroupButtonStyle = value
                    Me.NotifyPropChange(PropertyIds.SlidingGroupButtonStyle)
                End If
            End Set
        End Property

#End Region ' SlidingGroupButtonStyle

#Region "SlidingGroupOrientation"

        ''' <summary>
        ''' Default resolves to the manager default. Failing that, a group docked top or bottom gets
        ''' Vertical and every other case gets Horizontal.
        ''' </summary>
        <DefaultValue(DefaultableOrientation.Default)> _
        <LocalizedCategory("LC_Appearance")> _
        <LocalizedDescription("LD_GroupSettings_P_SlidingGroupOrientation")> _
        Public Property SlidingGroupOrientation() As DefaultableOrientation
            Get
                Return Me._slidingGroupOrientation
            End Get
            Set(ByVal value As DefaultableOrientation)
                If Me._slidingGroupOrientation <> value Then
                    If Not System.Enum.IsDefined(GetType(DefaultableOrientation), value) Then
                        Throw New InvalidEnumArgumentException("value", CType(value, Integer), GetType(DefaultableOrientation))
                    End If
                    Me._slidingGroupOrientation = value
                    Me.NotifyPropChange(PropertyIds.SlidingGroupOrientation)
                End If
            End Set
        End Property

#End Region ' SlidingGroupOrientation

#Region "TabAreaAppearance"

        ''' <summary>
        ''' Returns or sets the Infragistics.Win.Appearances.Appearance object to be used by the tab area in the DockableGroupPane.
        ''' </summary>
        <LocalizedDescription("LD_GroupSettings_P_TabAreaAppearance")> _
        <LocalizedCategory("LC_Appearance")> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property TabAreaAppearance() As AppearanceBase
            Get
                ' The first read creates the holder and subscribes SubObjectPropChangeHandler, so
                ' later edits inside the appearance reach OnSubObjectPropChanged. Merely reading
                ' this property therefore allocates state; code that only needs a check should use
                ' HasTabAreaAppearance.
                If Me.tabAreaAppearanceHolder Is Nothing Then
                    Me.tabAreaAppearanceHolder = New AppearanceHolder
                    AddHandler Me.tabAreaAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                ' The holder's collection is refreshed from the manager on every read. A settings
                ' object attached later through InitControl picks up the manager's Appearances on
                ' its next access.
                If Not Me.manager Is Nothing Then
                    Me.tabAreaAppearanceHolder.Collection = Me.manager.Appearances
                End If

                Return Me.tabAreaAppearanceHolder.Appearance
            End Get
            Set(ByVal value As AppearanceBase)
                ' Proceeds when there is no holder, the holder has no appearance yet, or a
                ' different object is passed. Assigning the same appearance instance again does
                ' nothing and raises no notification.
                If (Me.tabAreaAppearanceHolder Is Nothing OrElse Not Me.tabAreaAppearanceHolder.HasAppearance OrElse value IsNot Me.tabAreaAppearanceHolder.Appearance) Then
                    If Me.tabAreaAppearanceHolder Is Nothing Then
                        Me.tabAreaAppearanceHolder = New AppearanceHolder
                        AddHandler Me.tabAreaAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If

                    If Not Me.manager Is Nothing Then
                        Me.tabAreaAppearanceHolder.Collection = Me.manager.Appearances
                    End If
                    ' Same order as the getter: the holder is created, subscribed and given the
                    ' manager's collection before the appearance is stored.
                    Me.tabAreaAppearanceHolder.Appearance = value
                    Me.NotifyPropChange(PropertyIds.TabAreaAppearance)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns true if the Appearance object for the tab area has been created.
        ''' </summary>
        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property HasTabAreaAppearance() As Boolean
            Get
                ' Unlike TabAreaAppearance, this never creates the holder, so it tests for an
                ' appearance without side effects.
                Return (Not Me.tabAreaAppearanceHolder Is Nothing) AndAlso _
                    Me.tabAreaAppearanceHolder.HasAppearance
            End Get
        End Property
        ''' <summary>
        ''' Needs both an existing appearance and the holder's own ShouldSerialize to be True. It is
        ''' used by ISerializable_GetObjectData and ShouldSerialize, and it follows the
        ''' ShouldSerialize-plus-property-name pattern the designer looks for.
        ''' </summary>
        Protected Function ShouldSerializeTabAreaAppearance() As Boolean
            Return Me.HasTabAreaAppearance AndAlso _
                    Me.tabAreaAppearanceHolder.ShouldSerialize
        End Function
        ''' <summary>
        ''' Clears the holder but keeps it and its event subscription. With no appearance, nothing
        ''' happens and no notification is sent.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetTabAreaAppearance()
            If Me.HasTabAreaAppearance Then
                Me.tabAreaAppearanceHolder.Reset()
                Me.NotifyPropChange(PropertyIds.TabAreaAppearance)
            End If
        End Sub

#End Region ' TabAreaAppearance

#Region "TabLocation"

        ''' <summary>
        ''' Default makes GroupSettingsResolved place tabs opposite the resolved caption; for
        ''' example, a Top caption gives tabs at Bottom.
        ''' </summary>
        <DefaultValue(Location.Default)> _
        <LocalizedCategory("LC_Appearance")> _
        <LocalizedDescription("LD_GroupSettings_P_TabLocation")> _
        Public Property TabLocation() As Location
            Get
                Return Me._tabLocation
            End Get
            Set(ByVal value As Location)
                If Me._tabLocation <> value Then
                    If Not System.Enum.IsDefined(GetType(Location), value) Then
                        Throw New InvalidEnumArgumentException("value", CType(value, Integer), GetType(Location))
                    End If
                    Me._tabLocation = value
                    Me.NotifyPropChange(PropertyIds.TabLocation)
                End If
            End Set
        End Property

#End Region ' TabLocation

#Region "TabSizing"

        ''' <summary>
        ''' Default resolves through the manager default to Justified.
        ''' </summary>
        <LocalizedDescription("LD_GroupSettings_P_TabSizing")> _
        <LocalizedCategory("LC_Appearance")> _
        <DefaultValue(UltraWinTabs.TabSizing.Default)> _
        Public Property TabSizing() As UltraWinTabs.TabSizing
            Get
                Return Me._tabSizing
            End Get
            Set(ByVal value As UltraWinTabs.TabSizing)
                If Me._tabSizing <> value Then
                    If Not System.Enum.IsDefined(GetType(UltraWinTabs.TabSizing), value) Then
                        Throw New InvalidEnumArgumentException("value", CType(value, Integer), GetType(UltraWinTabs.TabSizing))
                    End If
                    Me._tabSizing = value
                    Me.NotifyPropChange(PropertyIds.TabSizing)
                End If
            End Set
        End Property

#End Region ' TabSizing

#Region "TabStyle"

        ''' <summary>
        ''' Default resolves through the manager default, then by the manager's WindowStyle.
        ''' </summary>
        <LocalizedCategory("LC_Appearance")> _
        <LocalizedDescription("LD_GroupSettings_P_TabStyle")> _
        <DefaultValue(UltraWinTabs.TabStyle.Default)> _
        Public Property TabStyle() As UltraWinTabs.TabStyle
            Get
                Return Me._tabStyle
            End Get
            Set(ByVal value As UltraWinTabs.TabStyle)
                If Me._tabStyle <> value Then
                    If Not System.Enum.IsDefined(GetType(UltraWinTabs.TabStyle), value) Then
                        Throw New InvalidEnumArgumentException("value", CType(value, Integer), GetType(UltraWinTabs.TabStyle))
                    End If
                    Me._tabStyle = value
                    Me.NotifyPropChange(PropertyIds.TabStyle)
                End If
            End Set
        End Property

#End Region ' TabStyle

#Region "Misc"

        ''' <summary>
        ''' True when any built-in property differs from Default or the tab area appearance needs
        ''' saving; the tag is not part of this test. ForceSerialization uses the negation of this
        ''' result.
        ''' </summary>
        Public Function ShouldSerialize() As Boolean
            Return _
                CaptionLocation <> Location.Default OrElse _
                Me.CloseButtonBehavior <> Infragistics.Win.UltraWinDock.CloseButtonBehavior.Default OrElse _
                Me.PinButtonBehavior <> Infragistics.Win.UltraWinDock.PinButtonBehavior.Default OrElse _
                Me.SlidingGroupButtonStyle <> UIElementButtonStyle.Default OrElse _
                TabLocation <> Location.Default OrElse _
                TabSizing <> UltraWinTabs.TabSizing.Default OrElse _
                Me.ShouldSerializeTabAreaAppearance() OrElse _
                Me.SlidingGroupOrientation <> DefaultableOrientation.Default OrElse _
                Me.TabStyle <> UltraWinTabs.TabStyle.Default
        End Function

        ''' <summary>
        ''' Returns every property to Default through the public setters. Each value that actually
        ''' changes raises its own notification; properties already at Default stay silent because
        ''' the setters skip equal values.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub Reset()
            Me.ResetTabAreaAppearance()
            Me.ResetTag()
            CaptionLocation = Location.Default
            Me.CloseButtonBehavior = Infragistics.Win.UltraWinDock.CloseButtonBehavior.Default
            Me.PinButtonBehavior = Infragistics.Win.UltraWinDock.PinButtonBehavior.Default
            SlidingGroupButtonStyle = UIElementButtonStyle.Default
            SlidingGroupOrientation = DefaultableOrientation.Default
            TabLocation = Location.Default
            TabSizing = UltraWinTabs.TabSizing.Default
            TabStyle = UltraWinTabs.TabStyle.Default
        End Sub

        ''' <summary>
        ''' Attaches the owning manager; attaching the same manager again is a no-op. It only stores
        ''' the reference, and the tab area holder receives the manager's Appearances on its next
        ''' property access.
        ''' </summary>
        Friend Sub InitControl(ByVal manager As UltraDockManager)
            If manager Is Me.manager Then
                Return

            End If

            Me.manager = manager
        End Sub

#End Region ' Misc

#Region "Special Serialization Subclass Stuff"

        ''' <summary>
        ''' Copies the settings of the specified instance into this instance.
        ''' </summary>
        ''' <param name="source">Instance to initialize from</param>
        Protected Friend Sub InitializeFrom(ByVal source As GroupSettings)
            ' Reset runs first so that anything the source leaves at Default also ends at Default
            ' here, with notifications for values that change. The field copies below bypass the
            ' setters and raise none.
            Me.Reset()

            ' A Nothing source leaves this instance in its reset state.
            If source Is Nothing Then
                Return
            End If

            ' accounting for the getter initializing if the instance is null
            If source.HasTabAreaAppearance Then
                ' Reading the property creates the holder if needed, subscribes to it and attaches
                ' the manager's collection, so tabAreaAppearanceHolder is non-Nothing on the next
                ' line.
                Dim tmp As AppearanceBase = Me.TabAreaAppearance

                Me.tabAreaAppearanceHolder.InitializeFrom(source.tabAreaAppearanceHolder)
            ElseIf Me.HasTabAreaAppearance Then
                ' this object's property value is different - reset because the value is 
                ' probably set in deserialization and then set to default for the group
                Me.tabAreaAppearanceHolder.Reset()
            End If

            ' Fields are assigned directly rather than through the setters, so these copies skip
            ' enum validation and raise no notifications. The source getters return raw values, so
            ' Default copies as Default rather than as a resolved value.
            Me._captionLocation = source.CaptionLocation
            Me._closeButtonBehavior = source.CloseButtonBehavior
            Me._pinButtonBehavior = source.PinButtonBehavior
            Me._slidingGroupButtonStyle = source.SlidingGroupButtonStyle
            Me._slidingGroupOrientation = source.SlidingGroupOrientation
            Me._tabLocation = source.TabLocation
            Me._tabSizing = source.TabSizing
            Me._tabStyle = source.TabStyle

            ' The tag is copied only when the source reports it worth serializing; otherwise this
            ' instance keeps the state left by ResetTag.
            If (source.ShouldSerializeTag()) Then
                Me.tagValue = source.Tag
            End If
        End Sub

#End Region ' Special Serialization Subclass Stuff

#Region "Overridden Methods"

        ''' <summary>
        ''' Forwards a change only when it comes from the tab area holder's RootAppearance,
        ''' re-raising it under the TabAreaAppearance id with the original change passed along.
        ''' Changes from any other source are dropped, and the base implementation is not called.
        ''' </summary>
        Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As Infragistics.Shared.PropChangeInfo)
            If Me.HasTabAreaAppearance AndAlso propChange.Source Is Me.tabAreaAppearanceHolder.RootAppearance Then
                MyBase.NotifyPropChange(PropertyIds.TabAreaAppearance, propChange)
            End If
        End Sub

        ''' <summary>
        ''' Releases the manager and tears down the tab area holder. The handler is removed before
        ''' Reset, so the reset raises nothing into this object; base disposal runs last.
        ''' </summary>
        Protected Overrides Sub OnDispose()
            Me.manager = Nothing
            If Not Me.tabAreaAppearanceHolder Is Nothing Then
                RemoveHandler Me.tabAreaAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                Me.tabAreaAppearanceHolder.Reset()
                Me.tabAreaAppearanceHolder = Nothing
            End If
            MyBase.OnDispose()
        End Sub ' OnDispose

        ''' <summary>
        ''' Invoked by the GetObjectData method when serialization occurs.
        ''' </summary>
        ''' <param name="info">The object to be populated with serialization information.</param>
        ''' <param name="context">The destination context of the serialization.</param>
        Protected Overridable Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)

        End Sub

        ''' <summary>
        ''' Invoked by the OnDeserialization method when deserialization is completed.
        ''' </summary>
        ''' <param name="sender">The source of the deserialization event.</param>
        Protected Overridable Sub OnDeserialization(ByVal sender As Object)

        End Sub
        ''' <summary>
        ''' The deserialization constructor restores the holder without subscribing to it. The
        ''' subscription is added here, after the graph is complete and before derived classes get
        ''' their OnDeserialization call.
        ''' </summary>
        Private Sub IDeserializationCallback_OnDeserialization(ByVal sender As Object) Implements IDeserializationCallback.OnDeserialization
            ' add the event handler back after deserialization
            If Not Me.tabAreaAppearanceHolder Is Nothing Then
                AddHandler Me.tabAreaAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If
            Me.OnDeserialization(sender)
        End Sub

#End Region ' Overridden Methods

    End Class

#Region "GroupSettingsResolved"

    ''' <summary>
    ''' Computes the effective value of each setting for one group pane. A non-Default value on the
    ''' group's GroupSettings wins, then a non-Default value on the manager's DefaultGroupSettings,
    ''' then a fallback that may depend on dock location, caption location or window style. It
    ''' stores no settings of its own, so each read reflects the current group and manager.
    ''' </summary>
    Public Class GroupSettingsResolved

#Region "Constants"

        ''' <summary>
        ''' Fallbacks used when neither the group nor the manager supplies a value.
        ''' </summary>
        Friend Const SlidingGroupButtonStyleDefault As UIElementButtonStyle = UIElementButtonStyle.Button3D
        Friend Const CaptionLocationDefault As Location = Location.Top
        Friend Const TabLocationDefault As Location = Location.Bottom
        Friend Const SlidingGroupOrientationDefault As DefaultableOrientation = DefaultableOrientation.Horizontal

#End Region ' Constants

#Region "Construction"

        ''' <summary>
        ''' Explicit manager override; while it is Nothing, Manager falls back to the group's own
        ''' manager.
        ''' </summary>
        Private _manager As UltraDockManager = Nothing
        Private _group As DockableGroupPane = Nothing

        Public Sub New(ByVal pane As DockableGroupPane)
            Me._group = pane
        End Sub

#End Region ' Construction

#Region "Resolve Properties"

        ''' <summary>
        ''' Lets a resolver created with a Nothing pane still resolve against a manager's defaults
        ''' once Manager is assigned.
        ''' </summary>
        Friend Property Manager() As UltraDockManager
            Get
                If Not Me._manager Is Nothing Then
                    Return Me._manager
                End If

                If Not Me._group Is Nothing Then
                    ' Uses the group's manager even when the group is disposed, unlike HasGroup.
                    Return Me.Group.Manager
                Else
                    Return Nothing
                End If
            End Get
            Set(ByVal Value As UltraDockManager)
                Me._manager = Value
            End Set
        End Property

        Private ReadOnly Property HasGroup() As Boolean
            Get
                ' A disposed group counts as absent, so its GroupSettings and DockAreaPane are not
                ' consulted.
                Return Not Me._group Is Nothing AndAlso Not Me.Group.Disposed
            End Get
        End Property

        Private ReadOnly Property HasManager() As Boolean
            Get
                ' Goes through Manager, so it is True when either the override or the group's
                ' manager exists.
                Return Not Me.Manager Is Nothing
            End Get
        End Property

        Private ReadOnly Property Group() As DockableGroupPane
            Get
                Return Me._group

            End Get
        End Property

#Region "CaptionLocation"

        <Browsable(False)> _
        Public ReadOnly Property CaptionLocation() As Location
            Get
                ' Resolution order: group setting, then manager default, then a layout rule, then
                ' Top.
                If Me.HasGroup AndAlso Me.Group.GroupSettings.CaptionLocation <> Location.Default Then
                    Return Me.Group.GroupSettings.CaptionLocation
                End If
                If Me.HasManager AndAlso Me.Manager.DefaultGroupSettings.CaptionLocation <> Location.Default Then
                    Return Me.Manager.DefaultGroupSettings.CaptionLocation
                End If
                ' When Manager.IsVCStyleCaption is True and the group has a dock area pane,
                ' captions go Left for top or bottom docking and Top otherwise; for example, a
                ' bottom-docked group resolves to Left.
                If Me.HasManager AndAlso _
                    Me.Manager.IsVCStyleCaption AndAlso _
                    Me.HasGroup AndAlso _
                    Not Me.Group.DockAreaPane Is Nothing Then

                    Select Case Me.Group.DockAreaPane.DockedLocation
                        Case DockedLocation.DockedBottom, DockedLocation.DockedTop
                            Return Location.Left
                        Case Else
                            Return Location.Top
                    End Select
                End If
                ' Reached when there is no group or no dock area pane, or IsVCStyleCaption is
                ' False.
                Return CaptionLocationDefault

            End Get

        End Property

#End Region ' CaptionLocation

#Region "CloseButtonBehavior"

        <Browsable(False)> _
        Public ReadOnly Property CloseButtonBehavior() As CloseButtonBehavior
            Get
                If Me.HasGroup AndAlso Me.Group.GroupSettings.CloseButtonBehavior <> Infragistics.Win.UltraWinDock.CloseButtonBehavior.Default Then
                    Return Me.Group.GroupSettings.CloseButtonBehavior
                End If
                If Me.HasManager AndAlso Me.Manager.DefaultGroupSettings.CloseButtonBehavior <> Infragistics.Win.UltraWinDock.CloseButtonBehavior.Default Then
                    Return Me.Manager.DefaultGroupSettings.CloseButtonBehavior
                End If
                ' Fallback when neither the group nor the manager sets a value.
                Return Infragistics.Win.UltraWinDock.CloseButtonBehavior.CloseActiveTab

            End Get

        End Property

#End Region ' CloseButtonBehavior

#Region "PinButtonBehavior"

        <Browsable(False)> _
        Public ReadOnly Property PinButtonBehavior() As PinButtonBehavior
            Get
                If Me.HasGroup AndAlso Me.Group.GroupSettings.PinButtonBehavior <> Infragistics.Win.UltraWinDock.PinButtonBehavior.Default Then
                    Return Me.Group.GroupSettings.PinButtonBehavior
                End If
                If Me.HasManager AndAlso Me.Manager.DefaultGroupSettings.PinButtonBehavior <> Infragistics.Win.UltraWinDock.PinButtonBehavior.Default Then
                    Return Me.Manager.DefaultGroupSettings.PinButtonBehavior
                End If
                Return Infragistics.Win.UltraWinDock.PinButtonBehavior.PinTabGroup
            End Get
        End Property

#End Region ' PinButtonBehavior

#Region "SlidingGroupButtonStyle"

        <Browsable(False)> _
        Public ReadOnly Property SlidingGroupButtonStyle() As UIElementButtonStyle
            Get
                If Me.HasGroup AndAlso Me.Group.GroupSettings.SlidingGroupButtonStyle <> UIElementButtonStyle.Default Then
                    Return Me.Group.GroupSettings.SlidingGroupButtonStyle
                End If
                If Me.HasManager AndAlso Me.Manager.DefaultGroupSettings.SlidingGroupButtonStyle <> UIElementButtonStyle.Default Then
                    Return Me.Manager.DefaultGroupSettings.SlidingGroupButtonStyle
                End If
                Return SlidingGroupButtonStyleDefault
            End Get
        End Property

#End Region ' SlidingGroupButtonStyle

#Region "SlidingGroupOrientation"

        <Browsable(False)> _
        Public ReadOnly Property SlidingGroupOrientation() As DefaultableOrientation
            Get
                If Me.HasGroup AndAlso Me.Group.GroupSettings.SlidingGroupOrientation <> DefaultableOrientation.Default Then
                    Return Me.Group.GroupSettings.SlidingGroupOrientation
                End If
                If Me.HasManager AndAlso Me.Manager.DefaultGroupSettings.SlidingGroupOrientation <> DefaultableOrientation.Default Then
                    Return Me.Manager.DefaultGroupSettings.SlidingGroupOrientation
                End If
                ' Layout fallback: top or bottom docking gives Vertical, and left or right gives
                ' Horizontal. Any other location, no dock area pane or no group falls through to
                ' Horizontal.
                If Me.HasGroup AndAlso Not Me.Group.DockAreaPane Is Nothing Then
                    Select Case Me.Group.DockAreaPane.DockedLocation
                        Case DockedLocation.DockedBottom, DockedLocation.DockedTop
                            Return DefaultableOrientation.Vertical
                        Case DockedLocation.DockedLeft, DockedLocation.DockedRight
                            Return SlidingGroupOrientationDefault
                    End Select
                End If
                Return SlidingGroupOrientationDefault
            End Get
        End Property

#End Region ' SlidingGroupOrientation

#Region "TabLocation"

        <Browsable(False)> _
        Public ReadOnly Property TabLocation() As Location
            Get
                If Me.HasGroup AndAlso Me.Group.GroupSettings.TabLocation <> Location.Default Then
                    Return Me.Group.GroupSettings.TabLocation
                End If

                If Me.HasManager AndAlso Me.Manager.DefaultGroupSettings.TabLocation <> Location.Default Then
                    Return Me.Manager.DefaultGroupSettings.TabLocation
                End If

                ' Tabs go opposite the resolved caption, so this depends on the whole
                ' CaptionLocation chain. For example, IsVCStyleCaption giving a Left caption for a
                ' bottom-docked group puts tabs at Right. A caption value outside the four sides
                ' yields Bottom.
                Select Case Me.CaptionLocation
                    Case Location.Top
                        Return Location.Bottom
                    Case Location.Bottom
                        Return Location.Top
                    Case Location.Right
                        Return Location.Left
                    Case Location.Left
                        Return Location.Right
                    Case Else
                        Return TabLocationDefault
                End Select

            End Get

        End Property

#End Region ' TabLocation

#Region "TabSizing"

        <Browsable(False)> _
        Public ReadOnly Property TabSizing() As UltraWinTabs.TabSizing
            Get
                If Me.HasGroup AndAlso Me.Group.GroupSettings.TabSizing <> UltraWinTabs.TabSizing.Default Then
                    Return Me.Group.GroupSettings.TabSizing
                End If
                If Me.HasManager AndAlso Me.Manager.DefaultGroupSettings.TabSizing <> UltraWinTabs.TabSizing.Default Then
                    Return Me.Manager.DefaultGroupSettings.TabSizing
                End If
                Return UltraWinTabs.TabSizing.Justified
            End Get
        End Property

#End Region ' TabSizing

        ''' <summary>
        ''' True for a Left or Right resolved tab location, which may come from the caption-opposite
        ''' rule rather than an explicit setting.
        ''' </summary>
        Friend ReadOnly Property IsVerticalTab() As Boolean
            Get
                Dim resolvedLocation As Location = Me.TabLocation
                Return resolvedLocation = Location.Left OrElse resolvedLocation = Location.Right
            End Get
        End Property

#Region "TabStyle"

        <Browsable(False)> _
        Public ReadOnly Property TabStyle() As UltraWinTabs.TabStyle
            Get
                If Me.HasGroup AndAlso _
                    Me.Group.GroupSettings.TabStyle <> UltraWinTabs.TabStyle.Default Then

                    Return Me.Group.GroupSettings.TabStyle
                End If

                If Me.HasManager AndAlso Me.Manager.DefaultGroupSettings.TabStyle <> UltraWinTabs.TabStyle.Default Then
                    Return Me.Manager.DefaultGroupSettings.TabStyle
                End If

                ' now, update defaults to match WindowStyles
                If Me.HasManager AndAlso Me.Manager.WindowStyle = WindowStyle.VC6 Then
                    ' The manager's WindowStyle picks the fallback: PropertyPage for VC6, the
                    ' matching tab style for VisualStudio2005.
                    Return UltraWinTabs.TabStyle.PropertyPage
                End If

                If Me.HasManager AndAlso Me.Manager.WindowStyle = WindowStyle.VisualStudio2005 Then
                    Return UltraWinTabs.TabStyle.VisualStudio2005
                End If

                ' Also the result when there is no manager or the window style is any other value.
                Return UltraWinTabs.TabStyle.VisualStudio

            End Get
        End Property

#End Region ' TabStyle

#End Region ' Resolve Properties

        ''' <summary>
        ''' Builds the tab area appearance by merging the group's own appearance, then the manager's
        ''' default appearance, then computed defaults. Both arguments are ByRef. Each default stage
        ''' here fills a property only if it is still requested and not yet set, then clears its
        ''' flag from requestedProps so later stages and the caller see it as resolved.
        ''' </summary>
        Friend Sub ResolveTabAreaAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            If Me.HasGroup AndAlso Me.Group.GroupSettings.HasTabAreaAppearance Then
                Me.Group.GroupSettings.TabAreaAppearance.MergeData(appearance, requestedProps)
            End If

            If Me.HasManager AndAlso Me.Manager.DefaultGroupSettings.HasTabAreaAppearance Then
                Me.Manager.DefaultGroupSettings.TabAreaAppearance.MergeData(appearance, requestedProps)
            End If

            ' Setup defaults if appropriate.
            If Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) AndAlso _
               Not appearance.HasPropertyBeenSet(AppearancePropFlags.BorderColor3DBase) AndAlso _
               (requestedProps And AppearancePropFlags.BorderColor3DBase) <> 0 Then
                ' BorderColor3DBase defaults to SystemColors.Control only when it was requested
                ' and neither it nor BackColor has been set; an explicit BackColor leaves the
                ' border base unset here.
                appearance.BorderColor3DBase = System.Drawing.SystemColors.Control
                requestedProps = requestedProps And Not AppearancePropFlags.BorderColor3DBase
            End If

            ' The BackColor default starts from SystemColors.Control, is adjusted by the group's
            ' resolved tab style, and is replaced outright for the VisualStudio2005 window style.
            If Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) AndAlso (requestedProps And AppearancePropFlags.BackColor) <> 0 Then
                Dim defaultColor As Color = SystemColors.Control

                If Me.HasGroup Then
                    ' PropertyPage, PropertyPageSelected and StateButtons keep the plain control
                    ' color, as does any style not listed. VisualStudio and Flat get a lightened
                    ' color.
                    Select Case Me.Group.GroupSettingsResolved.TabStyle
                        Case UltraWinTabs.TabStyle.PropertyPage, _
                             UltraWinTabs.TabStyle.PropertyPageSelected, _
                             UltraWinTabs.TabStyle.StateButtons

                        Case UltraWinTabs.TabStyle.VisualStudio, _
                             UltraWinTabs.TabStyle.Flat
                            Dim h, s, l As Single

                            h = defaultColor.GetHue()
                            l = defaultColor.GetBrightness()
                            s = defaultColor.GetSaturation()

                            ' Brightness is scaled up and clamped to 1 while hue and saturation
                            ' are kept. For example, a brightness of 0.5 becomes about 0.531, and
                            ' 0.95 would give about 1.01, which is clamped to 1.
                            l *= 1.0627451F
                            If l > 1 Then l = 1

                            defaultColor = XPItemColor.ColorFromHLS(h, l, s)

                    End Select
                End If

                ' Applied after the tab-style step, so for this window style the gradient's dark
                ' color wins regardless of tab style.
                If Me.HasManager AndAlso Me.Manager.WindowStyle = WindowStyle.VisualStudio2005 Then
                    defaultColor = VisualStudio2005ColorTable.Colors.DockManagerTabAreaGradientDark
                End If

                ' Set once this branch is taken, and its flag is removed so no later stage fills
                ' it again.
                appearance.BackColor = defaultColor
                requestedProps = requestedProps And Not AppearancePropFlags.BackColor
            End If

            ' For the VisualStudio2005 window style, BackColor2 and BackGradientStyle are filled
            ' when still requested and unset, giving a horizontal gradient from the dark to the
            ' light tab area color.
            If Me.HasManager AndAlso Me.Manager.WindowStyle = WindowStyle.VisualStudio2005 Then
                If Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor2) AndAlso _
                (requestedProps And AppearancePropFlags.BackColor2) <> 0 Then
                    appearance.BackColor2 = VisualStudio2005ColorTable.Colors.DockManagerTabAreaGradientLight
                    requestedProps = requestedProps And Not AppearancePropFlags.BackColor2
                End If

                If Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackGradientStyle) AndAlso _
                (requestedProps And AppearancePropFlags.BackGradientStyle) <> 0 Then
                    appearance.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
                    requestedProps = requestedProps And Not AppearancePropFlags.BackGradientStyle
                End If
            End If
        End Sub


    End Class
#End Region ' GroupSettingsResolved
End Namespace
