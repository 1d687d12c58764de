Imports System.Runtime.Serialization
Imports Infragistics.Shared
Imports Infragistics.Shared.Serialization

Namespace Infragistics.Win.UltraWinToolbars

    ''' <summary>
    ''' Contains various settings for the appearance and behavior of popup menus.
    ''' </summary>
    <Serializable()>
    <System.ComponentModel.TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))>
    Public Class MenuSettings
        Inherits SettingsBase
        Implements ISerializable

#Region "Private"

        ' Properties specific to menus

#Region "SideStripAppearance"

        ''' <summary>
        ''' Created lazily by the getter or setter, or filled by deserialization. Nothing means the
        ''' appearance was never touched, and every Has check treats that as not set.
        ''' </summary>
        Private sideStripAppearanceHolder As AppearanceHolder = Nothing

#End Region ' SideStripAppearance

#Region "IconAreaAppearance"

        Private iconAreaAppearanceHolder As AppearanceHolder = Nothing

#End Region ' IconAreaAppearance

#Region "IconAreaExpandedAppearance"

        Private iconAreaExpandedAppearanceHolder As AppearanceHolder = Nothing

#End Region ' IconAreaExpandedAppearance

        ' Option to paint the side strip even for single column menus.
#Region "IsSideStripVisible"

        ''' <summary>
        ''' Default means the tool setting defers to the control's MenuSettings, and then to False.
        ''' </summary>
        Private _isSideStripVisible As DefaultableBoolean = DefaultableBoolean.Default

#End Region ' IsSideStripVisible

#End Region ' Private

#Region "Constructor"

        Friend Sub New(ByVal owner As Object)
            MyBase.New(owner)
        End Sub

        ''' <summary>
        ''' Deserialization constructor. VB field initializers run right after MyBase.New, before
        ''' this loop. So any property missing from the stream keeps its default (Default, -1, 0 or
        ''' Nothing). The current field value is also passed as the fallback to DeserializeProperty.
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
            ' Entry names must match the keys written in GetObjectData. Unknown names are ignored,
            ' so older or newer streams still load.
            For Each entry As SerializationEntry In info
                Select Case entry.Name
                    Case "IconAreaAppearance"
                        ' No handler or Appearances collection is attached to a deserialized
                        ' holder here. Initialize does that once a toolbars manager is available.
                        Me.iconAreaAppearanceHolder = DirectCast(Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Me.iconAreaAppearanceHolder), AppearanceHolder)
                    Case "IconAreaExpandedAppearance"
                        Me.iconAreaExpandedAppearanceHolder = DirectCast(Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Me.iconAreaExpandedAppearanceHolder), AppearanceHolder)
                    Case "IsSideStripVisible"
                        Me._isSideStripVisible = DirectCast(Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), Me._isSideStripVisible), DefaultableBoolean)
                    Case "PopupStyle"
                        ' This assigns the field directly, so the IsDefined check in the
                        ' PopupStyle setter does not run for streamed values.
                        Me._popupStyle = DirectCast(Utils.DeserializeProperty(entry, GetType(PopupStyle), Me._popupStyle), PopupStyle)
                    Case "SideStripAppearance"
                        Me.sideStripAppearanceHolder = DirectCast(Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Me.sideStripAppearanceHolder), AppearanceHolder)
                    Case "SideStripImagePadding"
                        Me._sideStripImagePadding = DirectCast(Utils.DeserializeProperty(entry, GetType(Integer), Me._sideStripImagePadding), Integer)
                    Case "SideStripText"
                        Me._sideStripText = DirectCast(Utils.DeserializeProperty(entry, GetType(String), Me._sideStripText), String)
                    Case "SideStripWidth"
                        Me._sideStripWidth = DirectCast(Utils.DeserializeProperty(entry, GetType(Integer), Me._sideStripWidth), Integer)
                    ' The tag is stored under the base class name, so the base handles it.
                    Case SettingsBase.TagSerializationName
                        Me.DeserializeTag(entry)
                End Select
            Next
        End Sub

#End Region ' Constructor

