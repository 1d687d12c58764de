#Region "Imports"

Imports System.Drawing
Imports System.ComponentModel
Imports Infragistics.Win.UltraWinTabs
Imports Infragistics.Win.UltraWinTabbedMdi
Imports Infragistics.Shared
Imports Infragistics.Shared.Serialization

#End Region

Namespace Infragistics.Win.UltraWinTabbedMdi

#Region "MdiTabGroupSettings Class"

    ''' <summary>
    ''' MdiTabGroupSettings class: settings for mdi tab groups
    ''' </summary>
    <TypeConverter(GetType(ExpandableObjectConverter)), Serializable()> _
    Public Class MdiTabGroupSettings
        Inherits Infragistics.Shared.SubObjectBase
        Implements System.Runtime.Serialization.ISerializable, _
                   System.Runtime.Serialization.IDeserializationCallback

#Region "Members"

        ' cache the owner
        '
        Private owner As Object = Nothing

        ''' <summary>
        ''' Stored AllowDrop value. Like every DefaultableBoolean field here, it starts at Default,
        ''' which ShouldSerializeAllowDrop treats as unset, so an untouched field is written neither
        ''' by the designer nor by ISerializable_GetObjectData.
        ''' </summary>
        Private _allowDrop As DefaultableBoolean = DefaultableBoolean.Default

        ' our holders
        '
        Private _autoSelect As DefaultableBoolean = DefaultableBoolean.Default
        ''' <summary>
        ''' Backing field for ShowButtonSeparators. Outside deserialization it changes only through
        ''' the property setter or InitializeFrom, and the setter refuses anything that is not a
        ''' defined DefaultableBoolean member.
        ''' </summary>
        Private _showButtonSeparators As DefaultableBoolean = DefaultableBoolean.Default
        ''' <summary>
        ''' Backing field for ShowCloseButton. The serializer reads it directly and InitializeFrom
        ''' copies it field to field, so changing how the value is stored means updating those
        ''' places together with the property.
        ''' </summary>
        Private _showCloseButton As DefaultableBoolean = DefaultableBoolean.Default
        Private _showPartialTabs As DefaultableBoolean = DefaultableBoolean.Default
        Private _showTabListButton As DefaultableBoolean = DefaultableBoolean.Default

        ' performance: provide defaults so we store as little as possible
        '
        Private Const AutoSelectDelayDefault As Integer = -1
        ''' <summary>
        ''' -1 is the unset sentinel for AutoSelectDelay. The setter rejects anything below it, so
        ''' the legal range is -1 and every value from 0 up. For example 250 is stored and
        ''' serialized, while a value of -1 is skipped by ShouldSerializeAutoSelectDelay.
        ''' </summary>
        Private _autoSelectDelay As Integer = AutoSelectDelayDefault
        ''' <summary>
        ''' InterTabSpacing uses DefaultableInteger instead of an integer sentinel, so
        ''' ShouldSerializeInterTabSpacing asks the value's IsDefault rather than comparing it with
        ''' a constant.
        ''' </summary>
        Private _interTabSpacing As DefaultableInteger = DefaultableInteger.Default

        ' store cached ultratabstrip proxy properties
        '
        Private Const TabHeightDefault As Integer = -1
        ''' <summary>
        ''' TabHeight follows the -1 convention: -1 is unset and never persisted, 0 or more is
        ''' stored as given, and anything below -1 makes the setter throw before the field changes.
        ''' </summary>
        Private _tabHeight As Integer = TabHeightDefault
        Private Const TabsPerRowDefault As Integer = -1
        ''' <summary>
        ''' TabsPerRow sentinel. Setting 3 stores it and raises TabbedMdiPropertyIds.TabsPerRow.
        ''' ResetTabsPerRow then goes back through the setter to -1 and raises the same id again.
        ''' </summary>
        Private _tabsPerRow As Integer = TabsPerRowDefault
        Private Const MaxTabWidthDefault As Integer = -1
        ''' <summary>
        ''' MaxTabWidth sentinel. ShouldSerializeMaxTabWidth compares against MaxTabWidthDefault, so
        ''' only a width of 0 or more that was set explicitly gets persisted.
        ''' </summary>
        Private _maxTabWidth As Integer = MaxTabWidthDefault
        Private Const MinTabWidthDefault As Integer = -1
        ''' <summary>
        ''' MinTabWidth sentinel. Its ShouldSerialize method tests with &lt;&gt; where its
        ''' neighbours use Not ... =. Both forms give the same answer for integers.
        ''' </summary>
        Private _minTabWidth As Integer = MinTabWidthDefault
        Private Const ScrollTrackExtentDefault As Integer = -1
        ''' <summary>
        ''' ScrollTrackExtent sentinel. It has the same -1 floor and serialization rule as the other
        ''' integer settings, and its own exception message key.
        ''' </summary>
        Private _scrollTrackExtent As Integer = ScrollTrackExtentDefault
        Private Const ScrollIncrementDefault As Integer = -1

        ''' <summary>
        ''' ButtonStyle and TabButtonStyle share the UIElementButtonStyle type but are independent
        ''' values. Each has its own property id, so a change to one never reports the other.
        ''' </summary>
        Private _buttonStyle As UIElementButtonStyle = UIElementButtonStyle.Default
        Private _tabButtonStyle As UIElementButtonStyle = UIElementButtonStyle.Default

        ''' <summary>
        ''' The enum-typed fields from here on are validated with Enum.IsDefined in their setters
        ''' and are serialized only when they differ from their type's Default member.
        ''' </summary>
        Private _scrollArrowStyle As Infragistics.Win.UltraWinTabs.ScrollArrowStyle = Infragistics.Win.UltraWinTabs.ScrollArrowStyle.Default
        ''' <summary>
        ''' Stored ScrollButtons choice. Its default is DefaultableTabScrollButtons.Default, which
        ''' is distinct from the separate ScrollButtonTypes setting below.
        ''' </summary>
        Private _scrollButtons As DefaultableTabScrollButtons = DefaultableTabScrollButtons.Default

        ''' <summary>
        ''' Tab orientation and text orientation are stored separately and notify under separate
        ''' ids, so one can change without the other.
        ''' </summary>
        Private _tabOrientation As Infragistics.Win.UltraWinTabs.TabOrientation = Infragistics.Win.UltraWinTabs.TabOrientation.Default
        Private _textOrientation As Infragistics.Win.UltraWinTabs.TextOrientation = Infragistics.Win.UltraWinTabs.TextOrientation.Default

        ''' <summary>
        ''' Each appearance holder stays Nothing until its property getter or setter first runs. The
        ''' HasXAppearance checks test for Nothing before asking the holder, so an untouched holder
        ''' counts as unset and allocates nothing.
        ''' </summary>
        Private closeButtonAppearanceHolder As AppearanceHolder = Nothing
        Private scrollButtonAppearanceHolder As AppearanceHolder = Nothing
        Private tabAreaAppearanceHolder As AppearanceHolder = Nothing
        Private scrollTrackAppearanceHolder As AppearanceHolder = Nothing
        Private tabListButtonAppearanceHolder As AppearanceHolder = Nothing

        ''' <summary>
        ''' Shared sentinel for TabPadding. Size is a structure, so every assignment from it copies
        ''' the pair, and changes to _tabPadding can never alter this default.
        ''' </summary>
        Private Shared ReadOnly TabPaddingDefault As New Size(-1, -1)
        ''' <summary>
        ''' Starts as a copy of (-1,-1). ShouldSerializeTabPadding compares both components against
        ''' the default, so changing either component alone is enough to persist the value.
        ''' </summary>
        Private _tabPadding As Size = TabPaddingDefault

        ''' <summary>
        ''' TabSizing and TabStyle both follow the enum pattern: Default means unset, a defined
        ''' member is stored, and an undefined number is rejected by Enum.IsDefined.
        ''' </summary>
        Private _tabSizing As Infragistics.Win.UltraWinTabs.TabSizing = Infragistics.Win.UltraWinTabs.TabSizing.Default
        Private _tabStyle As Infragistics.Win.UltraWinTabs.TabStyle = Infragistics.Win.UltraWinTabs.TabStyle.Default
        ''' <summary>
        ''' ScrollButtonTypes is the one enum-typed setting whose setter performs no Enum.IsDefined
        ''' check, so any value of the type that differs from the current one is stored and
        ''' notified.
        ''' </summary>
        Private _scrollButtonTypes As Infragistics.Win.UltraWinTabs.ScrollButtonTypes = Infragistics.Win.UltraWinTabs.ScrollButtonTypes.Default

#End Region ' /Members

