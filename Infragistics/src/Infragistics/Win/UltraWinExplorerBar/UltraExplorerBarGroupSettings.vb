' Holds a group's display and behavior settings. Each setting starts at a Default value, -1 or
' Nothing, which means "not set here", and two resolved-margin properties swap unset sides for
' numbers chosen by view style. Every public setter stores only a changed value and raises
' NotifyPropChange with its PropertyIds entry. The appearance and margin sub-objects are created
' lazily by their getters, and their SubObjectPropChanged events are routed through
' OnSubObjectPropChanged to the matching property id. Persistence uses named entries:
' GetObjectData writes only entries whose ShouldSerialize method reports a non-default value, and
' the serialization constructor resets every field before reading back the names it recognizes.
' Reset restores the defaults, and Clone and InitializeFrom copy the stored settings, with margins
' copied into new objects owned by the receiving instance.
Imports System.ComponentModel
Imports System.Text
Imports System.Runtime.Serialization

Imports Infragistics.Win
Imports Infragistics.Win.UltraWinExplorerBar
Imports Infragistics.Shared.Serialization

Namespace Infragistics.Win.UltraWinExplorerBar

    ''' <summary>
    ''' Settings object for an UltraExplorerBarGroup.
    ''' </summary>
    <Serializable(), TypeConverter( GetType(ExpandableObjectConverter) )> _
    Public Class UltraExplorerBarGroupSettings
        Inherits UltraExplorerBarSettingsBase
        Implements ISerializable

#Region "Private Var"

        ''' <summary>
        ''' Each DefaultableBoolean field starts at Default, which its ShouldSerialize method treats
        ''' as unset, so only an explicit True or False is persisted.
        ''' </summary>
        Private _allowDrag As DefaultableBoolean = DefaultableBoolean.Default
        Private _allowItemDrop As DefaultableBoolean = DefaultableBoolean.Default
        Private _allowItemUncheck As DefaultableBoolean = DefaultableBoolean.Default

        ''' <summary>
        ''' Nothing until the AppearancesSmall or AppearancesLarge getter, or deserialization,
        ''' supplies an object; HasAppearancesSmall and HasAppearancesLarge test this without
        ''' creating one.
        ''' </summary>
        Private _appearancesSmall As UltraExplorerBarGroupAppearances = Nothing
        Private _appearancesLarge As UltraExplorerBarGroupAppearances = Nothing

        ''' <summary>
        ''' Like the DefaultableBoolean fields, the enum fields use their Default member as the
        ''' unset marker in the ShouldSerialize checks.
        ''' </summary>
        Private _headerButtonStyle As UIElementButtonStyle = UIElementButtonStyle.Default
        Private _borderStyleItemArea As UIElementBorderStyle = UIElementBorderStyle.Default
        Private _headerVisible As DefaultableBoolean = DefaultableBoolean.Default

        ''' <summary>
        ''' Stored margins use -1 on a side to mean unset, while the Resolved field is rebuilt on
        ''' every read of ItemAreaOuterMarginsResolved and holds only the last computed result.
        ''' </summary>
        Private _itemAreaOuterMargins As Margins = Nothing
        Private _itemAreaOuterMarginsResolved As Margins = Nothing
        Private _itemSort As ItemSortType = ItemSortType.Default
        ''' <summary>
        ''' The setter compares this by reference. GetObjectData writes no entry for it, and
        ''' InitializeFrom hands the same instance to the copy.
        ''' </summary>
        Private _itemSortComparer As IComparer = Nothing

        Private _style As GroupStyle = GroupStyle.Default
        ''' <summary>
        ''' -1 marks an unset height; the setter rejects anything below -1, and
        ''' ShouldSerializeContainerHeight treats -1 as the default.
        ''' </summary>
        Private _containerHeight As Integer = -1

        ''' <summary>
        ''' Same scheme as the outer margins: -1 per side means unset, and the Resolved field is
        ''' recomputed by ItemAreaInnerMarginsResolved on each read.
        ''' </summary>
        Private _itemAreaInnerMargins As Margins = Nothing
        Private _itemAreaInnerMarginsResolved As Margins = Nothing

        Private _navigationAllowHide As DefaultableBoolean = DefaultableBoolean.Default
        Private _showExpansionIndicator As DefaultableBoolean = DefaultableBoolean.Default

#End Region ' Private Var

#Region "Constructor"

        ''' <summary>
        ''' Leaves every setting at its field initializer value and passes the owner to the base
        ''' class, which the Group property later casts.
        ''' </summary>
        Public Sub New(ByVal owner As Object)
            MyBase.New(owner)
        End Sub