#Region "GetObjectData"

        ''' <summary>
        ''' Only values that differ from their defaults are written. Each key here must match a case
        ''' in the deserialization constructor, or that value is silently dropped on load.
        ''' </summary>
        Private Sub ISerializable_GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
            ' Let base handle its properties first.
            MyBase.GetObjectData(info, context)

            ' The holder decides whether its own content is worth writing. A holder with nothing
            ' to save is skipped.
            If Me.ShouldSerializeIconAreaAppearance() Then
                Utils.SerializeProperty(info, "IconAreaAppearance", Me.iconAreaAppearanceHolder)
            End If

            If Me.ShouldSerializeIconAreaExpandedAppearance() Then
                Utils.SerializeProperty(info, "IconAreaExpandedAppearance", Me.iconAreaExpandedAppearanceHolder)
            End If

            If Me.ShouldSerializeIsSideStripVisible() Then
                Utils.SerializeProperty(info, "IsSideStripVisible", Me._isSideStripVisible)
            End If

            If Me.ShouldSerializePopupStyle() Then
                Utils.SerializeProperty(info, "PopupStyle", Me._popupStyle)
            End If

            If Me.ShouldSerializeSideStripAppearance() Then
                Utils.SerializeProperty(info, "SideStripAppearance", Me.sideStripAppearanceHolder)
            End If

            If Me.ShouldSerializeSideStripImagePadding() Then
                Utils.SerializeProperty(info, "SideStripImagePadding", Me._sideStripImagePadding)
            End If

            If Me.ShouldSerializeSideStripText() Then
                Utils.SerializeProperty(info, "SideStripText", Me._sideStripText)
            End If

            If Me.ShouldSerializeSideStripWidth() Then
                Utils.SerializeProperty(info, "SideStripWidth", Me._sideStripWidth)
            End If
        End Sub

#End Region ' GetObjectData

#Region "Properties - General"

        ' Properties specific to menus

#Region "IconAreaAppearance"

        ''' <summary>
        ''' Appearance for the icon area of the menu.
        ''' </summary>
        <LocalizedDescription("LD_MenuSettings_P_IconAreaAppearance")>
        <LocalizedCategory("LC_Appearance")>
        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Visible)>
        Public Property IconAreaAppearance() As AppearanceBase
            Get
                ' Only reading the property creates an empty holder and hooks its change event.
                ' Whether anything counts as set is still decided by the holder's HasAppearance.
                If Me.iconAreaAppearanceHolder Is Nothing Then
                    Me.iconAreaAppearanceHolder = New AppearanceHolder()
                    AddHandler Me.iconAreaAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                ' Re-pointed on every access, so a holder created before the manager existed picks
                ' up the manager's Appearances once there is one.
                If Me.ToolbarsManager IsNot Nothing Then
                    Me.iconAreaAppearanceHolder.Collection = Me.ToolbarsManager.Appearances
                End If

                Return Me.iconAreaAppearanceHolder.Appearance
            End Get
            Set(ByVal value As AppearanceBase)
                ' The setter skips only when the holder exists, already has an appearance, and is
                ' given that same instance. Any other case stores the value and raises a
                ' notification, including the first assignment.
                If Me.iconAreaAppearanceHolder Is Nothing OrElse
                    False = Me.iconAreaAppearanceHolder.HasAppearance OrElse
                    value IsNot Me.iconAreaAppearanceHolder.Appearance Then

                    If Me.iconAreaAppearanceHolder Is Nothing Then
                        Me.iconAreaAppearanceHolder = New AppearanceHolder()
                        AddHandler Me.iconAreaAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If

                    If Me.ToolbarsManager IsNot Nothing Then
                        Me.iconAreaAppearanceHolder.Collection = Me.ToolbarsManager.Appearances
                    End If

                    Me.iconAreaAppearanceHolder.Appearance = value

                    ' Listeners are told even when the new value is Nothing, which clears the
                    ' appearance.
                    Me.NotifyPropChange(PropertyIds.IconAreaAppearance)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns true if the IconAreaAppearance property hase been set.
        ''' </summary>
        ''' <remarks><p class="body">This is the standard 'Has' property that can be used to determine if the IconAreaAppearance property has been set.</p></remarks>
        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
        <System.ComponentModel.Browsable(False)>
        Public ReadOnly Property HasIconAreaAppearance() As Boolean
            Get
                ' A missing holder counts as not set, so callers never need to null-check the
                ' field themselves.
                Return Me.iconAreaAppearanceHolder IsNot Nothing AndAlso True = Me.iconAreaAppearanceHolder.HasAppearance
            End Get
        End Property

        ''' <summary>
        ''' Used by the designer to control the serialization of the property
        ''' </summary>
        Protected Function ShouldSerializeIconAreaAppearance() As Boolean
            ' Both conditions must hold. A set appearance that the holder reports as not worth
            ' saving is left out of designer code and of GetObjectData.
            Return Me.HasIconAreaAppearance AndAlso Me.iconAreaAppearanceHolder.ShouldSerialize()
        End Function

        ''' <summary>
        ''' Resets the property to its default value
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)>
        Public Sub ResetIconAreaAppearance()
            ' The holder is reset, not discarded, so its change handler stays attached. When
            ' nothing is set, no notification is raised.
            If Me.HasIconAreaAppearance Then
                Me.iconAreaAppearanceHolder.Reset()
                Me.NotifyPropChange(PropertyIds.IconAreaAppearance)
            End If
        End Sub