#Region "Constructor/Destructor"

        ''' <summary>
        ''' The owner may be the manager or a tab group. Manager checks its runtime type on every
        ''' call, so any other object makes Manager return Nothing and leaves appearance holders
        ''' without a collection.
        ''' </summary>
        Public Sub New(ByVal owner As Object)
            ' Only the owner is set here. Every other field keeps its declared initial value, and
            ' no holder or margins object exists until its property is first used.
            Me.owner = owner

        End Sub

#End Region ' /Constructor/Destructor

#Region "Deserialization Constructor"
        ''' <summary>
        ''' Constructor for derived class deserialization
        ''' </summary>
        ''' <param name="info">The serialization info</param>
        ''' <param name="context">The streaming context</param>
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)

            ' Reset all members to their default value.
            '
            Me.owner = Nothing

            ' Assigning every field explicitly means any entry missing from info leaves the same
            ' value a freshly constructed instance would have. Deserialization of an object with
            ' few non-default settings therefore yields defaults for the rest.
            Me._allowDrop = DefaultableBoolean.Default
            Me._autoSelect = DefaultableBoolean.Default
            Me._showButtonSeparators = DefaultableBoolean.Default
            Me._showCloseButton = DefaultableBoolean.Default
            Me._showPartialTabs = DefaultableBoolean.Default
            Me._showTabListButton = DefaultableBoolean.Default
            Me._autoSelectDelay = AutoSelectDelayDefault
            Me._interTabSpacing = DefaultableInteger.Default
            Me._tabHeight = TabHeightDefault
            Me._tabsPerRow = TabsPerRowDefault
            Me._maxTabWidth = MaxTabWidthDefault
            Me._minTabWidth = MinTabWidthDefault
            Me._scrollTrackExtent = ScrollTrackExtentDefault
            Me._buttonStyle = UIElementButtonStyle.Default
            Me._tabButtonStyle = UIElementButtonStyle.Default
            Me._scrollArrowStyle = Infragistics.Win.UltraWinTabs.ScrollArrowStyle.Default
            Me._scrollButtons = DefaultableTabScrollButtons.Default
            Me._tabOrientation = Infragistics.Win.UltraWinTabs.TabOrientation.Default
            Me._textOrientation = Infragistics.Win.UltraWinTabs.TextOrientation.Default
            Me.closeButtonAppearanceHolder = Nothing
            Me.scrollButtonAppearanceHolder = Nothing
            Me.tabAreaAppearanceHolder = Nothing
            Me.scrollTrackAppearanceHolder = Nothing
            Me.tabListButtonAppearanceHolder = Nothing
            Me._tabPadding = TabPaddingDefault
            Me._tabSizing = Infragistics.Win.UltraWinTabs.TabSizing.Default
            Me._tabStyle = Infragistics.Win.UltraWinTabs.TabStyle.Default
            Me._scrollButtonTypes = Infragistics.Win.UltraWinTabs.ScrollButtonTypes.Default
            ' The margins field is not assigned here, so it stays Nothing unless a TabAreaMargins
            ' entry arrives. The TabAreaMargins getter creates it lazily otherwise.
            Me._spaceBeforeTabs = DefaultableInteger.Default
            Me._spaceAfterTabs = DefaultableInteger.Default


            ' Loop through and deserialize every value.
            ' Use Select Case instead of if/then for better performance
            '
            Dim entry As System.Runtime.Serialization.SerializationEntry

            ' Entries arrive in whatever order info yields them. Each case writes a distinct
            ' field, so the order never matters, and any name the table does not know is skipped,
            ' which lets streams with extra entries still load.
            For Each entry In info

                ' A Nothing name is filtered out first because a Hashtable indexer throws
                ' ArgumentNullException for a null key.
                If entry.Name IsNot Nothing Then

                    ' The Hashtable indexer returns Nothing for an unknown key instead of
                    ' throwing, and the following test relies on that to ignore unrecognised
                    ' entries.
                    Dim index As Object = _deserializationHash(entry.Name)

                    If index IsNot Nothing Then

                        ' The table holds boxed Integers 0 to 31 added in the shared constructor.
                        ' For example, the name TabHeight maps to 9 and lands in the TabHeight
                        ' branch, so a new property needs a matching key there and a case here
                        ' with the same number.
                        Select Case CInt(index)

                            Case 0		' "Tag"

                                ' Tag is read by a base class helper, and its entry name comes
                                ' from TagSerializationName instead of a literal, so the key in
                                ' the table must use that same constant.
                                Me.DeserializeTag(entry)

                            Case 1		' "AllowDrop"

                                ' The current field value (already reset above) is passed
                                ' alongside the target type, and the returned object is cast back
                                ' to the field's type with DirectCast, which requires the boxed
                                ' result to be exactly DefaultableBoolean.
                                Me._allowDrop = DirectCast(Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), Me._allowDrop), DefaultableBoolean)

                            Case 2		' "AutoSelect"

                                Me._autoSelect = DirectCast(Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), Me._autoSelect), DefaultableBoolean)

                            Case 3		' "ShowButtonSeparators"

                                Me._showButtonSeparators = DirectCast(Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), Me._showButtonSeparators), DefaultableBoolean)

                            Case 4		' "ShowCloseButton"

                                Me._showCloseButton = DirectCast(Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), Me._showCloseButton), DefaultableBoolean)

                            Case 5		' "ShowPartialTabs"

                                Me._showPartialTabs = DirectCast(Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), Me._showPartialTabs), DefaultableBoolean)

                            Case 6		' "ShowTabListButton"

                                Me._showTabListButton = DirectCast(Utils.DeserializeProperty(entry, GetType(DefaultableBoolean), Me._showTabListButton), DefaultableBoolean)

                            Case 7		' "AutoSelectDelay"

                                ' The integer settings use CType instead of DirectCast, so the
                                ' boxed result is converted to Integer rather than strictly
                                ' unboxed.
                                Me._autoSelectDelay = CType(Utils.DeserializeProperty(entry, GetType(Integer), Me._autoSelectDelay), Integer)
                            Case 8		' "InterTabSpacing"

                                ' DefaultableInteger values are restored with DirectCast, like the
                                ' enums, so the entry must carry an object of that exact type.
                                Me._interTabSpacing = DirectCast(Utils.DeserializeProperty(entry, GetType(DefaultableInteger), Me._interTabSpacing), DefaultableInteger)
                            Case 9		' "TabHeight"

                                Me._tabHeight = CType(Utils.DeserializeProperty(entry, GetType(Integer), Me._tabHeight), Integer)
                            Case 10		' "TabsPerRow"

                                Me._tabsPerRow = CType(Utils.DeserializeProperty(entry, GetType(Integer), Me._tabsPerRow), Integer)
                            Case 11		' "MaxTabWidth"

                                Me._maxTabWidth = CType(Utils.DeserializeProperty(entry, GetType(Integer), Me._maxTabWidth), Integer)
                            Case 12		' "MinTabWidth"

                                Me._minTabWidth = CType(Utils.DeserializeProperty(entry, GetType(Integer), Me._minTabWidth), Integer)

                            Case 13		' "ScrollTrackExtent"

                                Me._scrollTrackExtent = CType(Utils.DeserializeProperty(entry, GetType(Integer), Me._scrollTrackExtent), Integer)
                            Case 14		' "ButtonStyle"

                                ' Both button-style entries deserialize to UIElementButtonStyle,
                                ' and only the entry name decides which field receives the value.
                                Me._buttonStyle = DirectCast(Utils.DeserializeProperty(entry, GetType(UIElementButtonStyle), Me._buttonStyle), UIElementButtonStyle)
                            Case 15     ' "TabButtonStyle"

                                Me._tabButtonStyle = DirectCast(Utils.DeserializeProperty(entry, GetType(UIElementButtonStyle), Me._tabButtonStyle), UIElementButtonStyle)
                            Case 16		' "ScrollArrowStyle"

                                ' Enum values read here bypass the setters, so Enum.IsDefined is
                                ' not applied to deserialized data and no notification is raised.
                                Me._scrollArrowStyle = DirectCast(Utils.DeserializeProperty(entry, GetType(Infragistics.Win.UltraWinTabs.ScrollArrowStyle), Me._scrollArrowStyle), Infragistics.Win.UltraWinTabs.ScrollArrowStyle)
                            Case 17		' "ScrollButtons"

                                Me._scrollButtons = DirectCast(Utils.DeserializeProperty(entry, GetType(DefaultableTabScrollButtons), Me._scrollButtons), DefaultableTabScrollButtons)
                            Case 18		' "TabOrientation"

                                Me._tabOrientation = DirectCast(Utils.DeserializeProperty(entry, GetType(Infragistics.Win.UltraWinTabs.TabOrientation), Me._tabOrientation), Infragistics.Win.UltraWinTabs.TabOrientation)
                            Case 19		' "TextOrientation"

                                Me._textOrientation = DirectCast(Utils.DeserializeProperty(entry, GetType(Infragistics.Win.UltraWinTabs.TextOrientation), Me._textOrientation), Infragistics.Win.UltraWinTabs.TextOrientation)
                            Case 20		' "CloseButtonAppearance"

                                ' The restored holder is stored without adding
                                ' SubObjectPropChanged, so changes to it are not relayed until
                                ' OnDeserializationCallback hooks it.
                                Me.closeButtonAppearanceHolder = DirectCast(Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Me.closeButtonAppearanceHolder), AppearanceHolder)
                            Case 21		' "ScrollButtonAppearance"

                                ' Same as the close button: the scroll button holder comes back
                                ' unhooked and is hooked later by the deserialization callback.
                                Me.scrollButtonAppearanceHolder = DirectCast(Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Me.scrollButtonAppearanceHolder), AppearanceHolder)
                            Case 22     ' "TabListButtonAppearance"

                                ' The tab list button holder is case 22 here but is hooked last in
                                ' OnDeserializationCallback. The order of hooking has no effect on
                                ' which holder is which.
                                Me.tabListButtonAppearanceHolder = DirectCast(Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Me.tabListButtonAppearanceHolder), AppearanceHolder)
                            Case 23		' "TabAreaAppearance"

                                Me.tabAreaAppearanceHolder = DirectCast(Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Me.tabAreaAppearanceHolder), AppearanceHolder)
                            Case 24		' "ScrollTrackAppearance"

                                Me.scrollTrackAppearanceHolder = DirectCast(Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Me.scrollTrackAppearanceHolder), AppearanceHolder)
                            Case 25		' "TabPadding"

                                ' TabPadding is a Size structure and is converted with CType. A
                                ' stream without this entry leaves the (-1,-1) default assigned
                                ' above.
                                Me._tabPadding = CType(Utils.DeserializeProperty(entry, GetType(System.Drawing.Size), Me._tabPadding), System.Drawing.Size)
                            Case 26     ' "TabSizing"

                                ' TabSizing, TabStyle and ScrollButtonTypes are restored straight
                                ' into their fields, skipping the setter checks.
                                Me._tabSizing = DirectCast(Utils.DeserializeProperty(entry, GetType(Infragistics.Win.UltraWinTabs.TabSizing), Me._tabSizing), Infragistics.Win.UltraWinTabs.TabSizing)
                            Case 27     ' "TabStyle"

                                Me._tabStyle = DirectCast(Utils.DeserializeProperty(entry, GetType(Infragistics.Win.UltraWinTabs.TabStyle), Me._tabStyle), Infragistics.Win.UltraWinTabs.TabStyle)
                            Case 28     ' "ScrollButtonTypes"

                                Me._scrollButtonTypes = DirectCast(Utils.DeserializeProperty(entry, GetType(Infragistics.Win.UltraWinTabs.ScrollButtonTypes), Me._scrollButtonTypes), Infragistics.Win.UltraWinTabs.ScrollButtonTypes)
                            Case 29     ' "TabAreaMargins"

                                ' When this entry is present it creates the margins object
                                ' directly. It stays unhooked until the deserialization callback
                                ' adds SubObjectPropChangeHandler.
                                Me._tabAreaMargins = DirectCast(Utils.DeserializeProperty(entry, GetType(Margins), Me._tabAreaMargins), Margins)
                            ' Case 30 is SpaceAfterTabs and case 31 is SpaceBeforeTabs, matching
                            ' the order of the last two keys added in the shared constructor.
                            Case 30
                                ' "SpaceAfterTabs"
                                Me._spaceAfterTabs = DirectCast(Utils.DeserializeProperty(entry, GetType(DefaultableInteger), Me._spaceAfterTabs), DefaultableInteger)
                            Case 31
                                ' "SpaceBeforeTabs"
                                Me._spaceBeforeTabs = DirectCast(Utils.DeserializeProperty(entry, GetType(DefaultableInteger), Me._spaceBeforeTabs), DefaultableInteger)
                        End Select

                    End If

                End If

            Next entry

        End Sub

        ''' <summary>
        ''' Shared by every instance and filled once. It maps each serialized entry name to the case
        ''' number used by the deserialization constructor.
        ''' </summary>
        Private Shared _deserializationHash As System.Collections.Hashtable = Nothing

        ''' <summary>
        ''' The shared constructor runs once before the type is first used, so the table is ready
        ''' before any deserialization constructor reads it. The Nothing test only guards against
        ''' filling it twice.
        ''' </summary>
        Shared Sub New()
            If (_deserializationHash Is Nothing) Then

                ' Create the hash table and cache it as a member
                '
                Dim serializationHash As New System.Collections.Hashtable(66, 0.5F)

                ' Add strings that match the case used in the Deserialization
                ' constructors switch statement so we avoid any ToUpper
                ' overhead since that was shown in perf testing to be slower
                '
                serializationHash.Add(MdiTabGroupSettings.TagSerializationName, 0)
                ' The default Hashtable comparer is case-sensitive, so each key must match exactly
                ' the name passed to Utils.SerializeProperty in ISerializable_GetObjectData, or
                ' that entry is silently skipped on load.
                serializationHash.Add("AllowDrop", 1)
                serializationHash.Add("AutoSelect", 2)
                serializationHash.Add("ShowButtonSeparators", 3)
                serializationHash.Add("ShowCloseButton", 4)
                serializationHash.Add("ShowPartialTabs", 5)
                serializationHash.Add("ShowTabListButton", 6)
                serializationHash.Add("AutoSelectDelay", 7)
                serializationHash.Add("InterTabSpacing", 8)
                serializationHash.Add("TabHeight", 9)
                serializationHash.Add("TabsPerRow", 10)
                serializationHash.Add("MaxTabWidth", 11)
                serializationHash.Add("MinTabWidth", 12)
                serializationHash.Add("ScrollTrackExtent", 13)
                serializationHash.Add("ButtonStyle", 14)
                serializationHash.Add("TabButtonStyle", 15)
                serializationHash.Add("ScrollArrowStyle", 16)
                serializationHash.Add("ScrollButtons", 17)
                serializationHash.Add("TabOrientation", 18)
                serializationHash.Add("TextOrientation", 19)
                serializationHash.Add("CloseButtonAppearance", 20)
                serializationHash.Add("ScrollButtonAppearance", 21)
                serializationHash.Add("TabListButtonAppearance", 22)
                serializationHash.Add("TabAreaAppearance", 23)
                serializationHash.Add("ScrollTrackAppearance", 24)
                serializationHash.Add("TabPadding", 25)
                serializationHash.Add("TabSizing", 26)
                serializationHash.Add("TabStyle", 27)
                serializationHash.Add("ScrollButtonTypes", 28)
                ' TabAreaMargins, SpaceAfterTabs and SpaceBeforeTabs take the last numbers. A new
                ' property would continue from 32 with a matching case.
                serializationHash.Add("TabAreaMargins", 29)
                serializationHash.Add("SpaceAfterTabs", 30)
                ' After this key the table holds 32 entries numbered 0 through 31. Adding a
                ' duplicate key throws, which keeps two names from sharing one number.
                serializationHash.Add("SpaceBeforeTabs", 31)

                ' Cache it in the member for future use.
                '
                _deserializationHash = serializationHash
            End If

        End Sub 'New

#End Region ' Deserialization Constructor

#Region "Properties"

#Region "Manager"

        ''' <summary>
        ''' Returns the associated UltraTabbedMdiManager
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property Manager() As UltraTabbedMdiManager
            Get
                ' The owner is resolved on every call, so a new owner given through
                ' InitializeOwner takes effect on the next access. A tab-group owner defers to its
                ' own Manager, which can itself be Nothing.
                If TypeOf owner Is UltraTabbedMdiManager Then Return CType(owner, UltraTabbedMdiManager)
                If TypeOf owner Is MdiTabGroup Then Return CType(owner, MdiTabGroup).Manager
                Return Nothing
            End Get
        End Property

#End Region ' /Manager

#Region "CloseButtonAppearance"

        ''' <summary>
        ''' Determines the appearance used to draw the close button in this mdi tab group
        ''' </summary>
        ''' <value>Retrieves an AppearanceBase that controls this object's look.</value>
        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_MdiTabGroupSettings_P_CloseButtonAppearance"), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property CloseButtonAppearance() As AppearanceBase
            Get
                ' The getter creates the holder on first read and subscribes to its changes, so
                ' even reading the property allocates. HasCloseButtonAppearance can still report
                ' False afterwards, because it also asks the holder.
                If Me.closeButtonAppearanceHolder Is Nothing Then

                    ' create appearance holder
                    '
                    Me.closeButtonAppearanceHolder = New AppearanceHolder

                    ' listen for when the appearance is modified
                    '
                    AddHandler Me.closeButtonAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler

                End If

                ' if we have an appearances collection then add it to the holder
                '
                If Me.Manager IsNot Nothing Then
                    ' The collection is assigned on every read, so a holder created while no
                    ' manager was reachable picks up the manager's Appearances once the owner
                    ' leads to one.
                    Me.closeButtonAppearanceHolder.Collection = Manager.Appearances
                End If

                ' return the appearance object
                '
                Return Me.closeButtonAppearanceHolder.Appearance
            End Get
            Set(ByVal Value As AppearanceBase)
                ' Work proceeds when there is no holder, when the holder has nothing set, or when
                ' Value is a different object. Assigning the object that is already held does
                ' nothing and raises no notification.
                If Me.closeButtonAppearanceHolder Is Nothing OrElse _
                       Not Me.closeButtonAppearanceHolder.HasAppearance OrElse _
                        Value IsNot Me.closeButtonAppearanceHolder.Appearance Then

                    ' The setter repeats the getter's lazy creation and subscription because it
                    ' may run before the getter ever has.
                    If Me.closeButtonAppearanceHolder Is Nothing Then

                        ' create appearance holder
                        '
                        Me.closeButtonAppearanceHolder = New AppearanceHolder

                        ' listen for when the appearance is modified
                        '
                        AddHandler Me.closeButtonAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler

                    End If

                    ' add it to the holder
                    '
                    If Me.Manager IsNot Nothing Then
                        ' The manager's collection is attached before the appearance is assigned,
                        ' so the holder already has that collection when the value arrives.
                        Me.closeButtonAppearanceHolder.Collection = Manager.Appearances
                    End If

                    ' assign the appearance
                    '
                    Me.closeButtonAppearanceHolder.Appearance = Value

                    ' notify
                    '
                    Me.NotifyPropChange(TabbedMdiPropertyIds.CloseButtonAppearance)

                End If
            End Set
        End Property

        ''' <summary>
        ''' Indicates if the CloseButtonAppearance property is set
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property HasCloseButtonAppearance() As Boolean
            Get
                ' True only when a holder exists and reports an appearance, so neither reading the
                ' getter nor a reset holder alone counts as set.
                Return (Not Me.closeButtonAppearanceHolder Is Nothing AndAlso Me.closeButtonAppearanceHolder.HasAppearance)
            End Get
        End Property

        Protected Function ShouldSerializeCloseButtonAppearance() As Boolean
            ' Requires both that an appearance is set and that the holder itself has something to
            ' serialize. ShouldSerialize and ISerializable_GetObjectData both rely on this.
            Return Me.HasCloseButtonAppearance AndAlso Me.closeButtonAppearanceHolder.ShouldSerialize()
        End Function

        ''' <summary>
        ''' The reset keeps the holder and its event subscription and only clears its content, so a
        ''' later assignment reuses the same holder.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
       Public Sub ResetCloseButtonAppearance()
            ' The notification fires only when something had been set, so resetting an untouched
            ' appearance is silent.
            If Me.HasCloseButtonAppearance Then
                Me.closeButtonAppearanceHolder.Reset()
                Me.NotifyPropChange(TabbedMdiPropertyIds.CloseButtonAppearance)
            End If
        End Sub