#Region "New with SerializationInfo and StreamingContext"

        ''' <summary>
        ''' The base deserialization runs first, then each field is reset, so any entry missing from
        ''' the stream leaves that setting at its default.
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)

            Me._allowDrag = DefaultableBoolean.Default
            Me._allowItemDrop = DefaultableBoolean.Default
            Me._allowItemUncheck = DefaultableBoolean.Default

            Me._appearancesSmall = Nothing
            Me._appearancesLarge = Nothing

            Me._headerButtonStyle = UIElementButtonStyle.Default
            Me._borderStyleItemArea = UIElementBorderStyle.Default
            Me._headerVisible = DefaultableBoolean.Default

            Me._itemAreaOuterMargins = Nothing
            Me._itemAreaOuterMarginsResolved = Nothing
            Me._itemSort = ItemSortType.Default
            Me._itemSortComparer = Nothing

            Me._style = GroupStyle.Default
            Me._containerHeight = -1

            Me._itemAreaInnerMargins = Nothing
            Me._itemAreaInnerMarginsResolved = Nothing

            Me._navigationAllowHide = DefaultableBoolean.Default
            Me._showExpansionIndicator = DefaultableBoolean.Default

            ' Entries are matched by the same names GetObjectData writes; any other name,
            ' including entries the base class handles, falls through the Select Case and is
            ' ignored. Each value goes through Utils.DeserializeProperty with the field's current
            ' default as its third argument.
            For Each entry As SerializationEntry In info
                Select Case entry.Name

                    Case "AllowDrag"
                        Me._allowDrag = DirectCast(Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), Me._allowDrag), DefaultableBoolean)
                        Continue For
                    Case "AllowItemDrop"
                        Me._allowItemDrop = DirectCast(Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), Me._allowItemDrop), DefaultableBoolean)
                        Continue For
                    Case "AllowItemUncheck"
                        Me._allowItemUncheck = DirectCast(Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), Me._allowItemUncheck), DefaultableBoolean)
                        Continue For

                    ' Initialize later passes this settings object to any appearances restored
                    ' here, since it calls Initialize on them whenever the field is set.
                    Case "AppearancesLarge"
                        Me._appearancesLarge = DirectCast(Utils.DeserializeProperty(entry, GetType(UltraExplorerBarGroupAppearances), Me._appearancesLarge), UltraExplorerBarGroupAppearances)
                        Continue For
                    Case "AppearancesSmall"
                        Me._appearancesSmall = DirectCast(Utils.DeserializeProperty(entry, GetType(UltraExplorerBarGroupAppearances), Me._appearancesSmall), UltraExplorerBarGroupAppearances)
                        Continue For

                    Case "ContainerHeight"
                        Me._containerHeight = DirectCast(Utils.DeserializeProperty(entry, GetType(Integer), Me._containerHeight), Integer)
                        Continue For

                    Case "HeaderButtonStyle"
                        Me._headerButtonStyle = DirectCast(Utils.DeserializeProperty(entry, GetType(UIElementButtonStyle), Me._headerButtonStyle), UIElementButtonStyle)
                        Continue For
                    Case "BorderStyleItemArea"
                        Me._borderStyleItemArea = DirectCast(Utils.DeserializeProperty(entry, GetType(UIElementBorderStyle), Me._borderStyleItemArea), UIElementBorderStyle)
                        Continue For
                    Case "HeaderVisible"
                        Me._headerVisible = DirectCast(Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), Me._headerVisible), DefaultableBoolean)
                        Continue For

                    Case "ItemAreaOuterMargins"
                        Me._itemAreaOuterMargins = DirectCast(Utils.DeserializeProperty(entry, GetType(Margins), Me._itemAreaOuterMargins), Margins)
                        Continue For
                    Case "ItemAreaInnerMargins"
                        Me._itemAreaInnerMargins = DirectCast(Utils.DeserializeProperty(entry, GetType(Margins), Me._itemAreaInnerMargins), Margins)
                        Continue For
                    Case "ItemSort"
                        Me._itemSort = DirectCast(Utils.DeserializeProperty(entry, GetType(ItemSortType), Me._itemSort), ItemSortType)
                        Continue For

                    Case "NavigationAllowHide"
                        Me._navigationAllowHide = DirectCast(Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), Me._navigationAllowHide), DefaultableBoolean)
                        Continue For
                    Case "ShowExpansionIndicator"
                        Me._showExpansionIndicator = DirectCast(Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), Me._showExpansionIndicator), DefaultableBoolean)
                        Continue For

                    Case "Style"
                        Me._style = DirectCast(Utils.DeserializeProperty(entry, GetType(GroupStyle), Me._style), GroupStyle)
                        Continue For
                End Select

            Next

        End Sub

#End Region ' New with SerializationInfo and StreamingContext

#End Region ' Constructor

#Region "ISerializable implementation"

        ''' <summary>
        ''' ISerializable Implementation. Populates a SerializationInfo with the data needed to serialize the target object.
        ''' </summary>
        Private Shadows Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
            ' Base entries are written first. Each later entry is added only when its
            ' ShouldSerialize method reports a non-default value, so settings left at defaults add
            ' nothing beyond the base data. The names here must match the Case labels in the
            ' serialization constructor.
            MyBase.GetObjectData(info, context)

            If Me.ShouldSerializeAllowDrag Then
                Utils.SerializeProperty(info, "AllowDrag", Me._allowDrag)
            End If
            If Me.ShouldSerializeAllowItemDrop Then
                Utils.SerializeProperty(info, "AllowItemDrop", Me._allowItemDrop)
            End If
            If Me.ShouldSerializeAllowItemUncheck Then
                Utils.SerializeProperty(info, "AllowItemUncheck", Me._allowItemUncheck)
            End If

            If Me.ShouldSerializeAppearancesLarge Then
                Utils.SerializeProperty(info, "AppearancesLarge", Me._appearancesLarge)
            End If
            If Me.ShouldSerializeAppearancesSmall Then
                Utils.SerializeProperty(info, "AppearancesSmall", Me._appearancesSmall)
            End If

            ' -1 is never written, so a reader that finds no ContainerHeight entry keeps the -1 it
            ' assigned before the loop.
            If Me.ShouldSerializeContainerHeight Then
                Utils.SerializeProperty(info, "ContainerHeight", Me._containerHeight)
            End If

            If Me.ShouldSerializeHeaderButtonStyle Then
                Utils.SerializeProperty(info, "HeaderButtonStyle", Me._headerButtonStyle)
            End If
            If Me.ShouldSerializeBorderStyleItemArea Then
                Utils.SerializeProperty(info, "BorderStyleItemArea", Me._borderStyleItemArea)
            End If
            If Me.ShouldSerializeHeaderVisible Then
                Utils.SerializeProperty(info, "HeaderVisible", Me._headerVisible)
            End If

            ' Margins are written only if they were created and report something to save; an
            ' untouched margins object adds no entry.
            If Me.ShouldSerializeItemAreaOuterMargins Then
                Utils.SerializeProperty(info, "ItemAreaOuterMargins", Me._itemAreaOuterMargins)
            End If
            If Me.ShouldSerializeItemAreaInnerMargins Then
                Utils.SerializeProperty(info, "ItemAreaInnerMargins", Me._itemAreaInnerMargins)
            End If
            If Me.ShouldSerializeItemSort Then
                Utils.SerializeProperty(info, "ItemSort", Me._itemSort)
            End If

            If Me.ShouldSerializeNavigationAllowHide Then
                Utils.SerializeProperty(info, "NavigationAllowHide", Me._navigationAllowHide)
            End If
            If Me.ShouldSerializeShowExpansionIndicator Then
                Utils.SerializeProperty(info, "ShowExpansionIndicator", Me._showExpansionIndicator)
            End If

            If Me.ShouldSerializeStyle Then
                Utils.SerializeProperty(info, "Style", Me._style)
            End If

        End Sub