#End Region ' IconAreaAppearance

#Region "IconAreaExpandedAppearance"

        ''' <summary>
        ''' Appearance for the icon area of expanded portion of the menu.
        ''' </summary>
        <LocalizedCategory("LC_Appearance")>
        <LocalizedDescription("LD_MenuSettings_P_IconAreaExpandedAppearance")>
        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Visible)>
        Public Property IconAreaExpandedAppearance() As AppearanceBase
            Get
                ' Same lazy creation and collection rules as IconAreaAppearance.
                If Me.iconAreaExpandedAppearanceHolder Is Nothing Then
                    Me.iconAreaExpandedAppearanceHolder = New AppearanceHolder()
                    AddHandler Me.iconAreaExpandedAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                If Me.ToolbarsManager IsNot Nothing Then
                    Me.iconAreaExpandedAppearanceHolder.Collection = Me.ToolbarsManager.Appearances
                End If

                Return Me.iconAreaExpandedAppearanceHolder.Appearance
            End Get
            Set(ByVal value As AppearanceBase)
                ' Same identity check as the IconAreaAppearance setter.
                If Me.iconAreaExpandedAppearanceHolder Is Nothing OrElse
                    False = Me.iconAreaExpandedAppearanceHolder.HasAppearance OrElse
                    value IsNot Me.iconAreaExpandedAppearanceHolder.Appearance Then

                    If Me.iconAreaExpandedAppearanceHolder Is Nothing Then
                        Me.iconAreaExpandedAppearanceHolder = New AppearanceHolder()
                        AddHandler Me.iconAreaExpandedAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If

                    If Me.ToolbarsManager IsNot Nothing Then
                        Me.iconAreaExpandedAppearanceHolder.Collection = Me.ToolbarsManager.Appearances
                    End If

                    Me.iconAreaExpandedAppearanceHolder.Appearance = value

                    Me.NotifyPropChange(PropertyIds.IconAreaExpandedAppearance)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns true if the IconAreaExpandedAppearance property hase been set.
        ''' </summary>
        ''' <remarks><p class="body">This is the standard 'Has' property that can be used to determine if the IconAreaExpandedAppearance property has been set.</p></remarks>
        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
        <System.ComponentModel.Browsable(False)>
        Public ReadOnly Property HasIconAreaExpandedAppearance() As Boolean
            Get
                Return Me.iconAreaExpandedAppearanceHolder IsNot Nothing AndAlso True = Me.iconAreaExpandedAppearanceHolder.HasAppearance
            End Get
        End Property

        ''' <summary>
        ''' Used by the designer to control the serialization of the property
        ''' </summary>
        Protected Function ShouldSerializeIconAreaExpandedAppearance() As Boolean
            Return Me.HasIconAreaExpandedAppearance AndAlso Me.iconAreaExpandedAppearanceHolder.ShouldSerialize()
        End Function

        ''' <summary>
        ''' Resets the property to its default value
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)>
        Public Sub ResetIconAreaExpandedAppearance()
            ' The holder is kept and no notification is raised when nothing is set.
            If Me.HasIconAreaExpandedAppearance Then
                Me.iconAreaExpandedAppearanceHolder.Reset()
                Me.NotifyPropChange(PropertyIds.IconAreaExpandedAppearance)
            End If
        End Sub

#End Region ' IconAreaExpandedAppearance

        ' Option to paint the side strip even for single column menus.