#End Region ' CloseButtonAppearance

#Region "TabListButtonAppearance"

        ''' <summary>
        ''' Determines the appearance used to draw the tab list button in this mdi tab group
        ''' </summary>
        ''' <value>Retrieves an AppearanceBase that controls this object's look.</value>
        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_MdiTabGroupSettings_P_TabListButtonAppearance"), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property TabListButtonAppearance() As AppearanceBase
            Get
                ' Same lazy pattern as CloseButtonAppearance: first access creates the holder and
                ' hooks it, so later changes inside the appearance reach OnSubObjectPropChanged.
                If Me.tabListButtonAppearanceHolder Is Nothing Then

                    ' create appearance holder
                    '
                    Me.tabListButtonAppearanceHolder = New AppearanceHolder

                    ' listen for when the appearance is modified
                    '
                    AddHandler Me.tabListButtonAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler

                End If

                ' if we have an appearances collection then add it to the holder
                '
                If Me.Manager IsNot Nothing Then
                    ' Reattaching the manager's Appearances on every read keeps the holder tied to
                    ' whichever manager the current owner leads to.
                    Me.tabListButtonAppearanceHolder.Collection = Manager.Appearances
                End If

                ' return the appearance object
                '
                Return Me.tabListButtonAppearanceHolder.Appearance
            End Get
            Set(ByVal Value As AppearanceBase)
                ' Assigning the same appearance object again is ignored. Assigning Nothing to a
                ' holder that has an appearance still runs the assignment and notifies.
                If Me.tabListButtonAppearanceHolder Is Nothing OrElse _
                       Not Me.tabListButtonAppearanceHolder.HasAppearance OrElse _
                        Value IsNot Me.tabListButtonAppearanceHolder.Appearance Then

                    If Me.tabListButtonAppearanceHolder Is Nothing Then

                        ' create appearance holder
                        '
                        Me.tabListButtonAppearanceHolder = New AppearanceHolder

                        ' listen for when the appearance is modified
                        '
                        AddHandler Me.tabListButtonAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler

                    End If

                    ' add it to the holder
                    '
                    If Me.Manager IsNot Nothing Then
                        ' The manager's collection is set before the appearance so the holder sees
                        ' it at assignment time. Without a manager the holder is left with
                        ' whatever collection it had.
                        Me.tabListButtonAppearanceHolder.Collection = Manager.Appearances
                    End If

                    ' assign the appearance
                    '
                    Me.tabListButtonAppearanceHolder.Appearance = Value

                    ' notify
                    '
                    Me.NotifyPropChange(TabbedMdiPropertyIds.TabListButtonAppearance)

                End If
            End Set
        End Property

        ''' <summary>
        ''' Indicates if the TabListButtonAppearance property is set
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property HasTabListButtonAppearance() As Boolean
            Get
                ' Used by serialization, InitializeFrom and OnSubObjectPropChanged to avoid
                ' touching a missing or empty holder.
                Return (Not Me.tabListButtonAppearanceHolder Is Nothing AndAlso Me.tabListButtonAppearanceHolder.HasAppearance)
            End Get
        End Property

        Protected Function ShouldSerializeTabListButtonAppearance() As Boolean
            ' Both conditions must hold before the tab list button appearance is persisted, either
            ' by the designer or by ISerializable_GetObjectData.
            Return Me.HasTabListButtonAppearance AndAlso Me.tabListButtonAppearanceHolder.ShouldSerialize()
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
       Public Sub ResetTabListButtonAppearance()
            ' Skipped when nothing was set, so ResetTabListButtonAppearance raises
            ' TabListButtonAppearance only if there was something to clear.
            If Me.HasTabListButtonAppearance Then
                Me.tabListButtonAppearanceHolder.Reset()
                Me.NotifyPropChange(TabbedMdiPropertyIds.TabListButtonAppearance)
            End If
        End Sub

#End Region ' TabListButtonAppearance

#Region "ScrollButtonAppearance"

        ''' <summary>
        ''' Determines the appearance used to draw individual scroll list buttons in this mdi tab group (applies for TabStyle.ButtonList style only)
        ''' </summary>
        ''' <value>Retrieves an AppearanceBase that controls this object's look.</value>
        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_MdiTabGroupSettings_P_ScrollButtonAppearance"), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property ScrollButtonAppearance() As AppearanceBase
            Get
                ' Scroll button holder, created and hooked on first access in the same way as the
                ' other appearance properties.
                If Me.scrollButtonAppearanceHolder Is Nothing Then

                    ' create appearance holder
                    '
                    Me.scrollButtonAppearanceHolder = New AppearanceHolder

                    ' listen for when the appearance is modified
                    '
                    AddHandler Me.scrollButtonAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler

                End If

                ' if we have an appearances collection then add it to the holder
                '
                If Me.Manager IsNot Nothing Then
                    ' Read-time reattachment of the manager's Appearances, as in the other
                    ' appearance getters.
                    Me.scrollButtonAppearanceHolder.Collection = Manager.Appearances
                End If

                ' return the appearance object
                '
                Return Me.scrollButtonAppearanceHolder.Appearance
            End Get
            Set(ByVal Value As AppearanceBase)
                ' Same three-way test as the other appearance setters: a missing holder, an empty
                ' holder, or a different object lets the assignment through.
                If Me.scrollButtonAppearanceHolder Is Nothing OrElse _
                       Not Me.scrollButtonAppearanceHolder.HasAppearance OrElse _
                        Value IsNot Me.scrollButtonAppearanceHolder.Appearance Then

                    If Me.scrollButtonAppearanceHolder Is Nothing Then

                        ' create appearance holder
                        '
                        Me.scrollButtonAppearanceHolder = New AppearanceHolder

                        ' listen for when the appearance is modified
                        '
                        AddHandler Me.scrollButtonAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler

                    End If

                    ' add it to the holder
                    '
                    If Me.Manager IsNot Nothing Then
                        ' Order of steps: create and hook the holder if needed, attach the
                        ' collection, assign, then notify with ScrollButtonAppearance.
                        Me.scrollButtonAppearanceHolder.Collection = Manager.Appearances
                    End If

                    ' assign the appearance
                    '
                    Me.scrollButtonAppearanceHolder.Appearance = Value

                    ' notify
                    '
                    Me.NotifyPropChange(TabbedMdiPropertyIds.ScrollButtonAppearance)

                End If
            End Set
        End Property

        ''' <summary>
        ''' Indicates if the ScrollButtonAppearance property is set
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property HasScrollButtonAppearance() As Boolean
            Get
                ' False when the holder has never been created or its content has been reset.
                Return (Not Me.scrollButtonAppearanceHolder Is Nothing AndAlso Me.scrollButtonAppearanceHolder.HasAppearance)
            End Get
        End Property

        Protected Function ShouldSerializeScrollButtonAppearance() As Boolean
            ' Persisted only when the holder exists, holds an appearance and reports content worth
            ' serializing.
            Return Me.HasScrollButtonAppearance AndAlso Me.scrollButtonAppearanceHolder.ShouldSerialize()
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
       Public Sub ResetScrollButtonAppearance()
            ' Clears the holder's content but keeps the holder, so its subscription to
            ' SubObjectPropChanged stays in place.
            If Me.HasScrollButtonAppearance Then
                Me.scrollButtonAppearanceHolder.Reset()
                Me.NotifyPropChange(TabbedMdiPropertyIds.ScrollButtonAppearance)
            End If
        End Sub

#End Region ' ScrollButtonAppearance

#Region "ScrollTrackAppearance"

        ''' <summary>
        ''' Determines the appearance used to draw this mdi tab group's scroll track (applies for TabStyle.ButtonList style only)
        ''' </summary>
        ''' <value>Retrieves an AppearanceBase that controls this object's look.</value>
        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_MdiTabGroupSettings_P_ScrollTrackAppearance"), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property ScrollTrackAppearance() As AppearanceBase
            Get
                ' Scroll track holder, created on demand. Until then HasScrollTrackAppearance is
                ' False and nothing is serialized for it.
                If Me.scrollTrackAppearanceHolder Is Nothing Then

                    ' create appearance holder
                    '
                    Me.scrollTrackAppearanceHolder = New AppearanceHolder

                    ' listen for when the appearance is modified
                    '
                    AddHandler Me.scrollTrackAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler

                End If

                ' if we have an appearances collection then add it to the holder
                '
                If Me.Manager IsNot Nothing Then
                    ' The collection is refreshed from the current manager each time the
                    ' appearance is read.
                    Me.scrollTrackAppearanceHolder.Collection = Manager.Appearances
                End If

                ' return the appearance object
                '
                Return Me.scrollTrackAppearanceHolder.Appearance
            End Get
            Set(ByVal Value As AppearanceBase)
                ' The identity test uses IsNot, so a different appearance object is applied even
                ' if it looks identical to the current one.
                If Me.scrollTrackAppearanceHolder Is Nothing OrElse _
                       Not Me.scrollTrackAppearanceHolder.HasAppearance OrElse _
                        Value IsNot Me.scrollTrackAppearanceHolder.Appearance Then

                    If Me.scrollTrackAppearanceHolder Is Nothing Then

                        ' create appearance holder
                        '
                        Me.scrollTrackAppearanceHolder = New AppearanceHolder

                        ' listen for when the appearance is modified
                        '
                        AddHandler Me.scrollTrackAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler

                    End If

                    ' add it to the holder
                    '
                    If Me.Manager IsNot Nothing Then
                        ' The manager's Appearances is attached before the scroll track appearance
                        ' is assigned.
                        Me.scrollTrackAppearanceHolder.Collection = Manager.Appearances
                    End If

                    ' assign the appearance
                    '
                    Me.scrollTrackAppearanceHolder.Appearance = Value

                    ' notify
                    '
                    Me.NotifyPropChange(TabbedMdiPropertyIds.ScrollTrackAppearance)

                End If
            End Set
        End Property

        ''' <summary>
        ''' Indicates if the ScrollTrackAppearance property is set
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property HasScrollTrackAppearance() As Boolean
            Get
                ' Checks for the holder before asking HasAppearance, so it is usable before the
                ' property has ever been read.
                Return (Not Me.scrollTrackAppearanceHolder Is Nothing AndAlso Me.scrollTrackAppearanceHolder.HasAppearance)
            End Get
        End Property

        Protected Function ShouldSerializeScrollTrackAppearance() As Boolean
            ' Combined with the other ShouldSerialize methods in ShouldSerialize; any one of them
            ' returning True makes the whole object serializable.
            Return Me.HasScrollTrackAppearance AndAlso Me.scrollTrackAppearanceHolder.ShouldSerialize()
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
       Public Sub ResetScrollTrackAppearance()
            ' Clears the scroll track appearance only when one is set, and then reports
            ' ScrollTrackAppearance.
            If Me.HasScrollTrackAppearance Then
                Me.scrollTrackAppearanceHolder.Reset()
                Me.NotifyPropChange(TabbedMdiPropertyIds.ScrollTrackAppearance)
            End If
        End Sub

#End Region ' ScrollTrackAppearance