#End Region ' ISerializable implementation

#Region "Initialize"

        ''' <summary>
        ''' Appearances are initialized only if they already exist; reading AppearancesLarge or
        ''' AppearancesSmall directly would create empty ones as a side effect, which the Has checks
        ''' avoid.
        ''' </summary>
        Protected Friend Overrides Sub Initialize(ByVal owner As Object)
            MyBase.Initialize(owner)

            If Me.HasAppearancesLarge Then
                Me.AppearancesLarge.Initialize(Me)
            End If

            If Me.HasAppearancesSmall Then
                Me.AppearancesSmall.Initialize(Me)
            End If
        End Sub

#End Region ' Initialize

#Region "Settings Properties"

#Region "AllowDrag"

        <LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_UltraExplorerBarGroupSettings_P_AllowDrag")> _
        Public Property AllowDrag() As DefaultableBoolean
            Get
                Return Me._allowDrag
            End Get
            Set(ByVal Value As DefaultableBoolean)
                ' The equality test keeps repeated assignments of the same value silent, so
                ' NotifyPropChange fires only on a real change; the other simple setters in this
                ' class follow the same pattern.
                If Value <> Me._allowDrag Then
                    Me._allowDrag = Value

                    Me.NotifyPropChange(PropertyIds.AllowDrag)
                End If
            End Set
        End Property

#End Region ' AllowDrag

#Region "AllowItemDrop"

        <LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_UltraExplorerBarGroupSettings_P_AllowItemDrop")> _
        Public Property AllowItemDrop() As DefaultableBoolean
            Get
                Return Me._allowItemDrop
            End Get
            Set(ByVal Value As DefaultableBoolean)
                If Value <> Me._allowItemDrop Then
                    Me._allowItemDrop = Value

                    Me.NotifyPropChange(PropertyIds.AllowItemDrop)
                End If
            End Set
        End Property

#End Region ' AllowItemDrop

#Region "AllowItemUncheck"

        <LocalizedDescription("LD_UltraExplorerBarGroupSettings_P_AllowItemUncheck"), LocalizedCategory("LC_Behavior")> _
        Public Property AllowItemUncheck() As DefaultableBoolean
            Get
                Return Me._allowItemUncheck
            End Get
            Set(ByVal Value As DefaultableBoolean)
                If Value <> Me._allowItemUncheck Then
                    Me._allowItemUncheck = Value
                    Me.NotifyPropChange(PropertyIds.AllowItemUncheck)
                End If
            End Set
        End Property

#End Region ' AllowItemUncheck

#Region "AppearancesSmall"

        <LocalizedDescription("LD_UltraExplorerBarGroupSettings_P_AppearancesSmall"), LocalizedCategory("LC_Appearance"), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property AppearancesSmall() As UltraExplorerBarGroupAppearances
            Get
                ' Created on first access with this settings object as its owner, and its change
                ' event is wired to SubObjectPropChangeHandler, so edits inside it come back
                ' through OnSubObjectPropChanged as an AppearancesSmall change.
                If Me._appearancesSmall Is Nothing Then
                    Me._appearancesSmall = New UltraExplorerBarGroupAppearances(Me)
                    AddHandler Me._appearancesSmall.SubObjectPropChanged, Me.SubObjectPropChangeHandler

                End If

                Return Me._appearancesSmall
            End Get
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Public ReadOnly Property HasAppearancesSmall() As Boolean
            Get
                ' Reads the field, not the property, so asking never creates the appearances
                ' object.
                Return Not Me._appearancesSmall Is Nothing
            End Get
        End Property

#End Region ' AppearancesSmall

#Region "AppearancesLarge"

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content), LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_UltraExplorerBarGroupSettings_P_AppearancesLarge")> _
        Public ReadOnly Property AppearancesLarge() As UltraExplorerBarGroupAppearances
            Get
                ' Same lazy creation and event wiring as AppearancesSmall; changes inside it
                ' surface as PropertyIds.AppearancesLarge.
                If Me._appearancesLarge Is Nothing Then
                    Me._appearancesLarge = New UltraExplorerBarGroupAppearances(Me)
                    AddHandler Me._appearancesLarge.SubObjectPropChanged, Me.SubObjectPropChangeHandler

                End If

                Return Me._appearancesLarge
            End Get
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Public ReadOnly Property HasAppearancesLarge() As Boolean
            Get
                Return Not Me._appearancesLarge Is Nothing
            End Get
        End Property

#End Region ' AppearancesLarge

#Region "ContainerHeight"

        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_UltraExplorerBarGroupSettings_P_ContainerHeight")> _
        Public Property ContainerHeight() As Integer
            Get
                Return Me._containerHeight
            End Get
            Set(ByVal Value As Integer)
                ' Validation sits inside the change test, so assigning the current value never
                ' throws. Any value from -1 upward is stored, e.g. -1 (unset), 0 or 150, while -2
                ' raises ArgumentException with a resource message.
                If Value <> Me._containerHeight Then
                    If Value < -1 Then
                        Throw New ArgumentException(SR.GetString("LE_V2_Exception_12"))
                    End If

                    Me._containerHeight = Value

                    Me.NotifyPropChange(PropertyIds.ContainerHeight)
                End If
            End Set
        End Property

#End Region ' ContainerHeight

#Region "HeaderButtonStyle"

        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_UltraExplorerBarGroupSettings_P_HeaderButtonStyle")> _
        Public Property HeaderButtonStyle() As UIElementButtonStyle
            Get
                Return Me._headerButtonStyle
            End Get
            Set(ByVal Value As UIElementButtonStyle)
                If Value <> Me._headerButtonStyle Then
                    Me._headerButtonStyle = Value

                    Me.NotifyPropChange(PropertyIds.HeaderButtonStyle)
                End If
            End Set
        End Property

#End Region ' HeaderButtonStyle

#Region "BorderStyleItemArea"

        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_UltraExplorerBarGroupSettings_P_BorderStyleItemArea")> _
        Public Property BorderStyleItemArea() As UIElementBorderStyle
            Get
                Return Me._borderStyleItemArea
            End Get
            Set(ByVal Value As UIElementBorderStyle)
                If Value <> Me._borderStyleItemArea Then
                    Me._borderStyleItemArea = Value

                    Me.NotifyPropChange(PropertyIds.BorderStyleItemArea)
                End If
            End Set
        End Property

#End Region ' BorderStyleItemArea

#Region "HeaderVisible"

        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_UltraExplorerBarGroupSettings_P_HeaderVisible")> _
        Public Property HeaderVisible() As DefaultableBoolean
            Get
                Return Me._headerVisible
            End Get
            Set(ByVal Value As DefaultableBoolean)
                If Value <> Me._headerVisible Then
                    Me._headerVisible = Value

                    Me.NotifyPropChange(PropertyIds.HeaderVisible)
                End If
            End Set
        End Property

#End Region ' HeaderVisible

#Region "ItemAreaOuterMargins"

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content), LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_UltraExplorerBarGroupSettings_P_ItemAreaOuterMargins")> _
        Public ReadOnly Property ItemAreaOuterMargins() As Margins
            Get
                If Me._itemAreaOuterMargins Is Nothing Then
                    ' A fresh Margins has -1 on every side, so each side is unset and
                    ' ItemAreaOuterMarginsResolved will replace it with a view-style default until
                    ' a side is given a value.
                    Me._itemAreaOuterMargins = New Margins(-1, -1, -1, -1, False)
                    AddHandler Me._itemAreaOuterMargins.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                Return Me._itemAreaOuterMargins
            End Get
        End Property

#End Region ' ItemAreaOuterMargins

#Region "ItemAreaInnerMargins"

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content), LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_UltraExplorerBarGroupSettings_P_ItemAreaInnerMargins")> _
        Public ReadOnly Property ItemAreaInnerMargins() As Margins
            Get
                If Me._itemAreaInnerMargins Is Nothing Then
                    ' Starts all sides at -1 like the outer margins, so
                    ' ItemAreaInnerMarginsResolved supplies every side until one is set.
                    Me._itemAreaInnerMargins = New Margins(-1, -1, -1, -1, False)
                    AddHandler Me._itemAreaInnerMargins.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                Return Me._itemAreaInnerMargins
            End Get
        End Property

#End Region ' ItemAreaInnerMargins

#Region "ItemAreaOuterMarginsResolved"

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Public ReadOnly Property ItemAreaOuterMarginsResolved() As Margins
            Get
                ' Without an ExplorerBar there is no view style to resolve against, so a zeroed
                ' Margins is returned and the cached field is left as it was.
                If Me.ExplorerBar Is Nothing Then
                    Return New Margins(0, 0, 0, 0, False)
                End If

                ' A new object is built on every read, so each caller gets its own instance, and
                ' changing it does not affect the stored margins.
                Me._itemAreaOuterMarginsResolved = New Margins(0, 0, 0, 0, False)

                ' With Office2003 view style in navigation pane style, unset sides resolve to 0
                ' except Bottom, which resolves to 1; e.g. stored (-1, 4, -1, -1) gives (0, 4, 0,
                ' 1).
                If Me.ExplorerBar.IsViewStyleOffice2003 AndAlso Me.ExplorerBar.IsOutlookNavigationPaneStyle Then
                    If Me.ItemAreaOuterMargins.Left = -1 Then
                        Me._itemAreaOuterMarginsResolved.Left = 0
                    Else
                        Me._itemAreaOuterMarginsResolved.Left = Me.ItemAreaOuterMargins.Left
                    End If

                    If Me.ItemAreaOuterMargins.Top = -1 Then
                        Me._itemAreaOuterMarginsResolved.Top = 0
                    Else
                        Me._itemAreaOuterMarginsResolved.Top = Me.ItemAreaOuterMargins.Top
                    End If

                    If Me.ItemAreaOuterMargins.Right = -1 Then
                        Me._itemAreaOuterMarginsResolved.Right = 0
                    Else
                        Me._itemAreaOuterMarginsResolved.Right = Me.ItemAreaOuterMargins.Right
                    End If

                    If Me.ItemAreaOuterMargins.Bottom = -1 Then
                        Me._itemAreaOuterMarginsResolved.Bottom = 1
                    Else
                        Me._itemAreaOuterMarginsResolved.Bottom = Me.ItemAreaOuterMargins.Bottom
                    End If
                Else

                    ' Otherwise an unset side takes 1 in explorer bar view style (Top takes 0
                    ' there), 5 in listbar style and 2 in any other case. The view-style test
                    ' comes before the listbar test; e.g. in listbar style, stored (-1, -1, 3, -1)
                    ' gives (5, 5, 3, 5).
                    If Me.ItemAreaOuterMargins.Left = -1 Then
                        Me._itemAreaOuterMarginsResolved.Left = If(Me.ExplorerBar.IsViewStyleExplorerBar, 1, If(Me.ExplorerBar.IsListbarStyle, 5, 2))
                    Else
                        Me._itemAreaOuterMarginsResolved.Left = Me.ItemAreaOuterMargins.Left
                    End If

                    If Me.ItemAreaOuterMargins.Top = -1 Then
                        Me._itemAreaOuterMarginsResolved.Top = If(Me.ExplorerBar.IsViewStyleExplorerBar, 0, If(Me.ExplorerBar.IsListbarStyle, 5, 2))
                    Else
                        Me._itemAreaOuterMarginsResolved.Top = Me.ItemAreaOuterMargins.Top
                    End If

                    If Me.ItemAreaOuterMargins.Right = -1 Then
                        Me._itemAreaOuterMarginsResolved.Right = If(Me.ExplorerBar.IsViewStyleExplorerBar, 1, If(Me.ExplorerBar.IsListbarStyle, 5, 2))
                    Else
                        Me._itemAreaOuterMarginsResolved.Right = Me.ItemAreaOuterMargins.Right
                    End If

                    If Me.ItemAreaOuterMargins.Bottom = -1 Then
                        Me._itemAreaOuterMarginsResolved.Bottom = If(Me.ExplorerBar.IsViewStyleExplorerBar, 1, If(Me.ExplorerBar.IsListbarStyle, 5, 2))
                    Else
                        Me._itemAreaOuterMarginsResolved.Bottom = Me.ItemAreaOuterMargins.Bottom
                    End If
                End If

                Return Me._itemAreaOuterMarginsResolved
            End Get
        End Property

#End Region ' ItemAreaOuterMarginsResolved

#Region "ItemAreaInnerMarginsResolved"

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Public ReadOnly Property ItemAreaInnerMarginsResolved() As Margins
            Get
                ' Same guard as the outer margins: no ExplorerBar yields zeros without touching
                ' the cached field.
                If Me.ExplorerBar Is Nothing Then
                    Return New Margins(0, 0, 0, 0, False)
                End If

                ' Inner margins ignore navigation pane style: unset sides become 12, 9, 5 and 9
                ' (Left, Top, Right, Bottom) in explorer bar view style and 0 in every other
                ' style, while set sides, including 0, pass through unchanged.
                Me._itemAreaInnerMarginsResolved = New Margins(0, 0, 0, 0, False)

                If Me.ItemAreaInnerMargins.Left = -1 Then
                    Me._itemAreaInnerMarginsResolved.Left = If(Me.ExplorerBar.IsViewStyleExplorerBar, 12, 0)
                Else
                    Me._itemAreaInnerMarginsResolved.Left = Me.ItemAreaInnerMargins.Left
                End If

                If Me.ItemAreaInnerMargins.Top = -1 Then
                    Me._itemAreaInnerMarginsResolved.Top = If(Me.ExplorerBar.IsViewStyleExplorerBar, 9, 0)
                Else
                    Me._itemAreaInnerMarginsResolved.Top = Me.ItemAreaInnerMargins.Top
                End If

                If Me.ItemAreaInnerMargins.Right = -1 Then
                    Me._itemAreaInnerMarginsResolved.Right = If(Me.ExplorerBar.IsViewStyleExplorerBar, 5, 0)
                Else
                    Me._itemAreaInnerMarginsResolved.Right = Me.ItemAreaInnerMargins.Right
                End If

                If Me.ItemAreaInnerMargins.Bottom = -1 Then
                    Me._itemAreaInnerMarginsResolved.Bottom = If(Me.ExplorerBar.IsViewStyleExplorerBar, 9, 0)
                Else
                    Me._itemAreaInnerMarginsResolved.Bottom = Me.ItemAreaInnerMargins.Bottom
                End If

                Return Me._itemAreaInnerMarginsResolved
            End Get
        End Property

#End Region ' ItemAreaInnerMarginsResolved

#Region "ItemSort"

        <LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_UltraExplorerBarGroupSettings_P_ItemSort")> _
        Public Property ItemSort() As ItemSortType
            Get
                Return Me._itemSort
            End Get
            Set(ByVal Value As ItemSortType)
                If Value <> Me._itemSort Then
                    Me._itemSort = Value

                    Me.NotifyPropChange(PropertyIds.ItemSort)
                End If
            End Set
        End Property

#End Region ' ItemSort

#Region "ItemSortComparer"

        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property ItemSortComparer() As IComparer
            Get
                Return Me._itemSortComparer
            End Get
            Set(ByVal value As IComparer)
                ' IsNot compares references, so assigning a different comparer object, even one
                ' that sorts the same way, still raises a change.
                If value IsNot Me._itemSortComparer Then
                    Me._itemSortComparer = value

                    Me.NotifyPropChange(PropertyIds.ItemSortComparer)
                End If
            End Set
        End Property

#End Region ' ItemSortComparer

#Region "NavigationAllowHide"

        <LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_UltraExplorerBarGroupSettings_P_NavigationAllowHide")> _
        Public Property NavigationAllowHide() As DefaultableBoolean
            Get
                Return Me._navigationAllowHide
            End Get
            Set(ByVal Value As DefaultableBoolean)
                If Value <> Me._navigationAllowHide Then
                    Me._navigationAllowHide = Value

                    Me.NotifyPropChange(PropertyIds.NavigationAllowHide)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Default is the only value not persisted; this check is also part of the overall
        ''' ShouldSerialize and of GetObjectData.
        ''' </summary>
        Protected Function ShouldSerializeNavigationAllowHide() As Boolean
            Return Me._navigationAllowHide <> DefaultableBoolean.Default
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetNavigationAllowHide()
            ' Goes through the setter, so a notification is raised only when the value was not
            ' already Default.
            Me.NavigationAllowHide = DefaultableBoolean.Default
        End Sub

#End Region ' NavigationAllowHide

#Region "Style"

        <LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_UltraExplorerBarGroupSettings_P_Style")> _
        Public Property Style() As GroupStyle
            Get
                Return Me._style
            End Get
            Set(ByVal Value As GroupStyle)
                If Value <> Me._style Then
                    Me._style = Value

                    Me.NotifyPropChange(PropertyIds.Style)
                End If
            End Set
        End Property

#End Region ' Style

#Region "ShowExpansionIndicator"

        <LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_UltraExplorerBarGroupSettings_P_ShowExpansionIndicator")> _
        Public Property ShowExpansionIndicator() As DefaultableBoolean
            Get
                Return Me._showExpansionIndicator
            End Get
            Set(ByVal Value As DefaultableBoolean)
                If Value <> Me._showExpansionIndicator Then
                    Me._showExpansionIndicator = Value

                    Me.NotifyPropChange(PropertyIds.ShowExpansionIndicator)
                End If

            End Set
        End Property

#End Region ' ShowExpansionIndicator

#End Region ' Settings Properties

#Region "Internal Methods"

#Region "InternalSetStyle"

        ''' <summary>
        ''' Writes the field directly, skipping the Style setter's change test and its
        ''' NotifyPropChange call, so no notification is raised for this assignment.
        ''' </summary>
        Friend Sub InternalSetStyle(ByVal style As GroupStyle)
            Me._style = style
        End Sub

#End Region ' InternalSetStyle

#End Region ' Internal Methods

#Region "Sub Object Prop Change Handlers"

        Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As Infragistics.Shared.PropChangeInfo)
            ' Sources are matched by reference against the current fields, so after a margins
            ' reset swaps in a new object, only the new one is recognized; a change from an
            ' unmatched source is dropped. The incoming PropChangeInfo is passed along with the
            ' property id.
            If propChange.Source Is Me._appearancesLarge Then
                Me.NotifyPropChange(PropertyIds.AppearancesLarge, propChange)
            ElseIf propChange.Source Is Me._appearancesSmall Then
                Me.NotifyPropChange(PropertyIds.AppearancesSmall, propChange)
            ElseIf propChange.Source Is Me._itemAreaOuterMargins Then
                Me.NotifyPropChange(PropertyIds.ItemAreaOuterMargins, propChange)
            ElseIf propChange.Source Is Me._itemAreaInnerMargins Then
                Me.NotifyPropChange(PropertyIds.ItemAreaInnerMargins, propChange)
            End If
        End Sub

#End Region ' Sub Object Prop Change Handlers

#Region "Method Overrides"

#Region "ToString"

        Public Overrides Function ToString() As String
            ' In design mode an empty string is returned, otherwise the base text; settings with
            ' no ExplorerBar always get the base text.
            If Not Me.ExplorerBar Is Nothing Then
                If Me.ExplorerBar.IsDesignMode Then
                    Return String.Empty
                End If
            End If
            Return MyBase.ToString()
        End Function

#End Region ' ToString 

#Region "ShouldSerialize"

        Public Overrides Function ShouldSerialize() As Boolean
            ' OrElse stops at the first setting that differs from its default, and the base class
            ' is asked only when none of this class's settings qualify.
            Return Me.ShouldSerializeAllowDrag _
                OrElse Me.ShouldSerializeAllowItemDrop _
                OrElse Me.ShouldSerializeAllowItemUncheck _
                OrElse Me.ShouldSerializeAppearancesLarge _
                OrElse Me.ShouldSerializeAppearancesSmall _
                OrElse Me.ShouldSerializeContainerHeight _
                OrElse Me.ShouldSerializeHeaderButtonStyle _
                OrElse Me.ShouldSerializeBorderStyleItemArea _
                OrElse Me.ShouldSerializeHeaderVisible _
                OrElse Me.ShouldSerializeItemSort _
                OrElse Me.ShouldSerializeItemSortComparer _
                OrElse Me.ShouldSerializeStyle _
                OrElse Me.ShouldSerializeItemAreaOuterMargins _
                OrElse Me.ShouldSerializeItemAreaInnerMargins _
                OrElse Me.ShouldSerializeNavigationAllowHide _
                OrElse Me.ShouldSerializeShowExpansionIndicator _
                OrElse MyBase.ShouldSerialize()
        End Function

#End Region ' ShouldSerialize

#End Region ' Method Overrides

#Region "Individual Prop ShouldSerialize"

        Public Function ShouldSerializeAllowDrag() As Boolean
            Return Me._allowDrag <> DefaultableBoolean.Default
        End Function

        Public Function ShouldSerializeAllowItemDrop() As Boolean
            Return Me._allowItemDrop <> DefaultableBoolean.Default
        End Function

        Public Function ShouldSerializeAllowItemUncheck() As Boolean
            Return Me._allowItemUncheck <> DefaultableBoolean.Default
        End Function

        Public Function ShouldSerializeContainerHeight() As Boolean
            ' -1 is the unset height, matching the field initializer, the deserialization default
            ' and ResetContainerHeight.
            Return Me._containerHeight <> -1
        End Function

        Public Function ShouldSerializeHeaderButtonStyle() As Boolean
            Return Me._headerButtonStyle <> UIElementButtonStyle.Default
        End Function

        Public Function ShouldSerializeBorderStyleItemArea() As Boolean
            Return Me._borderStyleItemArea <> UIElementBorderStyle.Default
        End Function

        Public Function ShouldSerializeHeaderVisible() As Boolean
            Return Me._headerVisible <> DefaultableBoolean.Default
        End Function

        Public Function ShouldSerializeItemAreaOuterMargins() As Boolean
            ' A margins object that was never created has nothing to save; a created one defers to
            ' its own ShouldSerialize.
            Return (Not Me._itemAreaOuterMargins Is Nothing AndAlso Me._itemAreaOuterMargins.ShouldSerialize)
        End Function

        Public Function ShouldSerializeItemAreaInnerMargins() As Boolean
            Return (Not Me._itemAreaInnerMargins Is Nothing AndAlso Me._itemAreaInnerMargins.ShouldSerialize)
        End Function

        Public Function ShouldSerializeItemSort() As Boolean
            Return Me._itemSort <> ItemSortType.Default
        End Function

        Public Function ShouldSerializeItemSortComparer() As Boolean
            Return Me._itemSortComparer IsNot Nothing
        End Function

        Public Function ShouldSerializeStyle() As Boolean
            Return Me._style <> GroupStyle.Default
        End Function

        Protected Function ShouldSerializeAppearancesSmall() As Boolean
            ' Protected, unlike most checks here, but it follows the same rule: an uncreated
            ' appearances object never needs saving.
            Return (Not Me._appearancesSmall Is Nothing AndAlso Me._appearancesSmall.ShouldSerialize)
        End Function

        Protected Function ShouldSerializeAppearancesLarge() As Boolean
            Return (Not Me._appearancesLarge Is Nothing AndAlso Me._appearancesLarge.ShouldSerialize)
        End Function

        Public Function ShouldSerializeShowExpansionIndicator() As Boolean
            Return Me._showExpansionIndicator <> DefaultableBoolean.Default
        End Function

#End Region ' Individual Prop ShouldSerialize

#Region "Individual Prop Resets"

        <EditorBrowsable(EditorBrowsableState.Always)> _
        Public Overrides Sub Reset()

            ' Each reset goes through a setter or its own reset method, so most settings notify
            ' only if they change; the margin resets always notify, and the appearance resets
            ' notify only when the object exists. The base reset runs last.
            Me.ResetAllowDrag()
            Me.ResetAllowItemDrop()
            Me.ResetAllowItemUncheck()

            Me.ResetAppearancesSmall()
            Me.ResetAppearancesLarge()

            ' Goes through the ContainerHeight setter with -1, which passes the validation there
            ' because only values below -1 are rejected.
            Me.ResetContainerHeight()

            Me.ResetHeaderButtonStyle()
            Me.ResetBorderStyleItemArea()
            Me.ResetHeaderVisible()

            Me.ResetItemAreaOuterMargins()
            Me.ResetItemAreaInnerMargins()

            Me.ResetItemSort()
            Me.ResetItemSortComparer()

            Me.ResetNavigationAllowHide()
            Me.ResetShowExpansionIndicator()

            Me.ResetStyle()

            MyBase.Reset()
        End Sub

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetAllowDrag()
            Me.AllowDrag = DefaultableBoolean.Default
        End Sub

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetAllowItemDrop()
            Me.AllowItemDrop = DefaultableBoolean.Default
        End Sub

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetAllowItemUncheck()
            Me.AllowItemUncheck = DefaultableBoolean.Default
        End Sub

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetContainerHeight()
            Me.ContainerHeight = -1
        End Sub

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetHeaderButtonStyle()
            Me.HeaderButtonStyle = UIElementButtonStyle.Default
        End Sub

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetBorderStyleItemArea()
            Me.BorderStyleItemArea = UIElementBorderStyle.Default
        End Sub

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetHeaderVisible()
            Me.HeaderVisible = DefaultableBoolean.Default
        End Sub

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetItemAreaOuterMargins()
            ' This assigns the field directly, so the handler is attached here as in the
            ' ItemAreaOuterMargins getter.
            Me._itemAreaOuterMargins = New Margins(-1, -1, -1, -1, False)
            AddHandler Me._itemAreaOuterMargins.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            ' Notifies even when the old margins were already all -1, since a new object has
            ' replaced the old one.
            Me.NotifyPropChange(PropertyIds.ItemAreaOuterMargins)
        End Sub

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetItemAreaInnerMargins()
            ' This assigns the field directly, so the handler is attached here as in the
            ' ItemAreaInnerMargins getter.
            Me._itemAreaInnerMargins = New Margins(-1, -1, -1, -1, False)
            AddHandler Me._itemAreaInnerMargins.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            ' Notifies unconditionally, like the outer margins reset, because the field now holds
            ' a different object.
            Me.NotifyPropChange(PropertyIds.ItemAreaInnerMargins)
        End Sub

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetItemSort()
            Me.ItemSort = ItemSortType.Default
        End Sub

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetItemSortComparer()
            Me.ItemSortComparer = Nothing
        End Sub


        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetStyle()
            Me.Style = GroupStyle.Default
        End Sub

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetAppearancesSmall()
            ' An appearances object that was never created stays uncreated and no notification is
            ' raised; an existing one is reset in place, so the same object stays in the field.
            If Not Me._appearancesSmall Is Nothing Then
                Me._appearancesSmall.Reset()

                Me.NotifyPropChange(PropertyIds.AppearancesSmall)
            End If
        End Sub

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetAppearancesLarge()
            If Not Me._appearancesLarge Is Nothing Then
                Me._appearancesLarge.Reset()

                Me.NotifyPropChange(PropertyIds.AppearancesLarge)
            End If
        End Sub

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetShowExpansionIndicator()
            Me.ShowExpansionIndicator = DefaultableBoolean.Default
        End Sub

#End Region ' Individual Prop Resets

#Region "Methods"

#Region "Clone"

        Friend Function Clone() As UltraExplorerBarGroupSettings
            ' The clone shares this object's Owner, then InitializeFrom copies every stored
            ' setting into it.
            Dim newGroupSettings As New UltraExplorerBarGroupSettings(Me.Owner)
            newGroupSettings.InitializeFrom(Me)
            Return newGroupSettings
        End Function

#End Region ' Clone

#End Region ' Methods

#Region "InitializeFrom"

        Protected Friend Overrides Sub InitializeFrom(ByVal sourceGroupSettings As UltraExplorerBarSettingsBase)
            ' Base settings are copied first. The argument is cast with TryCast, so it must be an
            ' UltraExplorerBarGroupSettings for the field reads below to work.
            MyBase.InitializeFrom(sourceGroupSettings)

            Dim source As UltraExplorerBarGroupSettings = TryCast(sourceGroupSettings, UltraExplorerBarGroupSettings)

            Me._allowDrag = source._allowDrag
            Me._allowItemDrop = source._allowItemDrop
            Me._allowItemUncheck = source._allowItemUncheck

            ' Reading through the source's properties creates the source's appearances if it had
            ' none, so both objects end up holding appearances, with this one getting clones
            ' rather than shared references.
            Me._appearancesLarge = source.AppearancesLarge.Clone()
            Me._appearancesSmall = source.AppearancesSmall.Clone()

            Me._borderStyleItemArea = source._borderStyleItemArea
            Me._headerButtonStyle = source._headerButtonStyle
            Me._headerVisible = source._headerVisible

            ' Margins are a reference type, so each one is copied into a new object owned by
            ' this settings object.
            Me._itemAreaInnerMargins = Me.CopyMargins(source._itemAreaInnerMargins)
            Me._itemAreaOuterMargins = Me.CopyMargins(source._itemAreaOuterMargins)

            Me._itemSort = source._itemSort
            ' The comparer is shared, not copied, so both settings objects sort with the same
            ' instance.
            Me._itemSortComparer = source._itemSortComparer

            Me._navigationAllowHide = source._navigationAllowHide
            Me._showExpansionIndicator = source._showExpansionIndicator
            Me._containerHeight = source._containerHeight
            Me._style = source._style
            ' tagValue belongs to the base class and is assigned directly from the source.
            Me.tagValue = source.tagValue
        End Sub

        Private Function CopyMargins(ByVal source As Margins) As Margins
            ' Nothing stays Nothing, so the lazy getter on this object can create default margins
            ' later.
            If source Is Nothing Then
                Return Nothing
            End If

            ' Only the four side values carry over; the handler routes the copy's change events to
            ' this settings object rather than to the source.
            Dim copy As New Margins(source.Left, source.Top, source.Right, source.Bottom, False)
            AddHandler copy.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            Return copy
        End Function

#End Region ' InitializeFrom

#Region "Group"

        Friend ReadOnly Property Group() As UltraExplorerBarGroup
            Get
                ' Returns Nothing when Owner is not an UltraExplorerBarGroup, since TryCast does
                ' not throw on a mismatch.
                Return TryCast(Me.Owner, UltraExplorerBarGroup)
            End Get
        End Property

#End Region ' Group

    End Class

End Namespace 'Infragistics.Win.UltraWinExplorerBar