#Region "IsSideStripVisible"

        ''' <summary>
        ''' Indicates whether the popup menu side strip is visible.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">Side strip is by default visible only if at least one of the tools shown in the popup has a HotKeyPrefix and the popup menu has at least 2 toolbar columns.</p>
        ''' </remarks>
        <LocalizedDescription("LD_MenuSettings_P_IsSideStripVisible")>
        <LocalizedCategory("LC_Appearance")>
        Public Property IsSideStripVisible() As DefaultableBoolean
            Get
                Return Me._isSideStripVisible
            End Get
            Set(ByVal value As DefaultableBoolean)
                ' Listeners fire only on a real change, so repeated assignments of the same value
                ' are silent.
                If value <> Me._isSideStripVisible Then
                    Me._isSideStripVisible = value
                    Me.NotifyPropChange(PropertyIds.IsSideStripVisible)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Used by the designer to control the serialization of the property
        ''' </summary>
        Protected Function ShouldSerializeIsSideStripVisible() As Boolean
            ' Default is never persisted, because resolution treats it as "ask the control".
            Return DefaultableBoolean.Default <> Me._isSideStripVisible
        End Function

        ''' <summary>
        ''' Resets the property to its default value
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)>
        Public Sub ResetIsSideStripVisible()
            ' Goes through the setter, so a notification fires only if the value was not already
            ' Default.
            Me.IsSideStripVisible = DefaultableBoolean.Default
        End Sub

#End Region ' IsSideStripVisible

#Region "PopupStyle"

        ''' <summary>
        ''' Default is not a visual style of its own. MenuSettingsResolved turns it into Menu when
        ''' neither the tool nor the control sets one.
        ''' </summary>
        Private _popupStyle As PopupStyle = PopupStyle.Default

        ''' <summary>
        ''' Property for setting the look of the popup tool.
        ''' </summary>
        <LocalizedDescription("LD_MenuSettings_P_PopupStyle")>
        <LocalizedCategory("LC_Appearance")>
        Public Property PopupStyle() As PopupStyle
            Get
                Return Me._popupStyle
            End Get
            Set(ByVal value As PopupStyle)
                If value <> Me._popupStyle Then
                    ' Validated only when the value changes. A value outside the PopupStyle enum
                    ' throws InvalidEnumArgumentException and leaves the field untouched.
                    If Not System.Enum.IsDefined(GetType(PopupStyle), value) Then
                        Throw New System.ComponentModel.InvalidEnumArgumentException(SR.GetString("LE_V2_Exception_31"))
                    End If

                    Me._popupStyle = value

                    Me.NotifyPropChange(PropertyIds.PopupStyle)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Used by the designer to control the serialization of the property
        ''' </summary>
        Protected Friend Function ShouldSerializePopupStyle() As Boolean
            ' Default is left out of serialization.
            Return PopupStyle.Default <> Me._popupStyle
        End Function

        ''' <summary>
        ''' Resets the property to its default value
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)>
        Public Sub ResetPopupStyle()
            ' Routed through the setter, so the enum check and the change notification both apply.
            Me.PopupStyle = PopupStyle.Default
        End Sub

#End Region ' PopupStyle