#Region "TabAreaAppearance"

        ''' <summary>
        ''' Determines the appearance used to draw this mdi tab group's tab area
        ''' </summary>
        ''' <value>Retrieves an AppearanceBase that controls this object's look.</value>
        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_MdiTabGroupSettings_P_TabAreaAppearance"), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property TabAreaAppearance() As AppearanceBase
            Get
                ' Tab area holder, lazily created and hooked like the other four appearance
                ' holders.
                If Me.tabAreaAppearanceHolder Is Nothing Then

                    ' create appearance holder
                    '
                    Me.tabAreaAppearanceHolder = New AppearanceHolder

                    ' listen for when the appearance is modified
                    '
                    AddHandler Me.tabAreaAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler

                End If

                ' if we have an appearances collection then add it to the holder
                '
                If Me.Manager IsNot Nothing Then
                    ' Manager is looked up again here, so a change of owner between reads is
                    ' reflected immediately.
                    Me.tabAreaAppearanceHolder.Collection = Manager.Appearances
                End If

                ' return the appearance object
                '
                Return Me.tabAreaAppearanceHolder.Appearance
            End Get
            Set(ByVal Value As AppearanceBase)
                ' An unchanged appearance object is a no-op, while a new one or a first assignment
                ' proceeds to store and notify.
                If Me.tabAreaAppearanceHolder Is Nothing OrElse _
                       Not Me.tabAreaAppearanceHolder.HasAppearance OrElse _
                        Value IsNot Me.tabAreaAppearanceHolder.Appearance Then

                    If Me.tabAreaAppearanceHolder Is Nothing Then

                        ' create appearance holder
                        '
                        Me.tabAreaAppearanceHolder = New AppearanceHolder

                        ' listen for when the appearance is modified
                        '
                        AddHandler Me.tabAreaAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler

                    End If

                    ' add it to the holder
                    '
                    If Me.Manager IsNot Nothing Then
                        ' The manager's collection is attached before the tab area appearance is
                        ' assigned.
                        Me.tabAreaAppearanceHolder.Collection = Manager.Appearances
                    End If

                    ' assign the appearance
                    '
                    Me.tabAreaAppearanceHolder.Appearance = Value

                    ' notify
                    '
                    Me.NotifyPropChange(TabbedMdiPropertyIds.TabAreaAppearance)

                End If
            End Set
        End Property

        ''' <summary>
        ''' Indicates if the TabAreaAppearance property is set
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property HasTabAreaAppearance() As Boolean
            Get
                ' Reports whether the tab area appearance holds a value, without creating the
                ' holder.
                Return (Not Me.tabAreaAppearanceHolder Is Nothing AndAlso Me.tabAreaAppearanceHolder.HasAppearance)
            End Get
        End Property

        Protected Function ShouldSerializeTabAreaAppearance() As Boolean
            ' Used both by the designer and by the binary serializer to decide whether the tab
            ' area appearance is written.
            Return Me.HasTabAreaAppearance AndAlso Me.tabAreaAppearanceHolder.ShouldSerialize()
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
       Public Sub ResetTabAreaAppearance()
            ' The reset and the notification happen only when an appearance was present.
            If Me.HasTabAreaAppearance Then
                Me.tabAreaAppearanceHolder.Reset()
                Me.NotifyPropChange(TabbedMdiPropertyIds.TabAreaAppearance)
            End If
        End Sub

#End Region ' TabAreaAppearance

#Region "AllowDrop"

        ''' <summary>
        ''' Indicates if users can drag and drop mdi tabs between mdi tab groups.
        ''' </summary>
        <LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_MdiTabGroupSettings_P_AllowDrop")> _
        Public Property AllowDrop() As DefaultableBoolean
            Get
                ' Returns the stored value as is, including Default. Resolving Default to an
                ' actual behaviour is left to code that reads this setting.
                Return Me._allowDrop
            End Get
            Set(ByVal Value As DefaultableBoolean)
                ' Equal values return at once, so setting the current value skips validation and
                ' raises no notification.
                If Me._allowDrop <> Value Then

                    ' Enum.IsDefined catches numbers that are not members of the enum, for example
                    ' a cast integer. That value throws before the field is touched.
                    If Not [Enum].IsDefined(GetType(DefaultableBoolean), Value) Then

                        ' The exception carries the rejected value as an integer and the enum
                        ' type, with a message looked up through SR.GetString.
                        Throw New System.ComponentModel.InvalidEnumArgumentException(SR.GetString(Nothing, "LE_V2_Exception_8"), CInt(Value), GetType(DefaultableBoolean))

                    End If

                    Me._allowDrop = Value
                    ' The notification goes out only after the new value is stored, so listeners
                    ' reading AllowDrop see the new value.
                    Me.NotifyPropChange(TabbedMdiPropertyIds.AllowDrop)

                End If
            End Set
        End Property

        Public Function ShouldSerializeAllowDrop() As Boolean
            ' Only a value other than Default is persisted. True and False are both written.
            Return Not Me.AllowDrop = DefaultableBoolean.Default
        End Function

        Public Sub ResetAllowDrop()
            ' Goes through the setter, so resetting raises a notification only if the value was
            ' not already Default.
            Me.AllowDrop = DefaultableBoolean.Default
        End Sub

#End Region ' AllowDrop

#Region "AutoSelect"

        ''' <summary>
        ''' Determines whether or not "AutoSelect" behavior is enabled for the mdi tab group
        ''' </summary>
        <LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_MdiTabGroupSettings_P_AutoSelect")> _
        Public Property AutoSelect() As DefaultableBoolean
            Get
                Return Me._autoSelect
            End Get
            Set(ByVal Value As DefaultableBoolean)
                ' Same guard as AllowDrop: an unchanged value is a no-op, and an undefined member
                ' throws before anything changes.
                If Me._autoSelect <> Value Then

                    If Not [Enum].IsDefined(GetType(DefaultableBoolean), Value) Then

                        Throw New System.ComponentModel.InvalidEnumArgumentException(SR.GetString(Nothing, "LE_V2_Exception_8"), CInt(Value), GetType(DefaultableBoolean))

                    End If

                    Me._autoSelect = Value
                    ' Raised under TabbedMdiPropertyIds.AutoSelect after the field update.
                    Me.NotifyPropChange(TabbedMdiPropertyIds.AutoSelect)
                End If
            End Set
        End Property

        Public Function ShouldSerializeAutoSelect() As Boolean
            ' AutoSelect is serialized only when it is explicitly True or False.
            Return Not Me.AutoSelect = DefaultableBoolean.Default
        End Function

        Public Sub ResetAutoSelect()
            ' Returns AutoSelect to Default through the setter, notifying only if it changed.
            Me.AutoSelect = DefaultableBoolean.Default
        End Sub

#End Region ' AutoSelect

#Region "ShowButtonSeparators"

        ''' <summary>
        ''' Determines whether or not ButtonList tabs (TabStyle.ButtonList style only) are separated using a visible border
        ''' </summary>
        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_MdiTabGroupSettings_P_ShowButtonSeparators")> _
        Public Property ShowButtonSeparators() As DefaultableBoolean
            Get
                Return Me._showButtonSeparators
            End Get
            Set(ByVal Value As DefaultableBoolean)
                ' Validation happens inside the change test, so an invalid value equal to the
                ' stored one could never reach it. Only real changes are checked and notified.
                If Me._showButtonSeparators <> Value Then

                    If Not [Enum].IsDefined(GetType(DefaultableBoolean), Value) Then

                        Throw New System.ComponentModel.InvalidEnumArgumentException(SR.GetString(Nothing, "LE_V2_Exception_8"), CInt(Value), GetType(DefaultableBoolean))

                    End If

                    Me._showButtonSeparators = Value
                    Me.NotifyPropChange(TabbedMdiPropertyIds.ShowButtonSeparators)
                End If
            End Set
        End Property

        Public Function ShouldSerializeShowButtonSeparators() As Boolean
            ' Only an explicit value is persisted. Default leaves the decision to whatever reads
            ' this setting.
            Return Not Me.ShowButtonSeparators = DefaultableBoolean.Default
        End Function

        Public Sub ResetShowButtonSeparators()
            Me.ShowButtonSeparators = DefaultableBoolean.Default
        End Sub

#End Region ' ShowButtonSeparators

#Region "ShowCloseButton"

        ''' <summary>
        ''' Indicates whether or not a close button is displayed in this mdi tab group
        ''' </summary>
        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_MdiTabGroupSettings_P_ShowCloseButton")> _
        Public Property ShowCloseButton() As DefaultableBoolean
            Get
                Return Me._showCloseButton
            End Get
            Set(ByVal Value As DefaultableBoolean)
                ' Unchanged values return early. A new value must be a defined DefaultableBoolean
                ' member or the setter throws.
                If Me._showCloseButton <> Value Then

                    If Not [Enum].IsDefined(GetType(DefaultableBoolean), Value) Then

                        Throw New System.ComponentModel.InvalidEnumArgumentException(SR.GetString(Nothing, "LE_V2_Exception_8"), CInt(Value), GetType(DefaultableBoolean))

                    End If

                    Me._showCloseButton = Value
                    Me.NotifyPropChange(TabbedMdiPropertyIds.ShowCloseButton)
                End If
            End Set
        End Property

        Public Function ShouldSerializeShowCloseButton() As Boolean
            Return Not Me.ShowCloseButton = DefaultableBoolean.Default
        End Function

        Public Sub ResetShowCloseButton()
            ' Resetting through the property keeps validation and notification in one place.
            Me.ShowCloseButton = DefaultableBoolean.Default
        End Sub

#End Region ' ShowCloseButton

#Region "ShowPartialTabs"

        ''' <summary>
        ''' Indicates whether or not partially visible tabs will be displayed.
        ''' </summary>
        <LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_MdiTabGroupSettings_P_ShowPartialTabs")> _
        Public Property ShowPartialTabs() As DefaultableBoolean
            Get
                Return Me._showPartialTabs
            End Get
            Set(ByVal Value As DefaultableBoolean)
                ' A change raises TabbedMdiPropertyIds.ShowPartialTabs. An equal value raises
                ' nothing.
                If Me._showPartialTabs <> Value Then

                    If Not [Enum].IsDefined(GetType(DefaultableBoolean), Value) Then

                        Throw New System.ComponentModel.InvalidEnumArgumentException(SR.GetString(Nothing, "LE_V2_Exception_8"), CInt(Value), GetType(DefaultableBoolean))

                    End If

                    Me._showPartialTabs = Value
                    Me.NotifyPropChange(TabbedMdiPropertyIds.ShowPartialTabs)
                End If
            End Set
        End Property

        Public Function ShouldSerializeShowPartialTabs() As Boolean
            ' ShowPartialTabs is written only when it differs from Default.
            Return Not Me.ShowPartialTabs = DefaultableBoolean.Default
        End Function

        Public Sub ResetShowPartialTabs()
            Me.ShowPartialTabs = DefaultableBoolean.Default
        End Sub

#End Region ' ShowPartialTabs

#Region "ShowTabListButton"

        ''' <summary>
        ''' Indicates whether or not a tab list button is displayed in this mdi tab group
        ''' </summary>
        <LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_MdiTabGroupSettings_P_ShowTabListButton")> _
        Public Property ShowTabListButton() As DefaultableBoolean
            Get
                Return Me._showTabListButton
            End Get
            Set(ByVal Value As DefaultableBoolean)
                ' The same validate-then-store-then-notify order as the other DefaultableBoolean
                ' settings.
                If Me._showTabListButton <> Value Then

                    If Not [Enum].IsDefined(GetType(DefaultableBoolean), Value) Then

                        Throw New System.ComponentModel.InvalidEnumArgumentException(SR.GetString(Nothing, "LE_V2_Exception_8"), CInt(Value), GetType(DefaultableBoolean))

                    End If

                    Me._showTabListButton = Value
                    Me.NotifyPropChange(TabbedMdiPropertyIds.ShowTabListButton)
                End If
            End Set
        End Property

        Public Function ShouldSerializeShowTabListButton() As Boolean
            Return Not Me.ShowTabListButton = DefaultableBoolean.Default
        End Function

        Public Sub ResetShowTabListButton()
            ' Goes through the setter, so the ShowTabListButton notification fires only if the
            ' value actually changed.
            Me.ShowTabListButton = DefaultableBoolean.Default
        End Sub

#End Region ' ShowTabListButton

#Region "AutoSelectDelay"

        ''' <summary>
        '''  Length of time (in milliseconds) to wait before switching to the corresponding tab
        ''' </summary>
        <LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_MdiTabGroupSettings_P_AutoSelectDelay")> _
        Public Property AutoSelectDelay() As Integer
            Get
                Return Me._autoSelectDelay
            End Get
            Set(ByVal Value As Integer)
                ' The range check sits inside the change test, so assigning the value already
                ' stored never throws, even when checks elsewhere would matter.
                If Me._autoSelectDelay <> Value Then

                    ' With AutoSelectDelayDefault at -1, values -1 and 0 and above pass, while -2
                    ' throws ArgumentOutOfRangeException.
                    If Value < AutoSelectDelayDefault Then

                        ' This overload takes a parameter name, the rejected value and a message.
                        ' Both strings come from SR.GetString.
                        Throw New ArgumentOutOfRangeException(SR.GetString(Nothing, "LE_V2_Exception_8"), Value, SR.GetString(Nothing, "LE_V2_Exception_18"))

                    End If

                    Me._autoSelectDelay = Value
                    Me.NotifyPropChange(TabbedMdiPropertyIds.AutoSelectDelay)
                End If
            End Set
        End Property

        Public Function ShouldSerializeAutoSelectDelay() As Boolean
            ' A delay of 0 is a real setting and is persisted. Only -1 is skipped.
            Return Not Me.AutoSelectDelay = AutoSelectDelayDefault
        End Function

        Public Sub ResetAutoSelectDelay()
            ' Setting -1 through the property passes the range check, because it equals the floor.
            Me.AutoSelectDelay = AutoSelectDelayDefault
        End Sub

#End Region ' AutoSelectDelay

#Region "InterTabSpacing"

        ''' <summary>
        ''' Determines the spacing, in pixels, between each tab in a Tab Strip.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">
        ''' <seealso cref="SpaceBeforeTabs"/>, <seealso cref="SpaceAfterTabs"/>
        ''' </p>
        ''' </remarks>
        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_MdiTabGroupSettings_P_InterTabSpacing")> _
        Public Property InterTabSpacing() As DefaultableInteger
            Get
                Return Me._interTabSpacing
            End Get
            Set(ByVal Value As DefaultableInteger)
                ' This setter has no range check, so any DefaultableInteger different from the
                ' current one is stored and notified.
                If Me._interTabSpacing <> Value Then
                    Me._interTabSpacing = Value

                    Me.NotifyPropChange(TabbedMdiPropertyIds.InterTabSpacing)
                End If
            End Set
        End Property


        Public Function ShouldSerializeInterTabSpacing() As Boolean
            ' Uses IsDefault instead of comparing with DefaultableInteger.Default.
            Return Not Me.InterTabSpacing.IsDefault
        End Function

        Public Sub ResetInterTabSpacing()
            ' Assigns DefaultableInteger.Default through the setter, which notifies only if the
            ' value was not already that.
            Me.InterTabSpacing = DefaultableInteger.Default
        End Sub

#End Region ' InterTabSpacing

#Region "TabHeight"

        ''' <summary>
        ''' Determines the height, in pixels, for tabs at the top or bottom of a Tab Strip
        ''' </summary>
        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_MdiTabGroupSettings_P_TabHeight")> _
        Public Property TabHeight() As Integer
            Get
                Return Me._tabHeight
            End Get
            Set(ByVal Value As Integer)
                If Me._tabHeight <> Value Then

                    ' Values -1, 0 and above are accepted, and anything below -1 throws. The
                    ' message key differs from the one used for AutoSelectDelay.
                    If Value < TabHeightDefault Then

                        Throw New ArgumentOutOfRangeException(SR.GetString(Nothing, "LE_V2_Exception_8"), Value, SR.GetString(Nothing, "LE_V2_Exception_19"))

                    End If

                    Me._tabHeight = Value
                    Me.NotifyPropChange(TabbedMdiPropertyIds.TabHeight)
                End If
            End Set
        End Property

        Public Function ShouldSerializeTabHeight() As Boolean
            ' A height of 0 is persisted; only -1 counts as unset.
            Return Not Me.TabHeight = TabHeightDefault
        End Function

        Public Sub ResetTabHeight()
            Me.TabHeight = TabHeightDefault
        End Sub

#End Region ' TabHeight

#Region "MaxTabWidth"

        ''' <summary>
        ''' Determines the maximum width for any mdi tab. 
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">If set to -1, no maximum width is applied to any mdi tab
        ''' </p>
        ''' </remarks>
        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_MdiTabGroupSettings_P_MaxTabWidth")> _
        Public Property MaxTabWidth() As Integer
            Get
                Return Me._maxTabWidth
            End Get
            Set(ByVal Value As Integer)

                If Me._maxTabWidth <> Value Then

                    ' With MaxTabWidthDefault at -1, a width of 0 is accepted and stored, while -5
                    ' throws before the field changes.
                    If Value < MaxTabWidthDefault Then

                        Throw New ArgumentOutOfRangeException(SR.GetString(Nothing, "LE_V2_Exception_8"), Value, SR.GetString(Nothing, "LE_V2_Exception_20"))
                    End If

                    Me._maxTabWidth = Value
                    Me.NotifyPropChange(TabbedMdiPropertyIds.MaxTabWidth)

                End If
            End Set
        End Property

        Public Function ShouldSerializeMaxTabWidth() As Boolean
            ' Only explicit widths of 0 or more are persisted.
            Return Not Me.MaxTabWidth = MaxTabWidthDefault
        End Function

        Public Sub ResetMaxTabWidth()
            Me.MaxTabWidth = MaxTabWidthDefault
        End Sub

#End Region ' MaxTabWidth

#Region "MinTabWidthTabs"

        ''' <summary>
        ''' Determines the minimum width for any individual mdi tab.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">If set to -1, no minimum width is applied to any mdi tabs.</p>
        ''' </remarks>
        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_MdiTabGroupSettings_P_MinTabWidth")> _
        Public Property MinTabWidth() As Integer
            Get
                Return Me._minTabWidth
            End Get
            Set(ByVal Value As Integer)
                If Me._minTabWidth <> Value Then

                    ' The minimum is checked only against its own floor of -1. No comparison with
                    ' MaxTabWidth happens here.
                    If Value < MinTabWidthDefault Then

                        Throw New ArgumentOutOfRangeException(SR.GetString(Nothing, "LE_V2_Exception_8"), Value, SR.GetString(Nothing, "LE_V2_Exception_21"))

                    End If

                    Me._minTabWidth = Value
                    Me.NotifyPropChange(TabbedMdiPropertyIds.MinTabWidth)
                End If
            End Set
        End Property

        Public Function ShouldSerializeMinTabWidth() As Boolean
            ' Persisted when the value is anything other than -1.
            Return Me.MinTabWidth <> MinTabWidthDefault
        End Function

        Public Sub ResetMinTabWidth()
            Me.MinTabWidth = MinTabWidthDefault
        End Sub

#End Region ' MinTabWidth

#Region "TabsPerRow"

        ''' <summary>
        ''' Determines the maximum number of mdi tab rows that are displayed (only applies for MultiRow and MultiRow Scroll tab styles).
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">
        ''' <seealso cref="TabHeight"/>, <seealso cref="InterTabSpacing"/>
        ''' </p>
        ''' </remarks>
        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_MdiTabGroupSettings_P_TabsPerRow")> _
        Public Property TabsPerRow() As Integer
            Get
                Return Me._tabsPerRow
            End Get
            Set(ByVal Value As Integer)
                If Me._tabsPerRow <> Value Then

                    ' Values below -1 throw. For example, 0 is accepted and stored, and what that
                    ' count means is decided by whatever reads this setting.
                    If Value < TabsPerRowDefault Then

                        Throw New ArgumentOutOfRangeException(SR.GetString(Nothing, "LE_V2_Exception_8"), Value, SR.GetString(Nothing, "LE_V2_Exception_22"))

                    End If

                    Me._tabsPerRow = Value
                    Me.NotifyPropChange(TabbedMdiPropertyIds.TabsPerRow)
                End If
            End Set
        End Property

        Public Function ShouldSerializeTabsPerRow() As Boolean
            ' TabsPerRow is persisted whenever it is not -1.
            Return Not Me.TabsPerRow = TabsPerRowDefault
        End Function

        Public Sub ResetTabsPerRow()
            Me.TabsPerRow = TabsPerRowDefault
        End Sub

#End Region ' TabsPerRow

#Region "ButtonStyle"

        ''' <summary>
        '''  Provides information about the style of the buttons in the Tab Strip.  
        ''' </summary>
        ''' <remarks>
        ''' <p class="body"><seealso cref="TabButtonStyle"/></p>
        ''' </remarks>
        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_MdiTabGroupSettings_P_ButtonStyle")> _
        Public Property ButtonStyle() As UIElementButtonStyle
            Get
                Return Me._buttonStyle
            End Get
            Set(ByVal Value As UIElementButtonStyle)
                If Me._buttonStyle <> Value Then

                    ' ButtonStyle must be a defined UIElementButtonStyle member. Numbers outside
                    ' the enum throw InvalidEnumArgumentException.
                    If Not [Enum].IsDefined(GetType(UIElementButtonStyle), Value) Then

                        Throw New System.ComponentModel.InvalidEnumArgumentException(SR.GetString(Nothing, "LE_V2_Exception_8"), CInt(Value), GetType(UIElementButtonStyle))

                    End If

                    Me._buttonStyle = Value
                    Me.NotifyPropChange(TabbedMdiPropertyIds.ButtonStyle)

                End If
            End Set
        End Property

        Public Function ShouldSerializeButtonStyle() As Boolean
            ' Persisted only when it is not UIElementButtonStyle.Default.
            Return Not Me.ButtonStyle = UIElementButtonStyle.Default
        End Function

        Public Sub ResetButtonStyle()
            Me.ButtonStyle = UIElementButtonStyle.Default
        End Sub

#End Region ' ButtonStyle

#Region "TabButtonStyle"

        ''' <summary>
        '''  Provides information about the style of the Buttons in the Tab Strip.  
        ''' </summary>
        ''' <remarks>
        ''' <p class="body"><seealso  cref="ButtonStyle"/></p>
        ''' </remarks>
        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_MdiTabGroupSettings_P_TabButtonStyle")> _
        Public Property TabButtonStyle() As UIElementButtonStyle
            Get
                Return Me._tabButtonStyle
            End Get
            Set(ByVal Value As UIElementButtonStyle)
                If Me._tabButtonStyle <> Value Then

                    ' TabButtonStyle is validated against the same enum as ButtonStyle but is
                    ' stored and notified separately.
                    If Not [Enum].IsDefined(GetType(UIElementButtonStyle), Value) Then

                        Throw New System.ComponentModel.InvalidEnumArgumentException(SR.GetString(Nothing, "LE_V2_Exception_8"), CInt(Value), GetType(UIElementButtonStyle))

                    End If

                    Me._tabButtonStyle = Value
                    Me.NotifyPropChange(TabbedMdiPropertyIds.TabButtonStyle)

                End If
            End Set
        End Property

        Public Function ShouldSerializeTabButtonStyle() As Boolean
            Return Not Me.TabButtonStyle = UIElementButtonStyle.Default
        End Function

        Public Sub ResetTabButtonStyle()
            Me.TabButtonStyle = UIElementButtonStyle.Default
        End Sub

#End Region ' TabButtonStyle

#Region "ScrollArrowStyle"

        ''' <summary>
        ''' Provides information about the style of the arrow in the Tab Strip
        ''' </summary>
        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_MdiTabGroupSettings_P_ScrollArrowStyle")> _
        Public Property ScrollArrowStyle() As Infragistics.Win.UltraWinTabs.ScrollArrowStyle
            Get
                Return Me._scrollArrowStyle
            End Get
            Set(ByVal Value As Infragistics.Win.UltraWinTabs.ScrollArrowStyle)
                If Me._scrollArrowStyle <> Value Then

                    ' ScrollArrowStyle uses the same defined-member check. Only a real change
                    ' reaches the check.
                    If Not [Enum].IsDefined(GetType(Infragistics.Win.UltraWinTabs.ScrollArrowStyle), Value) Then

                        Throw New System.ComponentModel.InvalidEnumArgumentException(SR.GetString(Nothing, "LE_V2_Exception_8"), CInt(Value), GetType(Infragistics.Win.UltraWinTabs.ScrollArrowStyle))

                    End If

                    Me._scrollArrowStyle = Value

                    Me.NotifyPropChange(TabbedMdiPropertyIds.ScrollArrowStyle)
                End If
            End Set
        End Property

        Public Function ShouldSerializeScrollArrowStyle() As Boolean
            Return Not Me.ScrollArrowStyle = Infragistics.Win.UltraWinTabs.ScrollArrowStyle.Default
        End Function

        Public Sub ResetScrollArrowStyle()
            Me.ScrollArrowStyle = Infragistics.Win.UltraWinTabs.ScrollArrowStyle.Default
        End Sub

#End Region ' ScrollArrowStyle

#Region "ScrollButtons"

        ''' <summary>
        ''' Specifies whether or not the 'scroll next button' and 'scroll previous button' should be displayed on each side for the mdi tab group scrollable region
        ''' </summary>
        <LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_MdiTabGroupSettings_P_ScrollButtons")> _
        Public Property ScrollButtons() As DefaultableTabScrollButtons
            Get
                Return Me._scrollButtons
            End Get
            Set(ByVal Value As DefaultableTabScrollButtons)
                If Me._scrollButtons <> Value Then

                    ' ScrollButtons is validated against DefaultableTabScrollButtons before it is
                    ' stored.
                    If Not [Enum].IsDefined(GetType(DefaultableTabScrollButtons), Value) Then

                        Throw New System.ComponentModel.InvalidEnumArgumentException(SR.GetString(Nothing, "LE_V2_Exception_8"), CInt(Value), GetType(DefaultableTabScrollButtons))

                    End If

                    Me._scrollButtons = Value
                    Me.NotifyPropChange(TabbedMdiPropertyIds.ScrollButtons)
                End If
            End Set
        End Property

        Public Function ShouldSerializeScrollButtons() As Boolean
            Return Not Me.ScrollButtons = DefaultableTabScrollButtons.Default
        End Function

        Public Sub ResetScrollButtons()
            Me.ScrollButtons = DefaultableTabScrollButtons.Default
        End Sub

#End Region ' ScrollButtons

#Region "ScrollButtonTypes"

        ''' <summary>
        ''' Determines which tab scroll buttons types should be visible in this mdi tab group.
        ''' </summary>
        <LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_MdiTabGroupSettings_P_ScrollButtonTypes"), _
        System.ComponentModel.Editor(GetType(Infragistics.Win.UltraWinTabs.Design.ScrollButtonTypesUITypeEditor), _
            GetType(System.Drawing.Design.UITypeEditor))> _
        Public Property ScrollButtonTypes() As Infragistics.Win.UltraWinTabs.ScrollButtonTypes
            Get
                Return Me._scrollButtonTypes
            End Get
            Set(ByVal Value As Infragistics.Win.UltraWinTabs.ScrollButtonTypes)
                ' Without a defined-member check, any value of the type that differs from the
                ' current one is stored and raises ScrollButtonTypes.
                If Me._scrollButtonTypes <> Value Then

                    Me._scrollButtonTypes = Value
                    Me.NotifyPropChange(TabbedMdiPropertyIds.ScrollButtonTypes)
                End If
            End Set
        End Property

        Public Function ShouldSerializeScrollButtonTypes() As Boolean
            ' Reads the field directly. This gives the same result as going through the property,
            ' since the getter just returns it.
            Return Not Me._scrollButtonTypes = Infragistics.Win.UltraWinTabs.ScrollButtonTypes.Default
        End Function

        Public Sub ResetScrollButtonTypes()
            Me.ScrollButtonTypes = Infragistics.Win.UltraWinTabs.ScrollButtonTypes.Default
        End Sub