#Region "SideStipAppearance"

        ''' <summary>
        ''' Appearance for the sidestrip of the menu. If the popup menu doesn't have ShowInvisibleMenuGroup
        ''' colun and AllowCustomizingVisiblity set to true however then the sidestrip will contain some extra 
        ''' information by default such as help on how to expand the menu. In that case the sidestrip text 
        ''' will be displayed using this appearance.
        ''' </summary>
        <LocalizedDescription("LD_MenuSettings_P_SideStripAppearance")>
        <LocalizedCategory("LC_Appearance")>
        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Visible)>
        Public Property SideStripAppearance() As AppearanceBase
            Get
                ' Same lazy creation and collection rules as IconAreaAppearance.
                If Me.sideStripAppearanceHolder Is Nothing Then
                    Me.sideStripAppearanceHolder = New AppearanceHolder()
                    AddHandler Me.sideStripAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                If Me.ToolbarsManager IsNot Nothing Then
                    Me.sideStripAppearanceHolder.Collection = Me.ToolbarsManager.Appearances
                End If

                Return Me.sideStripAppearanceHolder.Appearance
            End Get
            Set(ByVal value As AppearanceBase)
                ' Same identity check as the IconAreaAppearance setter.
                If Me.sideStripAppearanceHolder Is Nothing OrElse
                    False = Me.sideStripAppearanceHolder.HasAppearance OrElse
                    value IsNot Me.sideStripAppearanceHolder.Appearance Then

                    If Me.sideStripAppearanceHolder Is Nothing Then
                        Me.sideStripAppearanceHolder = New AppearanceHolder()
                        AddHandler Me.sideStripAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If

                    If Me.ToolbarsManager IsNot Nothing Then
                        Me.sideStripAppearanceHolder.Collection = Me.ToolbarsManager.Appearances
                    End If

                    Me.sideStripAppearanceHolder.Appearance = value

                    Me.NotifyPropChange(PropertyIds.SideStripAppearance)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns true if the SideStripAppearance property hase been set.
        ''' </summary>
        ''' <remarks><p class="body">This is the standard 'Has' property that can be used to determine if the SideStripAppearance property has been set.</p></remarks>
        <System.ComponentModel.Browsable(False)>
        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
        Public ReadOnly Property HasSideStripAppearance() As Boolean
            Get
                ' A missing holder counts as not set.
                Return Me.sideStripAppearanceHolder IsNot Nothing AndAlso True = Me.sideStripAppearanceHolder.HasAppearance
            End Get
        End Property

        ''' <summary>
        ''' Used by the designer to control the serialization of the property
        ''' </summary>
        Protected Function ShouldSerializeSideStripAppearance() As Boolean
            Return Me.HasSideStripAppearance AndAlso Me.sideStripAppearanceHolder.ShouldSerialize()
        End Function

        ''' <summary>
        ''' Resets the property to its default value
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)>
        Public Sub ResetSideStripAppearance()
            ' The holder is kept and no notification is raised when nothing is set.
            If Me.HasSideStripAppearance Then
                Me.sideStripAppearanceHolder.Reset()
                Me.NotifyPropChange(PropertyIds.SideStripAppearance)
            End If
        End Sub

#End Region ' SideStipAppearance

#Region "SideStripImagePadding"

        ''' <summary>
        ''' -1 marks "not set". Resolution treats any negative value as unset, but only exactly -1
        ''' is skipped when serializing. For example, -5 is written out yet still resolves to the
        ''' control value or the built-in default.
        ''' </summary>
        Private _sideStripImagePadding As Integer = -1

        ''' <summary>
        ''' Gets/sets the padding around the side strip image.
        ''' </summary>
        <LocalizedDescription("LD_MenuSettings_P_SideStripImagePadding")>
        <LocalizedCategory("LC_Appearance")>
        Public Property SideStripImagePadding() As Integer
            Get
                Return Me._sideStripImagePadding
            End Get
            Set(ByVal value As Integer)
                ' No range check is made. Zero and negative values are stored as given.
                If value <> Me._sideStripImagePadding Then
                    Me._sideStripImagePadding = value

                    Me.NotifyPropChange(PropertyIds.SideStripImagePadding)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Used by the designer to control the serialization of the property
        ''' </summary>
        Protected Friend Function ShouldSerializeSideStripImagePadding() As Boolean
            Return -1 <> Me._sideStripImagePadding
        End Function

        ''' <summary>
        ''' Resets the property to its default value
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)>
        Public Sub ResetSideStripImagePadding()
            Me.SideStripImagePadding = -1
        End Sub

#End Region ' SideStripImagePadding