#End Region 'ScrollButtonTypes

#Region "TabOrientation"

        ''' <summary>
        ''' Provides information about the visual orientation of tabs in the Tab Strip
        ''' </summary>
        <LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_MdiTabGroupSettings_P_TabOrientation")> _
        Public Property TabOrientation() As Infragistics.Win.UltraWinTabs.TabOrientation
            Get
                Return Me._tabOrientation
            End Get
            Set(ByVal Value As Infragistics.Win.UltraWinTabs.TabOrientation)
                If Me._tabOrientation <> Value Then

                    ' TabOrientation must be a defined member of its enum. An unchanged value
                    ' skips both the check and the notification.
                    If Not [Enum].IsDefined(GetType(Infragistics.Win.UltraWinTabs.TabOrientation), Value) Then

                        Throw New System.ComponentModel.InvalidEnumArgumentException(SR.GetString(Nothing, "LE_V2_Exception_8"), CInt(Value), GetType(Infragistics.Win.UltraWinTabs.TabOrientation))

                    End If

                    Me._tabOrientation = Value
                    Me.NotifyPropChange(TabbedMdiPropertyIds.TabOrientation)
                End If
            End Set
        End Property

        Public Function ShouldSerializeTabOrientation() As Boolean
            Return Not Me.TabOrientation = Infragistics.Win.UltraWinTabs.TabOrientation.Default
        End Function

        Public Sub ResetTabOrientation()
            Me.TabOrientation = Infragistics.Win.UltraWinTabs.TabOrientation.Default
        End Sub

#End Region ' TabOrientation

#Region "TextOrientation"

        ''' <summary>
        '''   Provides information about the orientation of text within tabs in the Tab Strip
        ''' </summary>
        <LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_MdiTabGroupSettings_P_TextOrientation")> _
        Public Property TextOrientation() As Infragistics.Win.UltraWinTabs.TextOrientation
            Get
                Return Me._textOrientation
            End Get
            Set(ByVal Value As Infragistics.Win.UltraWinTabs.TextOrientation)
                If Me._textOrientation <> Value Then

                    ' Same rule for TextOrientation, which notifies under its own id, separate
                    ' from TabOrientation.
                    If Not [Enum].IsDefined(GetType(Infragistics.Win.UltraWinTabs.TextOrientation), Value) Then

                        Throw New System.ComponentModel.InvalidEnumArgumentException(SR.GetString(Nothing, "LE_V2_Exception_8"), CInt(Value), GetType(Infragistics.Win.UltraWinTabs.TextOrientation))

                    End If

                    Me._textOrientation = Value
                    Me.NotifyPropChange(TabbedMdiPropertyIds.TextOrientation)
                End If
            End Set
        End Property

        Public Function ShouldSerializeTextOrientation() As Boolean
            Return Not Me.TextOrientation = Infragistics.Win.UltraWinTabs.TextOrientation.Default
        End Function

        Public Sub ResetTextOrientation()
            Me.TextOrientation = Infragistics.Win.UltraWinTabs.TextOrientation.Default
        End Sub

#End Region ' TextOrientation

#Region "TabPadding"

        ''' <summary>
        ''' Specifies the amount of padding around the text and image for each tab
        ''' </summary>
        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_MdiTabGroupSettings_P_TabPadding")> _
        Public Property TabPadding() As System.Drawing.Size
            Get
                Return Me._tabPadding
            End Get
            Set(ByVal Value As System.Drawing.Size)
                ' Size inequality compares both Width and Height, so a change to either component
                ' counts as a change.
                If Me._tabPadding <> Value Then

                    ' AndAlso binds tighter than OrElse, so this reads as (Width < 0 and Width not
                    ' -1) or (Height < -1 and Height not -1). For example, (-1,5) and (3,-1) pass,
                    ' while (-2,0) and (0,-3) throw, so each component may be -1 independently.
                    If Value.Width < 0 AndAlso _
                        Value.Width <> TabPaddingDefault.Width OrElse _
                        Value.Height < -1 AndAlso _
                        Value.Height <> TabPaddingDefault.Height Then

                        ' The message is a fixed English string rather than a resource lookup. The
                        ' rejected Size is passed as the value.
                        Throw New System.ArgumentOutOfRangeException(SR.GetString(Nothing, "LE_V2_Exception_8"), Value, "The 'TabPadding' must be the default value (-1,-1) or greater.")
                    End If

                    Me._tabPadding = Value
                    Me.NotifyPropChange(TabbedMdiPropertyIds.TabPadding)
                End If
            End Set
        End Property

        Public Function ShouldSerializeTabPadding() As Boolean
            ' Compares against the shared default Size, so (-1,5) counts as set and is persisted.
            Return Me.TabPadding <> TabPaddingDefault
        End Function

        Public Sub ResetTabPadding()
            ' Assigns the shared default through the setter. Size is a value type, so the field
            ' gets its own copy.
            Me.TabPadding = TabPaddingDefault
        End Sub

#End Region ' TabPadding

#Region "TabSizing"

        ''' <summary>
        ''' Determines how tabs are sized within a tab group
        ''' </summary>
        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_MdiTabGroupSettings_P_TabSizing")> _
        Public Property TabSizing() As Infragistics.Win.UltraWinTabs.TabSizing
            Get
                Return Me._tabSizing
            End Get
            Set(ByVal Value As Infragistics.Win.UltraWinTabs.TabSizing)
                If Me._tabSizing <> Value Then

                    ' TabSizing is checked with Enum.IsDefined before being stored.
                    If Not [Enum].IsDefined(GetType(Infragistics.Win.UltraWinTabs.TabSizing), Value) Then

                        Throw New System.ComponentModel.InvalidEnumArgumentException(SR.GetString(Nothing, "LE_V2_Exception_8"), CInt(Value), GetType(Infragistics.Win.UltraWinTabs.TabSizing))

                    End If

                    Me._tabSizing = Value
                    Me.NotifyPropChange(TabbedMdiPropertyIds.TabSizing)
                End If
            End Set
        End Property

        Public Function ShouldSerializeTabSizing() As Boolean
            Return Not Me.TabSizing = Infragistics.Win.UltraWinTabs.TabSizing.Default
        End Function

        Public Sub ResetTabSizing()
            Me.TabSizing = Infragistics.Win.UltraWinTabs.TabSizing.Default
        End Sub

#End Region ' TabSizing

#Region "TabStyle"

        ''' <summary>
        ''' Determines the visual style of the mdi tabs in the tab group.
        ''' </summary>
        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_MdiTabGroupSettings_P_TabStyle")> _
        Public Property TabStyle() As Infragistics.Win.UltraWinTabs.TabStyle
            Get
                Return Me._tabStyle
            End Get
            Set(ByVal Value As Infragistics.Win.UltraWinTabs.TabStyle)
                If Me._tabStyle <> Value Then

                    ' TabStyle is checked with Enum.IsDefined. A change raises
                    ' TabbedMdiPropertyIds.TabStyle.
                    If Not [Enum].IsDefined(GetType(Infragistics.Win.UltraWinTabs.TabStyle), Value) Then

                        Throw New System.ComponentModel.InvalidEnumArgumentException(SR.GetString(Nothing, "LE_V2_Exception_8"), CInt(Value), GetType(Infragistics.Win.UltraWinTabs.TabStyle))

                    End If

                    Me._tabStyle = Value
                    Me.NotifyPropChange(TabbedMdiPropertyIds.TabStyle)
                End If
            End Set
        End Property

        Public Function ShouldSerializeTabStyle() As Boolean
            Return Not Me.TabStyle = Infragistics.Win.UltraWinTabs.TabStyle.Default
        End Function

        Public Sub ResetTabStyle()
            Me.TabStyle = Infragistics.Win.UltraWinTabs.TabStyle.Default
        End Sub

#End Region ' TabStyle

#Region "ScrollTrackExtent"

        ''' <summary>
        ''' Determines the size of the scroll track between the scroll buttons on a mdi tab group (applies for TabStyle.ButtonList style only).
        ''' </summary>
        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_MdiTabGroupSettings_P_ScrollTrackExtent")> _
        Public Property ScrollTrackExtent() As Integer
            Get
                Return Me._scrollTrackExtent
            End Get
            Set(ByVal Value As Integer)
                If Me._scrollTrackExtent <> Value Then

                    ' Values below -1 throw with their own message key. -1 and 0 and above are
                    ' accepted.
                    If Value < ScrollTrackExtentDefault Then

                        Throw New ArgumentOutOfRangeException(SR.GetString(Nothing, "LE_V2_Exception_8"), Value, SR.GetString(Nothing, "LE_V2_Exception_23"))

                    End If

                    Me._scrollTrackExtent = Value
                    Me.NotifyPropChange(TabbedMdiPropertyIds.ScrollTrackExtent)
                End If
            End Set
        End Property

        Public Function ShouldSerializeScrollTrackExtent() As Boolean
            ' Persisted whenever the extent is not -1.
            Return Me.ScrollTrackExtent <> ScrollTrackExtentDefault
        End Function

        Public Sub ResetScrollTrackExtent()
            Me.ScrollTrackExtent = ScrollTrackExtentDefault
        End Sub

#End Region ' ScrollTrackExtent

#Region "ForceSerialization"

        ''' <summary>
        ''' Indicates whether or not this object should be serialized by the designer
        ''' </summary>
        ''' <value>Returns true if the manager is in design mode on an inherited form and these are its tab group settings that would otherwise not be serialized.</value>
        ''' <remarks>
        ''' <p class="note"><b>Note:</b> This property is for use by the designer and should 
        ''' not be used for any other purpose.</p>
        ''' </remarks>
        <Browsable(False), DefaultValue(False), EditorBrowsable(EditorBrowsableState.Never), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property ForceSerialization() As Boolean
            Get
                ' True only when all of these hold: a manager is reachable, it is in design mode,
                ' this instance is the manager's own TabGroupSettings, the manager carries an
                ' InheritanceAttribute with level Inherited, and nothing here would serialize
                ' otherwise.
                If Me.Manager IsNot Nothing Then
                    ' The identity test uses Is, so settings owned by an individual tab group
                    ' never qualify, even in design mode.
                    If Me.Manager.IsDesignMode AndAlso Me Is Manager.TabGroupSettings Then

                        ' A Nothing attribute means the helper found no inheritance information,
                        ' and the getter falls through to False.
                        Dim attribute As InheritanceAttribute = Utilities.GetInheritanceAttribute(Me.Manager)
                        If attribute IsNot Nothing Then

                            ' Only the Inherited level qualifies. Other inheritance levels fall
                            ' through to False.
                            If attribute.InheritanceLevel = InheritanceLevel.Inherited Then

                                ' When something is already set, ShouldSerialize lets the object
                                ' be emitted anyway, so the force is needed only for an
                                ' all-default instance. For example, untouched settings on an
                                ' inherited form yield True.
                                Return Not Me.ShouldSerialize()

                            End If
                        End If
                    End If
                End If
                ' False matches the DefaultValue on the property, so in every non-forced case the
                ' designer leaves the property out.
                Return False
            End Get
            Set(ByVal Value As Boolean)
                ' do nothing, but accept the set call
            End Set
        End Property

#End Region ' ForceSerialization

#Region "TabAreaMargins"

        ' the margins of the tab area
        '
        Private _tabAreaMargins As Margins

        ''' <summary>
        ''' Determines the margin of the mdi tab area
        ''' </summary>
        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_MdiTabGroupSettings_P_TabAreaMargins"), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property TabAreaMargins() As Margins
            Get
                ' Created on first read, so ShouldSerializeTabAreaMargins and ResetTabAreaMargins
                ' check for Nothing instead of calling this getter.
                If Object.ReferenceEquals(Me._tabAreaMargins, Nothing) Then

                    ' The new margins object gets -1 for its first four arguments, and its own
                    ' ShouldSerialize decides later whether it holds anything worth persisting.
                    Me._tabAreaMargins = New Margins(-1, -1, -1, -1, False)
                    ' Subscribing here lets edits to individual margin values reach
                    ' OnSubObjectPropChanged and be reported as TabAreaMargins.
                    AddHandler Me._tabAreaMargins.SubObjectPropChanged, Me.SubObjectPropChangeHandler

                End If

                ' The property is read-only and marked for content serialization, so the designer
                ' writes the margins' inner values rather than assigning a new object.
                Return Me._tabAreaMargins
            End Get
        End Property

        Public Function ShouldSerializeTabAreaMargins() As Boolean
            ' False both when the margins object was never created and when it reports nothing to
            ' serialize.
            Return Not Object.ReferenceEquals(Me._tabAreaMargins, Nothing) AndAlso Me._tabAreaMargins.ShouldSerialize()
        End Function

        Public Sub ResetTabAreaMargins()
            ' Resets only an existing, non-default margins object. No NotifyPropChange is raised
            ' from this method itself.
            If Me.ShouldSerializeTabAreaMargins() Then
                Me._tabAreaMargins.Reset()
            End If
        End Sub


#End Region ' TabAreaMargins

#Region "SpaceAfterTabs"

        ''' <summary>
        ''' Declared here but reset in the deserialization constructor and copied in InitializeFrom
        ''' like the fields at the top of the class.
        ''' </summary>
        Private _spaceAfterTabs As DefaultableInteger = DefaultableInteger.Default
        ''' <summary>
        ''' Specifies the amount of space in pixels after individual tabs.
        ''' </summary>
        ''' <remarks>
        ''' <seealso cref="SpaceBeforeTabs"/>, <seealso cref="InterTabSpacing"/>, 
        ''' </remarks>
        <LocalizedCategory("LC_Appearance"), _
        LocalizedDescription("LD_MdiTabGroupSettings_P_SpaceAfterTabs")> _
        Public Property SpaceAfterTabs() As DefaultableInteger
            Get
                Return Me._spaceAfterTabs
            End Get
            Set(ByVal value As DefaultableInteger)
                ' The change test uses the property getter, which returns the field, so an equal
                ' value skips both the range check and the notification.
                If Me.SpaceAfterTabs <> value Then
                    ' The explicit conversion to Integer must exist on DefaultableInteger. A
                    ' negative converted value throws ArgumentOutOfRangeException without a
                    ' message or parameter name.
                    If CInt(value) < 0 Then
                        Throw New ArgumentOutOfRangeException
                    End If
                    Me._spaceAfterTabs = value
                    Me.NotifyPropChange(TabbedMdiPropertyIds.SpaceAfterTabs)
                End If
            End Set
        End Property
        Public Function ShouldSerializeSpaceAfterTabs() As Boolean
            ' Persisted whenever the stored DefaultableInteger does not report IsDefault.
            Return Not Me._spaceAfterTabs.IsDefault
        End Function
        Public Sub ResetSpaceAfterTabs()
            ' Assigns a newly constructed DefaultableInteger through the setter, which therefore
            ' also runs the conversion and range check on it.
            Me.SpaceAfterTabs = New DefaultableInteger
        End Sub

#End Region ' SpaceAfterTabs

#Region "SpaceBeforeTabs"

        ''' <summary>
        ''' Mirrors _spaceAfterTabs and is restored under case 31 during deserialization.
        ''' </summary>
        Private _spaceBeforeTabs As DefaultableInteger = DefaultableInteger.Default
        ''' <summary>
        ''' Specifies the amount of space in pixels before individual tabs.
        ''' </summary>
        ''' <remarks>
        ''' <seealso cref="SpaceAfterTabs"/>, <seealso cref="InterTabSpacing"/>
        ''' </remarks>
        <LocalizedCategory("LC_Appearance"), _
        LocalizedDescription("LD_MdiTabGroupSettings_P_SpaceBeforeTabs"), _
        DefaultValue(GetType(DefaultableInteger), "")> _
        Public Property SpaceBeforeTabs() As DefaultableInteger
            Get
                Return Me._spaceBeforeTabs
            End Get
            Set(ByVal value As DefaultableInteger)
                ' Same rule as SpaceAfterTabs: only a changed value is range-checked, stored and
                ' notified under SpaceBeforeTabs.
                If Me.SpaceBeforeTabs <> value Then
                    If CInt(value) < 0 Then
                        Throw New ArgumentOutOfRangeException
                    End If
                    Me._spaceBeforeTabs = value
                    Me.NotifyPropChange(TabbedMdiPropertyIds.SpaceBeforeTabs)
                End If
            End Set
        End Property
        Public Function ShouldSerializeSpaceBeforeTabs() As Boolean
            ' Written only when the value is not default. ISerializable_GetObjectData checks it
            ' last among the properties.
            Return Not Me._spaceBeforeTabs.IsDefault
        End Function
        Public Sub ResetSpaceBeforeTabs()
            ' Goes through the setter with a new DefaultableInteger, so the notification fires
            ' only if the stored value differed.
            Me.SpaceBeforeTabs = New DefaultableInteger
        End Sub

#End Region ' SpaceBeforeTabs

#End Region ' /Properties

#Region "Methods"

        ''' <summary>
        ''' Returns True as soon as any one property reports a non-default value, and OrElse skips
        ''' the remaining checks. ForceSerialization uses the negation of this result.
        ''' </summary>
        Public Function ShouldSerialize() As Boolean

            ' A type converter does not make a call to Serialize if 
            ' ShouldSerialize returns false, but a Code Dom Serializer always 
            ' makes a call to Serialize without checking ShouldSerialize
            ' first
            '
            Return _
                    Me.ShouldSerializeTag() OrElse _
                    Me.ShouldSerializeAllowDrop() OrElse _
                    Me.ShouldSerializeAutoSelect() OrElse _
                    Me.ShouldSerializeAutoSelectDelay() OrElse _
                    Me.ShouldSerializeButtonStyle() OrElse _
                    Me.ShouldSerializeInterTabSpacing() OrElse _
                    Me.ShouldSerializeScrollArrowStyle() OrElse _
                    Me.ShouldSerializeScrollButtons() OrElse _
                    Me.ShouldSerializeShowButtonSeparators() OrElse _
                    Me.ShouldSerializeShowCloseButton() OrElse _
                    Me.ShouldSerializeTabButtonStyle() OrElse _
                    Me.ShouldSerializeTabHeight() OrElse _
                    Me.ShouldSerializeTabOrientation() OrElse _
                    Me.ShouldSerializeTabPadding() OrElse _
                    Me.ShouldSerializeTabsPerRow() OrElse _
                    Me.ShouldSerializeTextOrientation() OrElse _
                    Me.ShouldSerializeCloseButtonAppearance() OrElse _
                    Me.ShouldSerializeScrollButtonAppearance() OrElse _
                    Me.ShouldSerializeTabStyle() OrElse _
                    Me.ShouldSerializeTabSizing() OrElse _
                    Me.ShouldSerializeMaxTabWidth() OrElse _
                    Me.ShouldSerializeMinTabWidth() OrElse _
                    Me.ShouldSerializeScrollButtonTypes() OrElse _
                    Me.ShouldSerializeScrollTrackAppearance() OrElse _
                    Me.ShouldSerializeScrollTrackExtent() OrElse _
                    Me.ShouldSerializeTabAreaMargins() OrElse _
                    Me.ShouldSerializeShowPartialTabs() OrElse _
                    Me.ShouldSerializeShowTabListButton() OrElse _
                    Me.ShouldSerializeTabListButtonAppearance() OrElse _
                    Me.ShouldSerializeTabAreaAppearance() OrElse _
                    Me.ShouldSerializeSpaceAfterTabs() OrElse _
                    Me.ShouldSerializeSpaceBeforeTabs()

        End Function

        ''' <summary>
        ''' Resets all properties to their default value
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub Reset()
            ' Each ResetX that works through a setter or a holder's Reset notifies only for a
            ' value that actually changes, so resetting an untouched instance raises no
            ' property-change notifications from those calls.
            Me.ResetTag()
            Me.ResetAllowDrop()
            Me.ResetAutoSelect()
            Me.ResetAutoSelectDelay()
            Me.ResetButtonStyle()
            Me.ResetInterTabSpacing()
            Me.ResetScrollArrowStyle()
            Me.ResetScrollButtons()
            Me.ResetScrollButtonTypes()
            Me.ResetShowButtonSeparators()
            Me.ResetShowCloseButton()
            Me.ResetTabButtonStyle()
            Me.ResetTabHeight()
            Me.ResetTabOrientation()
            Me.ResetTabsPerRow()
            Me.ResetTextOrientation()
            Me.ResetCloseButtonAppearance()
            Me.ResetScrollButtonAppearance()
            Me.ResetTabAreaAppearance()
            Me.ResetTabPadding()
            Me.ResetTabSizing()
            Me.ResetTabStyle()
            Me.ResetScrollTrackExtent()
            Me.ResetScrollTrackAppearance()
            Me.ResetTabAreaMargins()
            Me.ResetShowPartialTabs()
            Me.ResetShowTabListButton()
            Me.ResetTabListButtonAppearance()
            Me.ResetMinTabWidth()
            Me.ResetMaxTabWidth()
            Me.ResetSpaceAfterTabs()
            Me.ResetSpaceBeforeTabs()

        End Sub

        ''' <summary>
        ''' Returns string representation of this instance
        ''' </summary>
        ''' <returns>Returns String.Empty</returns>
        Public Overrides Function ToString() As String
            ' Returning an empty string keeps the expandable property grid entry free of summary
            ' text. Code that relies on ToString for debugging gets nothing back.
            Return String.Empty
        End Function

        ''' <summary>
        ''' Used to retarget the settings. Only the reference changes, and the appearance holders
        ''' pick up the new manager's Appearances the next time their getters or setters run.
        ''' </summary>
        Friend Sub InitializeOwner(ByVal owner As Object)


            ' Passing the current owner again does nothing.
            If owner Is Me.owner Then Exit Sub

            Me.owner = owner
        End Sub

        ''' <summary>
        ''' Initialize this instance with the values from the specified instance.
        ''' </summary>
        ''' <param name="source"></param>
        Friend Sub InitializeFrom(ByVal source As MdiTabGroupSettings)
            ' We need to specifically reset our values so we can propagate
            ' any underlying sub object prop changed logic
            '
            Me.Reset()

            ' A Nothing source leaves this instance fully reset, which makes
            ' InitializeFrom(Nothing) equivalent to Reset.
            If source Is Nothing Then
                Return
            End If

            ' copy the appearance or reset it
            '
            If source.HasCloseButtonAppearance Then

                ' access appearance to create one 
                '
                If Me.CloseButtonAppearance IsNot Nothing Then
                End If
                ' The property read in the empty If above exists only to create, hook and connect
                ' the holder, so this call always has a target. The holder's own InitializeFrom
                ' copies the source holder's state.
                Me.closeButtonAppearanceHolder.InitializeFrom(source.closeButtonAppearanceHolder)

            Else
                ' After the Reset at the start this check normally finds nothing, so the branch
                ' only clears a holder that still reports an appearance.
                If Me.HasCloseButtonAppearance Then
                    Me.closeButtonAppearanceHolder.Reset()
                End If

            End If

            ' copy the appearance or reset it
            '
            If source.HasTabListButtonAppearance Then

                ' access appearance to create one 
                '
                If Me.TabListButtonAppearance IsNot Nothing Then
                End If
                ' Copies the source's tab list button appearance into the holder that the
                ' preceding property read guaranteed to exist.
                Me.tabListButtonAppearanceHolder.InitializeFrom(source.tabListButtonAppearanceHolder)

            Else
                If Me.HasTabListButtonAppearance Then
                    Me.tabListButtonAppearanceHolder.Reset()
                End If

            End If

            ' copy the appearance or reset it
            '
            If source.HasScrollButtonAppearance Then

                ' access appearance to create one 
                '
                If Me.ScrollButtonAppearance IsNot Nothing Then
                End If
                ' Same copy step for the scroll button appearance: the holder was just created if
                ' needed, then it copies from the source holder.
                Me.scrollButtonAppearanceHolder.InitializeFrom(source.scrollButtonAppearanceHolder)

            Else
                If Me.HasScrollButtonAppearance Then
                    Me.scrollButtonAppearanceHolder.Reset()
                End If

            End If

            ' copy the appearance or reset it
            '
            If source.HasScrollTrackAppearance Then

                ' access appearance to create one 
                '
                If Me.ScrollTrackAppearance IsNot Nothing Then
                End If
                ' Copies the scroll track appearance state from the source's holder into this
                ' instance's holder.
                Me.scrollTrackAppearanceHolder.InitializeFrom(source.scrollTrackAppearanceHolder)

            Else
                If Me.HasScrollTrackAppearance Then
                    Me.scrollTrackAppearanceHolder.Reset()
                End If

            End If

            ' copy the appearance or reset it
            '
            If source.HasTabAreaAppearance Then

                ' access appearance to create one 
                '
                If Me.TabAreaAppearance IsNot Nothing Then
                End If
                ' Copies the tab area appearance from the source holder after the property read
                ' above ensured the target holder exists.
                Me.tabAreaAppearanceHolder.InitializeFrom(source.tabAreaAppearanceHolder)

            Else
                If Me.HasTabAreaAppearance Then
                    Me.tabAreaAppearanceHolder.Reset()
                End If

            End If

            ' copy the remaining properties
            '
            Me._allowDrop = source._allowDrop
            ' These assignments write fields directly, so they skip the setters' validation and
            ' raise no NotifyPropChange. The Reset at the start is what produced notifications for
            ' values that had been set.
            Me._autoSelect = source._autoSelect
            Me._showButtonSeparators = source._showButtonSeparators
            Me._showCloseButton = source._showCloseButton
            Me._showPartialTabs = source._showPartialTabs
            Me._showTabListButton = source._showTabListButton
            Me._autoSelectDelay = source._autoSelectDelay
            Me._interTabSpacing = source._interTabSpacing
            Me._tabHeight = source._tabHeight
            Me._tabsPerRow = source._tabsPerRow
            Me._maxTabWidth = source._maxTabWidth
            Me._minTabWidth = source._minTabWidth
            Me._scrollTrackExtent = source._scrollTrackExtent
            Me._buttonStyle = source._buttonStyle
            Me._tabButtonStyle = source._tabButtonStyle
            Me._scrollArrowStyle = source._scrollArrowStyle
            Me._scrollButtons = source._scrollButtons
            Me._tabOrientation = source._tabOrientation
            Me._textOrientation = source._textOrientation
            ' Reads through the property, which returns the same Size as the field. Because Size
            ' is a value type, this instance gets its own copy.
            Me._tabPadding = source.TabPadding
            Me._tabSizing = source._tabSizing
            Me._tabStyle = source._tabStyle
            Me._scrollButtonTypes = source._scrollButtonTypes


            ' Copy base class properties
            '
            If source.ShouldSerializeTag() Then
                ' The base class Tag is copied only when the source would serialize it. Otherwise
                ' it is cleared, so a non-serializable tag is not shared.
                Me.tagValue = source.Tag
            Else
                Me.tagValue = Nothing
            End If

            ' Margins are copied only when the source's margins exist and are non-default.
            ' Otherwise this instance's margins are reset in place.
            If source.ShouldSerializeTabAreaMargins() Then
                If Not Object.ReferenceEquals(Me._tabAreaMargins, Nothing) Then
                    ' The old margins object is unsubscribed before being replaced, so its later
                    ' changes no longer reach this instance.
                    RemoveHandler Me._tabAreaMargins.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                ' Clone gives this instance its own margins object, so later edits to either
                ' instance's margins do not affect the other.
                Me._tabAreaMargins = TryCast(source._tabAreaMargins.Clone(), Margins)
                AddHandler Me._tabAreaMargins.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            Else
                ' When the source has nothing to copy, ResetTabAreaMargins clears this instance's
                ' margins only if they were non-default.
                Me.ResetTabAreaMargins()
            End If

            ' The spacing values are assigned directly after the margins, without the setters'
            ' range checks or notifications.
            Me._spaceAfterTabs = source._spaceAfterTabs
            Me._spaceBeforeTabs = source._spaceBeforeTabs

        End Sub ' InitializeFrom

        ''' <summary>
        ''' Finds which sub-object raised the change by comparing propChange.Source with each
        ''' holder's RootAppearance, or with the margins object by reference. It re-raises the
        ''' change under that property's id and stops at the first match. An unmatched source still
        ''' goes to the base class.
        ''' </summary>
        Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As PropChangeInfo)
            ' check to see which object has changed
            '
            If Me.HasCloseButtonAppearance AndAlso propChange.Source Is Me.closeButtonAppearanceHolder.RootAppearance Then

                ' The two-argument NotifyPropChange passes the original change along as inner
                ' information, so listeners can see which appearance property changed inside.
                Me.NotifyPropChange(TabbedMdiPropertyIds.CloseButtonAppearance, propChange)

            ElseIf Me.HasScrollButtonAppearance AndAlso propChange.Source Is Me.scrollButtonAppearanceHolder.RootAppearance Then

                Me.NotifyPropChange(TabbedMdiPropertyIds.ScrollButtonAppearance, propChange)

            ElseIf Me.HasTabAreaAppearance AndAlso propChange.Source Is Me.tabAreaAppearanceHolder.RootAppearance Then

                Me.NotifyPropChange(TabbedMdiPropertyIds.TabAreaAppearance, propChange)

            ElseIf Me.HasScrollTrackAppearance AndAlso propChange.Source Is Me.scrollTrackAppearanceHolder.RootAppearance Then

                Me.NotifyPropChange(TabbedMdiPropertyIds.ScrollTrackAppearance, propChange)

            ElseIf Not Object.ReferenceEquals(Me._tabAreaMargins, Nothing) AndAlso Object.ReferenceEquals(propChange.Source, Me._tabAreaMargins) Then
                ' Margins are matched with ReferenceEquals, which avoids any equality overload on
                ' the type.
                Me.NotifyPropChange(TabbedMdiPropertyIds.TabAreaMargins, propChange)

            ElseIf Me.HasTabListButtonAppearance AndAlso propChange.Source Is Me.tabListButtonAppearanceHolder.RootAppearance Then

                Me.NotifyPropChange(TabbedMdiPropertyIds.TabListButtonAppearance, propChange)

            End If

            ' The base class is called for every change, matched or not, so its handling also runs
            ' after any re-raise above.
            MyBase.OnSubObjectPropChanged(propChange)
        End Sub  'OnSubObjectPropChanged

        ''' <summary>
        ''' Clears the owner so Manager returns Nothing, then unhooks, resets and drops each
        ''' appearance holder before the base class runs its own disposal.
        ''' </summary>
        Protected Overrides Sub OnDispose()

            ' clear the cached owner
            '
            Me.owner = Nothing

            ' release any holders
            '

            If Not Me.closeButtonAppearanceHolder Is Nothing Then
                ' Removing the handler before Reset means any change event raised by the reset no
                ' longer reaches this instance.
                RemoveHandler Me.closeButtonAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                ' Clearing the holder's content before dropping it leaves nothing set in the
                ' holder for any code that still refers to it.
                Me.closeButtonAppearanceHolder.Reset()
                ' With the field set to Nothing, HasCloseButtonAppearance reports False after
                ' disposal, and a later read of the property would create a fresh holder.
                Me.closeButtonAppearanceHolder = Nothing

            End If

            If Not Me.scrollButtonAppearanceHolder Is Nothing Then
                RemoveHandler Me.scrollButtonAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                Me.scrollButtonAppearanceHolder.Reset()
                Me.scrollButtonAppearanceHolder = Nothing

            End If

            If Not Me.tabAreaAppearanceHolder Is Nothing Then
                RemoveHandler Me.tabAreaAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                Me.tabAreaAppearanceHolder.Reset()
                Me.tabAreaAppearanceHolder = Nothing

            End If

            If Not Me.scrollTrackAppearanceHolder Is Nothing Then
                RemoveHandler Me.scrollTrackAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                Me.scrollTrackAppearanceHolder.Reset()
                Me.scrollTrackAppearanceHolder = Nothing

            End If

            If Not Me.tabListButtonAppearanceHolder Is Nothing Then
                RemoveHandler Me.tabListButtonAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                Me.tabListButtonAppearanceHolder.Reset()
                Me.tabListButtonAppearanceHolder = Nothing

            End If

            ' call base class method
            '
            MyBase.OnDispose()

        End Sub