#Region "SideStripText"

        ''' <summary>
        ''' Gets/sets the text to display in the side strip.
        ''' </summary>
        <LocalizedDescription("LD_MenuSettings_P_SideStripText")>
        <LocalizedCategory("LC_Appearance")>
        <System.ComponentModel.Localizable(True)>
        Public Property SideStripText() As String
            Get
                Return Me._sideStripText
            End Get
            Set(ByVal value As String)
                ' The shared String.Equals is ordinal and null-safe, and Nothing is not equal to
                ' an empty string. So changing Nothing to "" still counts as a change and
                ' notifies.
                If Not String.Equals(value, Me._sideStripText) Then
                    Me._sideStripText = value

                    Me.NotifyPropChange(PropertyIds.SideStripText)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Used by the designer to control the serialization of the property
        ''' </summary>
        Protected Friend Function ShouldSerializeSideStripText() As Boolean
            ' Nothing and an empty string are both treated as unset, so neither is persisted.
            Return Me._sideStripText IsNot Nothing AndAlso Me._sideStripText.Length > 0
        End Function

        ''' <summary>
        ''' Resets the property to its default value
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)>
        Public Sub ResetSideStripText()
            ' Reset stores an empty string, not Nothing. On a fresh object this still raises one
            ' notification, because the field starts as Nothing.
            Me.SideStripText = String.Empty
        End Sub

        ''' <summary>
        ''' Nothing and String.Empty mean the same thing to serialization and to resolution.
        ''' </summary>
        Private _sideStripText As String = Nothing

#End Region ' SideStripText

#Region "SideStripWidth"

        ''' <summary>
        ''' Gets/sets the width of the side strip.
        ''' </summary>
        <LocalizedCategory("LC_Appearance")>
        <LocalizedDescription("LD_MenuSettings_P_SideStripWidth")>
        Public Property SideStripWidth() As Integer
            Get
                Return Me._sideStripWidth
            End Get
            Set(ByVal value As Integer)
                ' No range check is made here. Resolution ignores zero and negative widths.
                If value <> Me._sideStripWidth Then
                    Me._sideStripWidth = value

                    Me.NotifyPropChange(PropertyIds.SideStripWidth)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Used by the designer to control the serialization of the property
        ''' </summary>
        Protected Friend Function ShouldSerializeSideStripWidth() As Boolean
            ' 0 means unset. Negative widths are persisted, but resolution only accepts values
            ' above zero, so they fall through to the control or default width.
            Return 0 <> Me._sideStripWidth
        End Function

        ''' <summary>
        ''' Resets the property to its default value
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)>
        Public Sub ResetSideStripWidth()
            Me.SideStripWidth = 0
        End Sub

        Private _sideStripWidth As Integer = 0

#End Region ' SideStripWidth

#End Region ' Properties - General

#Region "Reset"

        ''' <summary>
        ''' Resets all the properties to their default values.
        ''' </summary>
        Public Overrides Sub Reset()
            ' The base properties are reset first, then the menu-specific ones. Each reset raises
            ' its own notification only if its value was set.
            MyBase.Reset()

            ' Properties specific to menus
            Me.ResetIconAreaAppearance()
            Me.ResetIconAreaExpandedAppearance()
            Me.ResetIsSideStripVisible()
            Me.ResetPopupStyle()
            Me.ResetSideStripAppearance()
            Me.ResetSideStripText()
            Me.ResetSideStripWidth()
            Me.ResetSideStripImagePadding()
        End Sub

#End Region ' Reset

#Region "OnSubObjectPropChanged"

        ''' <summary>
        ''' Called when a sub object property is changed.
        ''' </summary>
        ''' <param name="propChange">The notification object</param>
        Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As PropChangeInfo)
            ' Matched by reference to each holder's root appearance. The first match claims the
            ' change and stops, and a change nobody matches goes to the base class. The Has check
            ' also keeps a missing holder from being dereferenced.
            If Me.HasSideStripAppearance AndAlso
                Me.sideStripAppearanceHolder.RootAppearance Is propChange.Source Then
                Me.NotifyPropChange(PropertyIds.SideStripAppearance, propChange)
                Return
            End If

            If Me.HasIconAreaAppearance AndAlso
                Me.iconAreaAppearanceHolder.RootAppearance Is propChange.Source Then
                Me.NotifyPropChange(PropertyIds.IconAreaAppearance, propChange)
                Return
            End If

            If Me.HasIconAreaExpandedAppearance AndAlso
                Me.iconAreaExpandedAppearanceHolder.RootAppearance Is propChange.Source Then
                Me.NotifyPropChange(PropertyIds.IconAreaExpandedAppearance, propChange)
                Return
            End If

            ' Changes from appearances that this class does not own are left to the base
            ' implementation.
            MyBase.OnSubObjectPropChanged(propChange)
        End Sub

#End Region ' OnSubObjectPropChanged

#Region "Initialize"

        ''' <summary>
        ''' Called when settings object is hooked up into the app style library.
        ''' </summary>
        ''' <param name="owner">The object that owns this object.</param>
        Protected Friend Overrides Sub Initialize(ByVal owner As Object)
            ' Only holders that already exist, such as deserialized ones, are wired here. Holders
            ' created later through the getters wire themselves. Without a toolbars manager,
            ' nothing is attached.
            MyBase.Initialize(owner)

            If Me.ToolbarsManager IsNot Nothing Then
                ' Properties specific to menus
                If Me.iconAreaAppearanceHolder IsNot Nothing Then
                    Me.iconAreaAppearanceHolder.Collection = Me.ToolbarsManager.Appearances
                    RemoveHandler Me.iconAreaAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    AddHandler Me.iconAreaAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                If Me.iconAreaExpandedAppearanceHolder IsNot Nothing Then
                    Me.iconAreaExpandedAppearanceHolder.Collection = Me.ToolbarsManager.Appearances
                    RemoveHandler Me.iconAreaExpandedAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    AddHandler Me.iconAreaExpandedAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                If Me.sideStripAppearanceHolder IsNot Nothing Then
                    Me.sideStripAppearanceHolder.Collection = Me.ToolbarsManager.Appearances
                    RemoveHandler Me.sideStripAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    AddHandler Me.sideStripAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
            End If
        End Sub