#End Region ' Methods

#Region "Serialization"

        ''' <summary>
        ''' Serialization function.
        ''' </summary>
        ''' <param name="info">A SerializationInfo object where the object's 
        ''' state information will be stored.</param>
        ''' <param name="context">A StreamingContext object to provide serialization context.</param>
        Protected Overridable Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)

            ' No extra code here - we just let serialization occur for us
            '
        End Sub 'GetObjectData

        ''' <summary>
        ''' Called when deserialization of the object graph is complete.
        ''' </summary>
        ''' <param name="sender">The object that initiated the callback.</param>
        Protected Overridable Sub OnDeserialization(ByVal sender As Object)

        End Sub 'OnDeserialization


        ''' <summary>
        ''' Serialization function.
        ''' </summary>
        ''' <param name="info">A SerializationInfo object where the object's 
        ''' state information will be stored.</param>
        ''' <param name="context">A StreamingContext object to provide serialization context.</param>
        Private Sub ISerializable_GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData

            ' Each value is written under a fixed name only when its ShouldSerialize check passes,
            ' so a default instance produces an empty info. The names must match the keys of the
            ' shared deserialization table.
            If Me.ShouldSerializeCloseButtonAppearance() Then
                Utils.SerializeProperty(info, "CloseButtonAppearance", Me.closeButtonAppearanceHolder)
            End If

            If Me.ShouldSerializeTabListButtonAppearance() Then
                Utils.SerializeProperty(info, "TabListButtonAppearance", Me.tabListButtonAppearanceHolder)
            End If

            If Me.ShouldSerializeScrollButtonAppearance() Then
                Utils.SerializeProperty(info, "ScrollButtonAppearance", Me.scrollButtonAppearanceHolder)
            End If

            If Me.ShouldSerializeTabAreaAppearance() Then
                Utils.SerializeProperty(info, "TabAreaAppearance", Me.tabAreaAppearanceHolder)
            End If

            If Me.ShouldSerializeScrollTrackAppearance() Then
                Utils.SerializeProperty(info, "ScrollTrackAppearance", Me.scrollTrackAppearanceHolder)
            End If

            ' Scalar fields are written as their raw values. The deserialization constructor reads
            ' each back with the type named in its case.
            If Me.ShouldSerializeAllowDrop() Then
                Utils.SerializeProperty(info, "AllowDrop", Me._allowDrop)
            End If

            If Me.ShouldSerializeAutoSelect() Then
                Utils.SerializeProperty(info, "AutoSelect", Me._autoSelect)
            End If

            If Me.ShouldSerializeShowButtonSeparators() Then
                Utils.SerializeProperty(info, "ShowButtonSeparators", Me._showButtonSeparators)
            End If

            If Me.ShouldSerializeShowCloseButton() Then
                Utils.SerializeProperty(info, "ShowCloseButton", Me._showCloseButton)
            End If

            If Me.ShouldSerializeShowPartialTabs() Then
                Utils.SerializeProperty(info, "ShowPartialTabs", Me._showPartialTabs)
            End If

            If Me.ShouldSerializeShowTabListButton() Then
                Utils.SerializeProperty(info, "ShowTabListButton", Me._showTabListButton)
            End If

            If Me.ShouldSerializeAutoSelectDelay() Then
                Utils.SerializeProperty(info, "AutoSelectDelay", Me._autoSelectDelay)
            End If

            If Me.ShouldSerializeInterTabSpacing() Then
                Utils.SerializeProperty(info, "InterTabSpacing", Me._interTabSpacing)
            End If

            If Me.ShouldSerializeTabHeight() Then
                Utils.SerializeProperty(info, "TabHeight", Me._tabHeight)
            End If

            If Me.ShouldSerializeTabsPerRow() Then
                Utils.SerializeProperty(info, "TabsPerRow", Me._tabsPerRow)
            End If

            If Me.ShouldSerializeMaxTabWidth() Then
                ' The three width and extent values are read through their properties, which
                ' return the fields unchanged.
                Utils.SerializeProperty(info, "MaxTabWidth", Me.MaxTabWidth)
            End If

            If Me.ShouldSerializeMinTabWidth() Then
                Utils.SerializeProperty(info, "MinTabWidth", Me.MinTabWidth)
            End If

            If Me.ShouldSerializeScrollTrackExtent() Then
                Utils.SerializeProperty(info, "ScrollTrackExtent", Me.ScrollTrackExtent)
            End If

            If Me.ShouldSerializeButtonStyle() Then
                Utils.SerializeProperty(info, "ButtonStyle", Me._buttonStyle)
            End If

            If Me.ShouldSerializeTabButtonStyle() Then
                Utils.SerializeProperty(info, "TabButtonStyle", Me._tabButtonStyle)
            End If

            If Me.ShouldSerializeScrollArrowStyle() Then
                Utils.SerializeProperty(info, "ScrollArrowStyle", Me._scrollArrowStyle)
            End If

            If Me.ShouldSerializeScrollButtons() Then
                Utils.SerializeProperty(info, "ScrollButtons", Me._scrollButtons)
            End If

            If Me.ShouldSerializeTabOrientation() Then
                Utils.SerializeProperty(info, "TabOrientation", Me._tabOrientation)
            End If

            If Me.ShouldSerializeTextOrientation() Then
                Utils.SerializeProperty(info, "TextOrientation", Me._textOrientation)
            End If

            If Me.ShouldSerializeTabPadding() Then
                ' TabPadding is written as a Size and comes back through CType in case 25.
                Utils.SerializeProperty(info, "TabPadding", Me._tabPadding)
            End If

            If Me.ShouldSerializeTabSizing() Then
                Utils.SerializeProperty(info, "TabSizing", Me.TabSizing)
            End If

            If Me.ShouldSerializeTabStyle() Then
                Utils.SerializeProperty(info, "TabStyle", Me.TabStyle)
            End If

            If Me.ShouldSerializeScrollButtonTypes() Then
                Utils.SerializeProperty(info, "ScrollButtonTypes", Me.ScrollButtonTypes)
            End If

            If Me.ShouldSerializeTabAreaMargins() Then
                ' The margins object itself is written, and on load it is restored by DirectCast
                ' in case 29.
                Utils.SerializeProperty(info, "TabAreaMargins", Me._tabAreaMargins)
            End If

            If Me.ShouldSerializeTag() Then
                ' Tag uses the base class helper, which writes under TagSerializationName, the key
                ' the table maps to case 0.
                Me.SerializeTag(info)
            End If

            If Me.ShouldSerializeSpaceAfterTabs() Then
                Utils.SerializeProperty(info, "SpaceAfterTabs", Me._spaceAfterTabs)
            End If

            If Me.ShouldSerializeSpaceBeforeTabs() Then
                Utils.SerializeProperty(info, "SpaceBeforeTabs", Me._spaceBeforeTabs)
            End If

            ' The overridable hook runs after all built-in entries are in info, so a derived class
            ' can append its own entries.
            Me.GetObjectData(info, context)
        End Sub

        ''' <summary>
        ''' Deserialization function.
        ''' </summary>
        Private Sub OnDeserializationCallback(ByVal sender As Object) Implements System.Runtime.Serialization.IDeserializationCallback.OnDeserialization

            ' Listen again for changes made to the deserialized sub objects
            '
            If Not Me.closeButtonAppearanceHolder Is Nothing Then
                ' Restores the subscription that the deserialization constructor skips. Without
                ' it, edits to a loaded appearance would never reach OnSubObjectPropChanged.
                AddHandler Me.closeButtonAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            If Not Me.scrollButtonAppearanceHolder Is Nothing Then
                AddHandler Me.scrollButtonAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            If Not Me.tabAreaAppearanceHolder Is Nothing Then
                AddHandler Me.tabAreaAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            If Not Me.scrollTrackAppearanceHolder Is Nothing Then
                AddHandler Me.scrollTrackAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            ' The margins object is hooked only if the stream contained it. Otherwise the
            ' TabAreaMargins getter creates and hooks one later.
            If Not Object.ReferenceEquals(Me._tabAreaMargins, Nothing) Then
                AddHandler Me._tabAreaMargins.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            ' The tab list button holder is hooked last. After this, every sub-object that was
            ' deserialized forwards its changes.
            If Me.tabListButtonAppearanceHolder IsNot Nothing Then
                AddHandler Me.tabListButtonAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            ' no extra code here
            '
            Me.OnDeserialization(sender)
        End Sub ' OnDeserializationCallback

#End Region ' Serialization

    End Class 'MdiTabGroupSettings

#End Region ' /MdiTabGroupSettings Class

End Namespace