#End Region ' Initialize

#Region "ShouldSerialize"

        ''' <summary>
        ''' A single non-default value anywhere, in the base or here, makes the whole settings
        ''' object serialize.
        ''' </summary>
        Protected Friend Overrides Function ShouldSerialize() As Boolean
            Return MyBase.ShouldSerialize() OrElse
                Me.ShouldSerializeIconAreaAppearance() OrElse
                Me.ShouldSerializeIconAreaExpandedAppearance() OrElse
                Me.ShouldSerializeIsSideStripVisible() OrElse
                Me.ShouldSerializePopupStyle() OrElse
                Me.ShouldSerializeSideStripAppearance() OrElse
                Me.ShouldSerializeSideStripImagePadding() OrElse
                Me.ShouldSerializeSideStripText() OrElse
                Me.ShouldSerializeSideStripWidth()
        End Function

#End Region ' ShouldSerialize

    End Class

#Region "MenuSettingsResolved Class"

    ''' <summary>
    ''' This objects is used to resolve the MenuSettings properties for a popup menu tool
    ''' </summary>
    Public Class MenuSettingsResolved

#Region "Private Vars"

        ' private member variables

        Private _popupMenuTool As PopupMenuTool = Nothing

#End Region ' Private Vars

#Region "Constructor"

        ''' <summary>
        ''' Every resolved value reads through the tool's Settings and its
        ''' ToolbarsManager.MenuSettings. Both must be reachable whenever a property is read,
        ''' because nothing here checks for Nothing.
        ''' </summary>
        Friend Sub New(ByVal menuTool As PopupMenuTool)
            Me._popupMenuTool = menuTool
        End Sub

#End Region ' Constructor

#Region "IsSideStripVisibleResolved"

        ''' <summary>
        ''' Returns the resolved value of the <see cref="MenuSettings.IsSideStripVisible"/> 
        ''' based on where that can be specified. For example, several different popup tools 
        ''' can show the same menu instance. Since this is on a ToolSettings and ToolType itself
        ''' determines its settings, the value of this property may be different depending on which exact
        ''' tool is showing the popup.
        ''' </summary>
        ''' <see cref="MenuSettings.IsSideStripVisible"/>
        Public ReadOnly Property IsSideStripVisibleResolved() As Boolean
            Get
                ' Tool setting, then control setting, then the default setting.
                Return Me.ResolveDefaultableBoolean(Me._popupMenuTool.Settings.IsSideStripVisible, Me._popupMenuTool.ToolbarsManager.MenuSettings.IsSideStripVisible, False)
            End Get
        End Property

#End Region ' IsSideStripVisibleResolved

#Region "PopupStyleResolved"

        ''' <summary>
        ''' Returns the resolved value of the PopupStyle property.
        ''' </summary>
        Public ReadOnly Property PopupStyleResolved() As PopupStyle
            Get
                ' A task pane toolbar menu always resolves to Menu, regardless of the tool or
                ' control settings.
                If TypeOf Me._popupMenuTool Is TaskPaneToolbarMenuTool Then
                    Return PopupStyle.Menu
                End If

                ' A non-default setting on the tool takes precedence over the control setting.
                If PopupStyle.Default <> Me._popupMenuTool.Settings.PopupStyle Then
                    Return Me._popupMenuTool.Settings.PopupStyle
                End If

                If PopupStyle.Default <> Me._popupMenuTool.ToolbarsManager.MenuSettings.PopupStyle Then
                    Return Me._popupMenuTool.ToolbarsManager.MenuSettings.PopupStyle
                End If

                ' Built-in fallback, used when both the tool and the control leave PopupStyle at
                ' Default.
                Return PopupStyle.Menu
            End Get
        End Property

#End Region ' PopupStyleResolved

#Region "SideStripImagePaddingResolved"

        ''' <summary>
        ''' Returns the resolved value of the SideStripImagePadding property.
        ''' </summary>
        Public ReadOnly Property SideStripImagePaddingResolved() As Integer
            Get
                ' Zero is a valid padding here. Only negative values, including the -1 default,
                ' defer to the next level.
                If Me._popupMenuTool.Settings.SideStripImagePadding >= 0 Then
                    Return Me._popupMenuTool.Settings.SideStripImagePadding
                End If

                If Me._popupMenuTool.ToolbarsManager.MenuSettings.SideStripImagePadding >= 0 Then
                    Return Me._popupMenuTool.ToolbarsManager.MenuSettings.SideStripImagePadding
                End If

                ' Used when the tool and the control padding are both negative.
                Return PopupMenuTool.DEFAULT_SIDESTRIP_IMAGE_PADDING
            End Get
        End Property

#End Region ' SideStripImagePaddingResolved

#Region "SideStripTextResolved"

        ''' <summary>
        ''' Returns the resolved value of the SideStripText property.
        ''' </summary>
        Public ReadOnly Property SideStripTextResolved() As String
            Get
                ' An empty tool text defers to the control, the same as Nothing. The result is
                ' never Nothing, only a text or String.Empty.
                If Me._popupMenuTool.Settings.SideStripText IsNot Nothing AndAlso Me._popupMenuTool.Settings.SideStripText.Length > 0 Then
                    Return Me._popupMenuTool.Settings.SideStripText
                End If

                If Me._popupMenuTool.ToolbarsManager.MenuSettings.SideStripText IsNot Nothing AndAlso Me._popupMenuTool.ToolbarsManager.MenuSettings.SideStripText.Length > 0 Then
                    Return Me._popupMenuTool.ToolbarsManager.MenuSettings.SideStripText
                End If

                Return String.Empty
            End Get
        End Property

#End Region ' SideStripTextResolved

#Region "SideStripWidthResolved"

        ''' <summary>
        ''' Returns the resolved value of the SideStripWidth.
        ''' </summary>
        Public ReadOnly Property SideStripWidthResolved() As Integer
            Get
                ' Zero and negative widths defer. For example, tool 0 with control 30 resolves to
                ' 30, and tool 0 with control 0 gives the built-in default width.
                If 0 < Me._popupMenuTool.Settings.SideStripWidth Then
                    Return Me._popupMenuTool.Settings.SideStripWidth
                End If

                If 0 < Me._popupMenuTool.ToolbarsManager.MenuSettings.SideStripWidth Then
                    Return Me._popupMenuTool.ToolbarsManager.MenuSettings.SideStripWidth
                End If

                Return PopupMenuTool.DEFAULT_SIDESTRIP_WIDTH
            End Get
        End Property

#End Region ' SideStripWidthResolved

#Region "ToolDisplayStyleResolved"

        ''' <summary>
        ''' Returns a ToolDisplayStyle value indicating how a tool should be rendered within the toolbar.
        ''' </summary>
        Public ReadOnly Property ToolDisplayStyleResolved() As ToolDisplayStyle
            Get
                ' If the tool display style is ToolDisplayStyle.Default then use the control's
                ' setting, and if that is also Default fall back to DefaultForToolType.
                If Me._popupMenuTool.Settings.ToolDisplayStyle <> ToolDisplayStyle.Default Then
                    Return Me._popupMenuTool.Settings.ToolDisplayStyle
                End If

                If Me._popupMenuTool.ToolbarsManager.MenuSettings.ToolDisplayStyle <> ToolDisplayStyle.Default Then
                    Return Me._popupMenuTool.ToolbarsManager.MenuSettings.ToolDisplayStyle
                End If

                Return ToolDisplayStyle.DefaultForToolType
            End Get
        End Property

#End Region ' ToolDisplayStyleResolved

#Region "ResolveDefaultableBoolean"

        ''' <summary>
        ''' The primary value wins unless it is Default. For example, (Default, True, False) gives
        ''' True, (False, True, any) gives False, and (Default, Default, x) gives x.
        ''' </summary>
        Private Function ResolveDefaultableBoolean(ByVal primaryBool As DefaultableBoolean,
            ByVal secondaryBool As DefaultableBoolean,
            ByVal defaultBool As Boolean) As Boolean
            Select Case primaryBool
                Case DefaultableBoolean.True
                    Return True
                Case DefaultableBoolean.Default
                    Select Case secondaryBool
                        Case DefaultableBoolean.True
                            Return True
                        Case DefaultableBoolean.Default
                            Return defaultBool
                        ' A secondary False, or any value outside the enum, resolves to False
                        ' rather than to the default.
                        Case Else
                            Return False
                    End Select
                Case DefaultableBoolean.False
                    Return False
                ' A primary value outside the enum resolves to False.
                Case Else
                    Return False
            End Select
        End Function

#End Region ' ResolveDefaultableBoolean

    End Class

#End Region ' MenuSettingsResolved Class

End Namespace
