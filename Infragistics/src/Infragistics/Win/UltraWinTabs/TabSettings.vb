' Holds the tab-strip settings of a tab control as one expandable sub-object. Each plain property
' keeps a private field that starts at a constant default. Its setter ignores the current value,
' rejects undefined enum members or out-of-range numbers, and otherwise stores the value and
' passes a property id to NotifyPropChange. Four appearance properties share the Appearances
' collection through lazily created holders, and OnSubObjectPropChanged re-raises a change from a
' holder's root appearance under that property's id. The Resolved properties turn Default values
' into concrete ones, and Reset and ShouldSerialize walk the same defaults, so a new setting needs
' an entry in both.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Drawing

Imports Infragistics.Win
Imports Infragistics.Win.Design
Imports Infragistics.Shared
Imports Infragistics.Shared.Serialization

Namespace Infragistics.Win.UltraWinTabs

#Region "TabSettings Class"
    ' Helper class for tab positioning
    <TypeConverter(GetType(ExpandableObjectConverter))> _
    Public Class TabSettings
        Inherits SubObjectBase

        ' These defaults are constant.
        Private Const HotTrackingDefault As Boolean = True
        ''' <summary>
        ''' The defaults are shared by the field initialisers, the DefaultValue attributes, Reset
        ''' and ShouldSerialize. Changing one constant moves all four together, which keeps designer
        ''' serialization consistent with what Reset produces.
        ''' </summary>
        Private Const ShowToolTipsDefault As Boolean = True
        Private Const AutoSelectDelayDefault As Integer = 250
        Private Const TabLocationDefault As TabLocation = TabLocation.Top
        Private Const ShowCloseButtonDefault As Boolean = False
        Private Const ScrollButtonsDefault As TabScrollButtons = TabScrollButtons.Automatic
        Private Const ShowButtonSeparatorsDefault As Boolean = True
        ''' <summary>
        ''' Minus one is the "not set" marker for width. The TabWidth setter accepts it as its
        ''' lowest legal value, so -1 passes and -2 throws.
        ''' </summary>
        Public Const TabWidthDefault As Integer = -1
        ''' <summary>
        ''' Minus one is the "not set" marker for height. IsTabHeightSet tests for exactly this
        ''' value, and the TabHeight setter accepts nothing below it.
        ''' </summary>
        Public Const TabHeightDefault As Integer = -1
        Private Const ScaleImageDefault As ScaleImage = ScaleImage.OnlyWhenNeeded
        Private Const HotKeyPrefixDefault As System.Drawing.Text.HotkeyPrefix = System.Drawing.Text.HotkeyPrefix.None
        Private Const ScrollArrowStyleDefault As ScrollArrowStyle = ScrollArrowStyle.VisualStudio
        ''' <summary>
        ''' Three tabs per row is the starting count. ShouldSerialize compares TabsPerRow against
        ''' the literal 3, so a change here must be matched there.
        ''' </summary>
        Private Const TabsPerRowDefault As Integer = 3
        ''' <summary>
        ''' Zero doubles as the default and as the lower bound that the MaxTabWidth setter enforces:
        ''' 0 is accepted and -1 throws.
        ''' </summary>
        Friend Const MaxTabWidthDefault As Integer = 0

        ''' <summary>
        ''' No initialiser here and no DefaultValue attribute on InterTabSpacing. The
        ''' inherited-state check is done instead by ShouldSerializedInterTabSpacing through
        ''' IsDefault, and ResetInterTabSpacing assigns DefaultableInteger.Default.
        ''' </summary>
        Private _interTabSpacing As DefaultableInteger
        ''' <summary>
        ''' Size is a structure and cannot be declared Const, so the image-size and padding defaults
        ''' are Shared ReadOnly fields. They are compared by value in the ShouldSerialized functions
        ''' and copied into the fields by the Reset methods.
        ''' </summary>
        Private Shared ReadOnly ImageSizeDefault As New Size(16, 16)
        Private Shared ReadOnly PaddingDefault As New Size(5, 3)

        ' Support for control level appearances
        Private _appearances As AppearancesCollection = Nothing

        Private _hotTracking As Boolean = HotTrackingDefault
        ''' <summary>
        ''' Created only on first use by TabAreaAppearance. While it is Nothing,
        ''' HasTabAreaAppearance is False and the serialize and reset paths do nothing for this
        ''' appearance.
        ''' </summary>
        Private tabAreaAppearanceHolder As AppearanceHolder = Nothing

#Region "v5.2"

        ''' <summary>
        ''' Default is stored as is. TabSizingResolved maps it to AutoSize on demand, so the stored
        ''' value can still tell an explicit AutoSize from an unset one.
        ''' </summary>
        Private _tabSizing As TabSizing = TabSizing.Default
        Private _tabButtonStyle As UIElementButtonStyle = UIElementButtonStyle.Default
        Private _tabStyle As TabStyle = TabStyle.Default
        Private _showToolTips As Boolean = ShowToolTipsDefault
        ''' <summary>
        ''' Three-state value. Default defers to TabSizingResolved inside AutoSelectResolved, while
        ''' True and False are used as given.
        ''' </summary>
        Private _autoSelect As DefaultableBoolean = DefaultableBoolean.Default
        ' TFS28720: Added AutoSelectDelay property.
        Private _autoSelectDelay As Integer = AutoSelectDelayDefault
        ''' <summary>
        ''' The tab, selected-tab and hot-track holders follow the same lazy pattern as the tab-area
        ''' holder. Each is created and wired to the inherited change handler the first time its
        ''' property is read or set.
        ''' </summary>
        Private tabAppearanceHolder As AppearanceHolder = Nothing
        Private selectedTabAppearanceHolder As AppearanceHolder = Nothing
        Private hotTrackTabAppearanceHolder As AppearanceHolder = Nothing
        Private _tabLocation As TabLocation = TabLocationDefault
        Private _showCloseButton As Boolean = ShowCloseButtonDefault
        Private _scrollButtons As TabScrollButtons = ScrollButtonsDefault
        Private _showButtonSeparators As Boolean = ShowButtonSeparatorsDefault
        ''' <summary>
        ''' Minus one until set. The setter allows -1 and above, so zero is a legal stored width.
        ''' </summary>
        Private _tabWidth As Integer = TabWidthDefault
        Private _captionOrientation As CaptionOrientation = CaptionOrientation.Default
        Private _buttonStyle As UIElementButtonStyle = UIElementButtonStyle.Default
        Private _tabHeight As Integer = TabHeightDefault
        ''' <summary>
        ''' Stored as OnlyWhenNeeded, the same value as ScaleImageDefault. Reset and ShouldSerialize
        ''' use the constant rather than this initialiser.
        ''' </summary>
        Private scaleImage As ScaleImage = ScaleImage.OnlyWhenNeeded
        Private _imageSize As Size = ImageSizeDefault
        Private _hotkeyPrefix As System.Drawing.Text.HotkeyPrefix = HotKeyPrefixDefault
        Private _imageList As ImageList = Nothing

        ' ScrollArrowStyle, Padding, TabsPerRow
        Private _scrollArrowStyle As ScrollArrowStyle = ScrollArrowStyleDefault
        ''' <summary>
        ''' Width and height must both be non-negative. The Padding setter throws
        ''' NotSupportedException otherwise, and ShouldSerializedPadding compares against the (5, 3)
        ''' default.
        ''' </summary>
        Private _padding As Size = PaddingDefault
        ''' <summary>
        ''' Must stay at 1 or more. The TabsPerRow setter throws ArgumentOutOfRangeException for 0
        ''' or below.
        ''' </summary>
        Private _tabsPerRow As Integer = TabsPerRowDefault
        Private _maxTabWidth As Integer = MaxTabWidthDefault

#End Region

        ''' <summary>
        ''' Constructor
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Used to determine rendering and shared object properities
        ''' </summary>
        <DefaultValue(CType(Nothing, String)), Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Overridable Property Appearances() As AppearancesCollection
            Get
                Return Me._appearances
            End Get
            Set(ByVal Value As AppearancesCollection)
                ' Compared by reference. Assigning the same collection again raises no
                ' notification, while a different collection with the same contents still does.
                If Me._appearances Is Value Then
                    Return
                End If

                Me._appearances = Value

                ' Only the collection reference is stored here. Each appearance holder receives it
                ' the next time its property getter or setter runs, not at this point.
                Me.NotifyPropChange(TabPropertyIds.Appearances)

            End Set
        End Property

        ''' <summary>
        ''' Determines whether the tabs are hot tracked
        ''' </summary>
        <LocalizedDescription("LD_TabSettings_P_HotTracking")> _
            <DefaultValue(True), LocalizedCategory("LC_Appearance")> _
        Public Overridable Property HotTracking() As Boolean
            Get
                Return Me._hotTracking
            End Get
            Set(ByVal Value As Boolean)
                ' Each setter in this class returns early on an unchanged value. This keeps Reset
                ' from raising a notification for every setting that is already at its default.
                If Me._hotTracking = Value Then
                    Return
                End If

                Me._hotTracking = Value

                Me.NotifyPropChange(TabPropertyIds.HotTracking)
            End Set
        End Property

        ''' <summary>
        ''' Special appearance applied to the tab display area (area next to the tabs, behind the arrows)
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        <LocalizedCategory("LC_Appearance")> _
        <LocalizedDescription("LD_TabSettings_P_TabAreaAppearance")> _
        Public Property TabAreaAppearance() As AppearanceBase
            Get
                ' The holder is built on first read so that a getter never returns from a missing
                ' holder. Its change event is hooked to the inherited SubObjectPropChangeHandler
                ' at the same moment so later edits to the appearance are reported.
                If Me.tabAreaAppearanceHolder Is Nothing Then
                    Me.tabAreaAppearanceHolder = New AppearanceHolder()
                    AddHandler Me.tabAreaAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                ' Re-assigned on every read so the holder always resolves against the current
                ' Appearances collection, even if that collection was replaced after the holder
                ' was created.
                Me.tabAreaAppearanceHolder.Collection = Me.Appearances
                Return Me.tabAreaAppearanceHolder.Appearance
            End Get
            Set(ByVal Value As AppearanceBase)
                ' Skips the assignment only when a holder exists, already has an appearance, and
                ' that appearance is the same object as Value. A missing or empty holder always
                ' takes the new value, so the first assignment of any appearance raises
                ' TabAreaAppearance.
                If Me.tabAreaAppearanceHolder Is Nothing OrElse _
                    Not Me.tabAreaAppearanceHolder.HasAppearance OrElse _
                    Value IsNot Me.tabAreaAppearanceHolder.Appearance Then

                    ' The same lazy creation as in the getter, because a setter may be the first
                    ' access.
                    If Me.tabAreaAppearanceHolder Is Nothing Then
                        Me.tabAreaAppearanceHolder = New AppearanceHolder()
                        AddHandler Me.tabAreaAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If
                    ' The collection is set before the appearance so the holder knows the current
                    ' Appearances collection at the moment it takes the value.
                    Me.tabAreaAppearanceHolder.Collection = Appearances
                    Me.tabAreaAppearanceHolder.Appearance = Value
                    Me.NotifyPropChange(TabPropertyIds.TabAreaAppearance)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns true if the object has either a non-default settings or a reference to a shared appearance.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Public ReadOnly Property HasTabAreaAppearance() As Boolean
            Get
                ' False both when the holder was never created and when it exists but holds no
                ' appearance. The ShouldSerialize and Reset members rely on this guard before
                ' touching the holder.
                Return (Not Me.tabAreaAppearanceHolder Is Nothing AndAlso _
                        Me.tabAreaAppearanceHolder.HasAppearance)
            End Get
        End Property

        Protected Function ShouldSerializeTabAreaAppearance() As Boolean
            ' Two conditions must both hold: a holder with an appearance exists, and the holder
            ' itself reports something worth writing. Short-circuiting keeps the holder from being
            ' touched when it is Nothing.
            Return Me.HasTabAreaAppearance AndAlso Me.tabAreaAppearanceHolder.ShouldSerialize()
        End Function

        ''' <summary>
        ''' Resets the TabArea appearance to its default settings. 
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub [ResetTabAreaAppearance]()
            ' A reset with no appearance present does nothing and raises no notification.
            ' Otherwise the holder is cleared and listeners are told once.
            If Me.HasTabAreaAppearance Then
                Me.tabAreaAppearanceHolder.Reset()
                Me.NotifyPropChange(TabPropertyIds.TabAreaAppearance)
            End If
        End Sub

        ''' <summary>
        ''' Determines the sizing mode of each tab in the Tab collection
        ''' </summary>
        ''' 
        <DefaultValue(TabSizing.Default)> _
            <LocalizedDescription("LD_TabSettings_P_TabSizing")> _
            <LocalizedCategory("LC_Appearance")> _
            Public Overridable Property TabSizing() As TabSizing
            Get
                Return Me._tabSizing
            End Get
            Set(ByVal Value As TabSizing)
                ' The equality test runs before validation, so assigning the current value returns
                ' without checking it or notifying anyone.
                If Me._tabSizing = Value Then
                    Return
                End If

                ' Enum.IsDefined rejects integer casts that name no member, for example CType(99,
                ' TabSizing). Such a value throws InvalidEnumArgumentException and the stored
                ' field stays unchanged.
                If Not ([Enum].IsDefined(GetType(TabSizing), Value)) Then
                    Throw New InvalidEnumArgumentException("value", CInt(Value), GetType(TabSizing))
                End If

                Me._tabSizing = Value

                Me.NotifyPropChange(TabPropertyIds.TabSizing)
            End Set
        End Property

        ''' <summary>
        ''' ReadOnly Property that returns the Resolved Value for TabSizing
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Public Overridable ReadOnly Property TabSizingResolved() As TabSizing
            Get
                ' Only Default is translated. Any explicit choice, such as Compressed, passes
                ' through untouched, and AutoSelectResolved reads this resolved value rather than
                ' the raw one.
                Dim tempTabSizing As TabSizing = Me.TabSizing
                If tempTabSizing = TabSizing.Default Then
                    tempTabSizing = TabSizing.AutoSize
                End If
                Return tempTabSizing
            End Get
        End Property

        ''' <summary>
        ''' Determines the style of the tabs
        ''' </summary>
        ''' 
        <LocalizedCategory("LC_Appearance")> _
            <LocalizedDescription("LD_TabSettings_P_TabButtonStyle")> _
            <DefaultValue(UIElementButtonStyle.Default)> _
        Public Overridable Property TabButtonStyle() As UIElementButtonStyle
            Get
                Return Me._tabButtonStyle
            End Get
            Set(ByVal Value As UIElementButtonStyle)
                If Me._tabButtonStyle = Value Then
                    Return
                End If

                ' The same IsDefined check as TabSizing. Out-of-range casts throw before the field
                ' changes.
                If Not ([Enum].IsDefined(GetType(UIElementButtonStyle), Value)) Then
                    Throw New InvalidEnumArgumentException("value", CInt(Value), GetType(UIElementButtonStyle))
                End If

                Me._tabButtonStyle = Value

                Me.NotifyPropChange(TabPropertyIds.TabButtonStyle)
            End Set
        End Property

        ''' <summary>
        ''' Sets rendering style of the UltraTabs, to differentiate from buttons and their adjoining CheckBox or RadioButtons
        ''' </summary>
        <DefaultValue(TabStyle.Default), _
        LocalizedDescription("LD_TabSettings_P_TabStyle"), _
        LocalizedCategory("LC_Appearance")> _
        Public Overridable Property TabStyle() As TabStyle
            Get
                Return Me._tabStyle
            End Get
            Set(ByVal Value As TabStyle)
                If Me._tabStyle = Value Then
                    Return
                End If

                If Not ([Enum].IsDefined(GetType(TabStyle), Value)) Then
                    Throw New InvalidEnumArgumentException("value", CInt(Value), GetType(TabStyle))
                End If

                Me._tabStyle = Value

                Me.NotifyPropChange(TabPropertyIds.TabStyle)
            End Set
        End Property

        ''' <summary>
        ''' Returns resolved tabstyle value
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Public Overridable ReadOnly Property TabStyleResolved() As TabStyle
            Get
                ' The stored TabStyle is compared against Default through integer conversion.
                ' Default resolves to VisualStudio, and any other stored style is returned as it
                ' is.
                If CInt(TabStyle) = CInt(TabStyle.Default) Then
                    Return TabStyle.VisualStudio
                End If
                Return Me.TabStyle
            End Get
        End Property

        ''' <summary>
        ''' Controls whether tooltips are shown over each Tab
        ''' </summary>
        <DefaultValue(ShowToolTipsDefault),
        LocalizedCategory("LC_Behavior"),
        LocalizedDescription("LD_TabSettings_P_ShowToolTips")> _
        Public Overridable Property ShowToolTips() As Boolean
            Get
                Return Me._showToolTips
            End Get
            Set(ByVal Value As Boolean)
                ' A plain Boolean, so there is no validation step. The only early exit is an
                ' unchanged value.
                If Me._showToolTips = Value Then
                    Return
                End If
                Me._showToolTips = Value
                Me.NotifyPropChange(TabPropertyIds.ShowToolTips)
            End Set
        End Property

        ''' <summary>
        ''' Returns the cached Default Autoselect behavior value
        ''' </summary>
        <LocalizedCategory("LC_Behavior"), _
            LocalizedDescription("LD_TabSettings_P_AutoSelect"), _
            DefaultValue(DefaultableBoolean.Default)> _
        Public Overridable Property AutoSelect() As DefaultableBoolean
            Get
                Return Me._autoSelect
            End Get
            Set(ByVal Value As DefaultableBoolean)
                ' No enum validation is done here, unlike the TabSizing, TabStyle and TabLocation
                ' setters.
                If Me._autoSelect = Value Then
                    Return
                End If
                Me._autoSelect = Value
                Me.NotifyPropChange(TabPropertyIds.AutoSelect)
            End Set
        End Property

        ''' <summary>
        ''' Returns the resolved AutoSelect value
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Public Overridable ReadOnly Property AutoSelectResolved() As Boolean
            Get
                ' Resolution order matters: an explicit True or False always wins. For example,
                ' AutoSelect False with Compressed sizing gives False, and AutoSelect True with
                ' AutoSize sizing gives True.
                Dim tempAutoSelect As DefaultableBoolean = Me.AutoSelect
                ' Only an unset AutoSelect consults the sizing. With TabSizing left at Default it
                ' resolves to AutoSize, which is not Compressed, so the result stays Default and
                ' becomes False on the next line.
                If tempAutoSelect = DefaultableBoolean.Default AndAlso Me.TabSizingResolved = Infragistics.Win.UltraWinTabs.TabSizing.Compressed Then
                    tempAutoSelect = DefaultableBoolean.True
                End If
                ' Default that was not promoted to True ends up False here, so the resolved value
                ' is True only for explicit True or for Default with Compressed sizing.
                Return (tempAutoSelect = DefaultableBoolean.True)
            End Get
        End Property

        ''' <summary>
        ''' Gets/sets the delay (in miliseconds) before a tab gets selected when hover causes tabs to autoselect
        ''' </summary>
        <DefaultValue(AutoSelectDelayDefault), LocalizedDescription("LD_TabSettings_P_AutoSelectDelay")> _
         <LocalizedCategory("LC_Behavior")> _
         Public Overridable Property AutoSelectDelay() As Integer
            Get
                Return Me._autoSelectDelay
            End Get
            Set(ByVal Value As Integer)
                ' Unchanged values return quietly. Any other integer is stored without a range
                ' check and reported under AutoSelectDelay.
                If Me._autoSelectDelay = Value Then
                    Return
                End If
                Me._autoSelectDelay = Value
                Me.NotifyPropChange(TabPropertyIds.AutoSelectDelay)
            End Set
        End Property

        ''' <summary>
        ''' Applies to the all tabs, works like all other tab settings
        ''' </summary>
        <LocalizedCategory("LC_Appearance"), _
            LocalizedDescription("LD_TabSettings_P_TabAppearance"), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property TabAppearance() As AppearanceBase
            Get
                ' The same lazy-holder pattern as TabAreaAppearance, applied to the appearance
                ' shared by all tabs.
                If Me.tabAppearanceHolder Is Nothing Then
                    Me.tabAppearanceHolder = New AppearanceHolder()
                    AddHandler Me.tabAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                ' Re-assigned on each read so the holder follows a replaced Appearances
                ' collection.
                Me.tabAppearanceHolder.Collection = Me.Appearances
                Return Me.tabAppearanceHolder.Appearance
            End Get
            Set(ByVal Value As AppearanceBase)
                ' Assignment is skipped only when a holder exists, has an appearance, and that
                ' appearance is this same object. Every other case stores the value and raises
                ' TabAppearance.
                If Me.tabAppearanceHolder Is Nothing OrElse _
                    Not Me.tabAppearanceHolder.HasAppearance OrElse _
                    Value IsNot Me.tabAppearanceHolder.Appearance Then

                    If Me.tabAppearanceHolder Is Nothing Then
                        Me.tabAppearanceHolder = New AppearanceHolder()
                        AddHandler Me.tabAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If
                    Me.tabAppearanceHolder.Collection = Me.Appearances
                    Me.tabAppearanceHolder.Appearance = Value
                    Me.NotifyPropChange(TabPropertyIds.TabAppearance)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns true if the object has either a non-default settings or a reference to a shared appearance.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Public ReadOnly Property HasTabAppearance() As Boolean
            Get
                ' False for a never-created holder or an empty one. This is the guard used by the
                ' serialize, reset and change-routing code.
                Return (Not Me.tabAppearanceHolder Is Nothing AndAlso _
                        Me.tabAppearanceHolder.HasAppearance)
            End Get
        End Property

        Protected Function ShouldSerializeTabAppearance() As Boolean
            ' Requires an existing appearance and the holder's own ShouldSerialize. The And-Also
            ' order prevents a call on a Nothing holder.
            Return Me.HasTabAppearance AndAlso Me.tabAppearanceHolder.ShouldSerialize()
        End Function

        ''' <summary>
        ''' Resets the tab appearance to its default settings. 
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub [ResetTabAppearance]()
            ' Clears and notifies only when an appearance exists. Calling it twice raises at most
            ' one notification.
            If Me.HasTabAppearance Then
                Me.tabAppearanceHolder.Reset()
                Me.NotifyPropChange(TabPropertyIds.TabAppearance)
            End If
        End Sub

        ''' <summary>
        ''' Applies to the selected tab
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
        LocalizedDescription("LD_TabSettings_P_SelectedTabAppearance"), _
        LocalizedCategory("LC_Appearance")> _
        Public Property SelectedTabAppearance() As AppearanceBase
            Get
                ' The selected-tab appearance uses the same lazy holder creation and handler
                ' wiring as the other appearances.
                If Me.selectedTabAppearanceHolder Is Nothing Then
                    Me.selectedTabAppearanceHolder = New AppearanceHolder()
                    AddHandler Me.selectedTabAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                ' Refreshing the collection on each read lets the holder follow a replaced
                ' Appearances collection.
                Me.selectedTabAppearanceHolder.Collection = Me.Appearances
                Return Me.selectedTabAppearanceHolder.Appearance
            End Get
            Set(ByVal Value As AppearanceBase)
                ' Skips only when an existing, non-empty holder already holds this exact object.
                ' Otherwise the value is stored and SelectedTabAppearance is raised.
                If Me.selectedTabAppearanceHolder Is Nothing OrElse _
                    Not Me.selectedTabAppearanceHolder.HasAppearance OrElse _
                    Value IsNot Me.selectedTabAppearanceHolder.Appearance Then

                    If Me.selectedTabAppearanceHolder Is Nothing Then
                        Me.selectedTabAppearanceHolder = New AppearanceHolder()
                        AddHandler Me.selectedTabAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If
                    Me.selectedTabAppearanceHolder.Collection = Me.Appearances
                    Me.selectedTabAppearanceHolder.Appearance = Value
                    Me.NotifyPropChange(TabPropertyIds.SelectedTabAppearance)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns true if the object has either a non-default settings or a reference to a shared appearance.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Public ReadOnly Property HasSelectedTabAppearance() As Boolean
            Get
                ' False when the holder is missing or empty, which short-circuits the serialize
                ' and reset paths for the selected-tab appearance.
                Return (Not Me.selectedTabAppearanceHolder Is Nothing AndAlso _
                        Me.selectedTabAppearanceHolder.HasAppearance)
            End Get
        End Property

        Protected Function ShouldSerializeSelectedTabAppearance() As Boolean
            ' Both the presence check and the holder's own ShouldSerialize must pass before the
            ' selected-tab appearance is written.
            Return Me.HasSelectedTabAppearance AndAlso Me.selectedTabAppearanceHolder.ShouldSerialize()
        End Function

        ''' <summary>
        ''' Resets the SelectedTab appearance to its default settings. 
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub [ResetSelectedTabAppearance]()
            ' Nothing happens when no selected-tab appearance exists, so Reset can call this
            ' unconditionally.
            If Me.HasSelectedTabAppearance Then
                Me.selectedTabAppearanceHolder.Reset()
                Me.NotifyPropChange(TabPropertyIds.SelectedTabAppearance)
            End If
        End Sub

        ''' <summary>
        ''' Applies to the hot tracked tab
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
        LocalizedDescription("LD_TabSettings_P_HotTrackTabAppearance"), _
        LocalizedCategory("LC_Appearance")> _
        Public Property HotTrackTabAppearance() As AppearanceBase
            Get
                ' The hot-track appearance is created lazily like the others and wired to the
                ' inherited change handler on first access.
                If Me.hotTrackTabAppearanceHolder Is Nothing Then
                    Me.hotTrackTabAppearanceHolder = New AppearanceHolder()
                    AddHandler Me.hotTrackTabAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                ' Re-assigned on each read so the holder follows a replaced Appearances
                ' collection.
                Me.hotTrackTabAppearanceHolder.Collection = Me.Appearances
                Return Me.hotTrackTabAppearanceHolder.Appearance
            End Get
            Set(ByVal Value As AppearanceBase)
                ' Skips only when an existing, non-empty holder already holds this exact object.
                ' Otherwise the value is stored and HotTrackTabAppearance is raised.
                If Me.hotTrackTabAppearanceHolder Is Nothing OrElse _
                    Not Me.hotTrackTabAppearanceHolder.HasAppearance OrElse _
                    Value IsNot Me.hotTrackTabAppearanceHolder.Appearance Then

                    If Me.hotTrackTabAppearanceHolder Is Nothing Then
                        Me.hotTrackTabAppearanceHolder = New AppearanceHolder()
                        AddHandler Me.hotTrackTabAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If
                    Me.hotTrackTabAppearanceHolder.Collection = Me.Appearances
                    Me.hotTrackTabAppearanceHolder.Appearance = Value
                    Me.NotifyPropChange(TabPropertyIds.HotTrackTabAppearance)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns true if the object has either a non-default settings or a reference to a shared appearance.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Public ReadOnly Property HasHotTrackTabAppearance() As Boolean
            Get
                ' False for a missing or empty holder. OnSubObjectPropChanged also uses this
                ' before comparing root appearances.
                Return (Not Me.hotTrackTabAppearanceHolder Is Nothing AndAlso _
                        Me.hotTrackTabAppearanceHolder.HasAppearance)
            End Get
        End Property

        Protected Function ShouldSerializeHotTrackTabAppearance() As Boolean
            ' The hot-track appearance is written only when present and when its holder reports it
            ' should be.
            Return Me.HasHotTrackTabAppearance AndAlso Me.hotTrackTabAppearanceHolder.ShouldSerialize()
        End Function

        ''' <summary>
        ''' Resets the HotTrackTab appearance to its default settings. 
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub [ResetHotTrackTabAppearance]()
            ' Clears and notifies only if a hot-track appearance exists.
            If Me.HasHotTrackTabAppearance Then
                Me.hotTrackTabAppearanceHolder.Reset()
                Me.NotifyPropChange(TabPropertyIds.HotTrackTabAppearance)
            End If
        End Sub

        ''' <summary>
        ''' Determines the position of the tabs within the Tab control
        ''' </summary>
        ''' 
        <LocalizedCategory("LC_Appearance")> _
            <LocalizedDescription("LD_TabSettings_P_TabLocation")> _
            <DefaultValue(TabLocationDefault)> _
        Public Overridable Property TabLocation() As TabLocation
            Get
                Return Me._tabLocation
            End Get
            Set(ByVal Value As TabLocation)
                If Me._tabLocation = Value Then
                    Return
                End If

                ' Undefined TabLocation values throw here. CaptionOrientationResolved and
                ' IsVerticalTab therefore only ever see defined locations from this setter.
                If Not ([Enum].IsDefined(GetType(TabLocation), Value)) Then
                    Throw New InvalidEnumArgumentException("value", CInt(Value), GetType(TabLocation))
                End If

                Me._tabLocation = Value

                Me.NotifyPropChange(TabPropertyIds.TabLocation)
            End Set
        End Property

        ''' <summary>
        ''' Shows/hides CloseButtons on all tabs
        ''' </summary>
        <DefaultValue(ShowCloseButtonDefault) _
            , LocalizedDescription("LD_TabSettings_P_ShowCloseButton") _
            , LocalizedCategory("LC_Appearance")> _
        Public Overridable Property ShowCloseButton() As Boolean
            Get
                Return Me._showCloseButton
            End Get
            Set(ByVal Value As Boolean)
                If Me._showCloseButton = Value Then
                    Return
                End If

                Me._showCloseButton = Value

                Me.NotifyPropChange(TabPropertyIds.ShowCloseButton)
            End Set
        End Property

        ''' <summary>
        ''' Controls which scroll buttons are visible
        ''' </summary>
        <LocalizedCategory("LC_Appearance") _
            , DefaultValue(ScrollButtonsDefault) _
            , LocalizedDescription("LD_TabSettings_P_ScrollButtons")> _
        Public Overridable Property ScrollButtons() As TabScrollButtons
            Get
                Return Me._scrollButtons
            End Get
            Set(ByVal Value As TabScrollButtons)
                If Me._scrollButtons = Value Then
                    Return
                End If

                ' Same validation pattern: an undefined TabScrollButtons value throws and leaves
                ' the field unchanged.
                If Not (System.Enum.IsDefined(GetType(TabScrollButtons), Value)) Then
                    Throw New InvalidEnumArgumentException("value", CInt(Value), GetType(TabScrollButtons))
                End If

                Me._scrollButtons = Value

                Me.NotifyPropChange(TabPropertyIds.ScrollButtons)
            End Set
        End Property

        ''' <summary>
        ''' Controls whether separators are displayed between Tab buttons in non-Aero Windows themes.
        ''' </summary>
        <LocalizedDescription("LD_TabSettings_P_ShowButtonSeparators"), LocalizedCategory("LC_Appearance") _
        , DefaultValue(ShowButtonSeparatorsDefault)> _
        Public Overridable Property ShowButtonSeparators() As Boolean
            Get
                Return Me._showButtonSeparators
            End Get
            Set(ByVal Value As Boolean)
                ' Boolean flag with an unchanged-value early exit and no other checks.
                If Me._showButtonSeparators = Value Then
                    Return
                End If

                Me._showButtonSeparators = Value
                Me.NotifyPropChange(TabPropertyIds.ShowButtonSeparators)
            End Set
        End Property

        ''' <summary>
        ''' Determines the spacing between tabs
        ''' </summary>
        <LocalizedCategory("LC_Appearance") _
                    , LocalizedDescription("LD_TabSettings_P_InterTabSpacing")> _
        Public Overridable Property InterTabSpacing() As DefaultableInteger
            Get
                Return Me._interTabSpacing
            End Get
            Set(ByVal Value As DefaultableInteger)
                ' Compared with the "=" operator of DefaultableInteger. An equal value, including
                ' Default assigned while already Default, raises no notification.
                If Me._interTabSpacing = Value Then
                    Return
                End If

                Me._interTabSpacing = Value

                Me.NotifyPropChange(TabPropertyIds.InterTabSpacing)
            End Set
        End Property

        Protected Overridable Function ShouldSerializedInterTabSpacing() As Boolean
            ' Serialized only when a concrete value has been set. ResetInterTabSpacing sets
            ' Default, which makes this return False.
            Return Not Me._interTabSpacing.IsDefault
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub [ResetInterTabSpacing]()
            ' Goes through the property setter, so a notification is raised only if the spacing
            ' was not already Default.
            Me.InterTabSpacing = DefaultableInteger.Default
        End Sub

        ''' <summary>
        ''' Allows a tab width to be set
        ''' </summary>
        <DefaultValue(TabWidthDefault) _
            , LocalizedDescription("LD_TabSettings_P_TabWidth") _
            , LocalizedCategory("LC_Appearance")> _
        Public Overridable Property TabWidth() As Integer
            Get
                Return Me._tabWidth
            End Get
            Set(ByVal Value As Integer)
                ' Checked before the range test, so assigning the current width again is always
                ' silent.
                If Me._tabWidth = Value Then
                    Return
                End If

                ' Minus one (TabWidthDefault) is the smallest accepted width. Any value below it
                ' throws ArgumentOutOfRangeException, while 0 and positive widths are stored.
                If Value < -1 Then
                    Throw New ArgumentOutOfRangeException(SR.GetString("LE_ArgumentOutOfRangeException_161"))
                End If

                Me._tabWidth = Value
                Me.NotifyPropChange(TabPropertyIds.TabWidth)

            End Set
        End Property

        ''' <summary>
        ''' Determines how the text (strings in the tab caption string) is rotated in all tabs
        ''' </summary>
        <LocalizedDescription("LD_TabSettings_P_CaptionOrientation") _
            , LocalizedCategory("LC_Appearance") _
            , DefaultValue(CaptionOrientation.Default)> _
        Public Overridable Property CaptionOrientation() As CaptionOrientation
            Get
                Return Me._captionOrientation
            End Get
            Set(ByVal Value As CaptionOrientation)
                If Me._captionOrientation = Value Then
                    Return
                End If

                ' Undefined orientation values throw InvalidEnumArgumentException before the field
                ' changes.
                If Not (System.Enum.IsDefined(GetType(CaptionOrientation), Value)) Then
                    Throw New InvalidEnumArgumentException("value", CInt(Value), GetType(CaptionOrientation))
                End If

                Me._captionOrientation = Value
                Me.NotifyPropChange(TabPropertyIds.CaptionOrientation)
            End Set
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Public ReadOnly Property CaptionOrientationResolved() As CaptionOrientation
            Get
                ' Worked example: DefaultPlus90 with TabLocation Left. The DefaultPlus90 branch
                ' then picks Horizontal for Left, so left-side tabs show their text unrotated.
                Dim coVal As CaptionOrientation = Me.CaptionOrientation
                ' The four Horizontal values are absolute and returned unchanged. The Default
                ' family is relative to TabLocation, adding 0, 90, 180 or 270 degrees to each
                ' location's base orientation.
                Select Case coVal
                    Case Infragistics.Win.UltraWinTabs.CaptionOrientation.Horizontal, _
                            Infragistics.Win.UltraWinTabs.CaptionOrientation.HorizontalPlus90, _
                            Infragistics.Win.UltraWinTabs.CaptionOrientation.HorizontalPlus180, _
                            Infragistics.Win.UltraWinTabs.CaptionOrientation.HorizontalPlus270
                        Return Me.CaptionOrientation
                    ' Base orientation per location: Top and Bottom give Horizontal, Left gives
                    ' HorizontalPlus270 and Right gives HorizontalPlus90. The Default-plus
                    ' branches below are these bases turned by a further 90, 180 or 270 degrees.
                    Case Infragistics.Win.UltraWinTabs.CaptionOrientation.Default

                        ' Starts as Horizontal, so a TabLocation not matched by the inner Select
                        ' also resolves to Horizontal.
                        Dim retVal As CaptionOrientation = CaptionOrientation.Horizontal
                        Select Case Me.TabLocation
                            Case Infragistics.Win.UltraWinTabs.TabLocation.Top
                                retVal = CaptionOrientation.Horizontal
                            Case Infragistics.Win.UltraWinTabs.TabLocation.Bottom
                                retVal = CaptionOrientation.Horizontal
                            Case Infragistics.Win.UltraWinTabs.TabLocation.Left
                                retVal = CaptionOrientation.HorizontalPlus270
                            Case Infragistics.Win.UltraWinTabs.TabLocation.Right
                                retVal = CaptionOrientation.HorizontalPlus90
                        End Select
                        Return retVal

                    ' Each base orientation is turned a further 90 degrees, wrapping past 270.
                    ' Left goes from Plus270 to Horizontal, and Right goes from Plus90 to Plus180.
                    Case Infragistics.Win.UltraWinTabs.CaptionOrientation.DefaultPlus90
                        ' if the TabSettings.TabPosition == Top,
                        ' CaptionOrientation.Default --> CaptionOrientation.Horizontal, and
                        ' CaptionOrientation.DefaultPlus90 --> CaptionOrientation.HorizontalPlus90
                        ' 

                        Dim retVal As CaptionOrientation = CaptionOrientation.Horizontal
                        Select Case Me.TabLocation
                            ' if the TabPositio == Top,
                            ' CaptionOrientation.DefaultPlus90 --> CaptionOrientation.HorizontalPlus90

                            Case Infragistics.Win.UltraWinTabs.TabLocation.Top
                                retVal = CaptionOrientation.HorizontalPlus90
                                ' if the TabPositio == Bottom,
                                ' CaptionOrientation.DefaultPlus90 --> CaptionOrientation.HorizontalPlus90
                            Case Infragistics.Win.UltraWinTabs.TabLocation.Bottom
                                retVal = CaptionOrientation.HorizontalPlus90
                                ' if the TabPositio == Left,
                                ' CaptionOrientation.DefaultPlus90 --> CaptionOrientation.Horizontal
                            Case Infragistics.Win.UltraWinTabs.TabLocation.Left
                                retVal = CaptionOrientation.Horizontal
                                ' if the TabPositio == Right,
                                ' CaptionOrientation.DefaultPlus90 --> CaptionOrientation.HorizontalPlus180
                            Case Infragistics.Win.UltraWinTabs.TabLocation.Right
                                retVal = CaptionOrientation.HorizontalPlus180
                        End Select
                        Return retVal

                    ' Each base orientation is turned 180 degrees. Top and Bottom go to Plus180,
                    ' Left goes from Plus270 to Plus90, and Right goes from Plus90 to Plus270.
                    Case Infragistics.Win.UltraWinTabs.CaptionOrientation.DefaultPlus180
                        ' if the TabSettings.TabPosition == Top,
                        ' CaptionOrientation.DefaultPlus180 --> CaptionOrientation.HorizontalPlus180, and
                        ' CaptionOrientation.DefaultPlus90 --> CaptionOrientation.HorizontalPlus90
                        ' 

                        Dim retVal As CaptionOrientation = CaptionOrientation.Horizontal
                        Select Case Me.TabLocation
                            ' if the TabPositio == Top,
                            ' CaptionOrientation.DefaultPlus180 --> CaptionOrientation.HorizontalPlus180
                            Case Infragistics.Win.UltraWinTabs.TabLocation.Top
                                retVal = CaptionOrientation.HorizontalPlus180
                                ' if the TabPositio == Bottom,
                                ' CaptionOrientation.DefaultPlus180 --> CaptionOrientation.HorizontalPlus180
                            Case Infragistics.Win.UltraWinTabs.TabLocation.Bottom
                                retVal = CaptionOrientation.HorizontalPlus180
                                ' if the TabPositio == Left,
                                ' CaptionOrientation.DefaultPlus180 --> CaptionOrientation.HorizontalPlus90
                            Case Infragistics.Win.UltraWinTabs.TabLocation.Left
                                retVal = CaptionOrientation.HorizontalPlus90
                                ' if the TabPositio == Right,
                                ' CaptionOrientation.DefaultPlus180 --> CaptionOrientation.HorizontalPlus270
                            Case Infragistics.Win.UltraWinTabs.TabLocation.Right
                                retVal = CaptionOrientation.HorizontalPlus270
                        End Select
                        Return retVal

                    ' Each base orientation is turned 270 degrees. Left goes from Plus270 to
                    ' Plus180, and Right goes from Plus90 to Horizontal after wrapping.
                    Case Infragistics.Win.UltraWinTabs.CaptionOrientation.DefaultPlus270
                        ' if the TabSettings.TabPosition == Top,
                        ' CaptionOrientation.DefaultPlus270 --> CaptionOrientation.HorizontalPlus270, and
                        ' CaptionOrientation.DefaultPlus90 --> CaptionOrientation.HorizontalPlus90
                        ' 

                        Dim retVal As CaptionOrientation = CaptionOrientation.Horizontal
                        Select Case Me.TabLocation
                            ' if the TabPositio == Top,
                            ' CaptionOrientation.DefaultPlus270 --> CaptionOrientation.HorizontalPlus270
                            Case Infragistics.Win.UltraWinTabs.TabLocation.Top
                                retVal = CaptionOrientation.HorizontalPlus270
                                ' if the TabPositio == Bottom,
                                ' CaptionOrientation.DefaultPlus270 --> CaptionOrientation.HorizontalPlus270
                            Case Infragistics.Win.UltraWinTabs.TabLocation.Bottom
                                retVal = CaptionOrientation.HorizontalPlus270
                                ' if the TabPositio == Left,
                                ' CaptionOrientation.DefaultPlus270 --> CaptionOrientation.HorizontalPlus180
                            Case Infragistics.Win.UltraWinTabs.TabLocation.Left
                                retVal = CaptionOrientation.HorizontalPlus180
                                ' if the TabPositio == Right,
                                ' CaptionOrientation.DefaultPlus270 --> CaptionOrientation.Horizontal
                            Case Infragistics.Win.UltraWinTabs.TabLocation.Right
                                retVal = CaptionOrientation.Horizontal
                        End Select
                        Return retVal
                End Select

                ' Reached only for an orientation outside every Case above, and gives Horizontal.
                Return CaptionOrientation.Horizontal
            End Get
        End Property

        <Browsable(False), EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public ReadOnly Property IsVerticalTab() As Boolean
            Get
                ' Depends on the location alone and ignores caption orientation. Tabs on Left or
                ' Right are vertical, Top and Bottom are not.
                Select Case Me.TabLocation
                    Case Infragistics.Win.UltraWinTabs.TabLocation.Left, _
                            Infragistics.Win.UltraWinTabs.TabLocation.Right
                        Return True
                End Select
                Return False
            End Get
        End Property

        <Browsable(False), EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public ReadOnly Property IsVerticalCaption() As Boolean
            Get
                ' Works on the resolved orientation, so Default with Left tabs resolves to
                ' HorizontalPlus270 and reports True. DefaultPlus90 with Left tabs resolves to
                ' Horizontal and reports False.
                Select Case CaptionOrientationResolved
                    Case Infragistics.Win.UltraWinTabs.CaptionOrientation.HorizontalPlus90, _
                            Infragistics.Win.UltraWinTabs.CaptionOrientation.HorizontalPlus270
                        Return True
                End Select
                Return False
            End Get
        End Property

        <Browsable(False), EditorBrowsable(EditorBrowsableState.Advanced)> _
        Protected Friend ReadOnly Property IsRotatedCaption() As Boolean
            Get
                ' True for the 180 and 270 turns. Example: DefaultPlus180 with Top tabs resolves
                ' to HorizontalPlus180, which is rotated but not vertical, so IsVerticalCaption is
                ' False while this is True.
                Select Case CaptionOrientationResolved
                    Case Infragistics.Win.UltraWinTabs.CaptionOrientation.HorizontalPlus180, _
                            Infragistics.Win.UltraWinTabs.CaptionOrientation.HorizontalPlus270
                        Return True
                End Select
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Determines the style of the tabs
        ''' </summary>
        <LocalizedDescription("LD_TabSettings_P_ButtonStyle"), _
            DefaultValue(UIElementButtonStyle.Default), _
            LocalizedCategory("LC_Appearance")> _
        Public Overridable Property ButtonStyle() As UIElementButtonStyle
            Get
                Return Me._buttonStyle
            End Get
            Set(ByVal value As UIElementButtonStyle)
                If Me._buttonStyle = value Then
                    Return
                End If

                ' The same validation as TabButtonStyle, but for a separate field and a separate
                ' ButtonStyle notification id.
                If Not ([Enum].IsDefined(GetType(UIElementButtonStyle), value)) Then
                    Throw New InvalidEnumArgumentException("value", CInt(value), GetType(UIElementButtonStyle))
                End If

                Me._buttonStyle = value

                Me.NotifyPropChange(TabPropertyIds.ButtonStyle)
            End Set
        End Property

        ''' <summary>
        ''' Determines the height of the tab
        ''' </summary>
        <DefaultValue(TabHeightDefault) _
            , LocalizedDescription("LD_TabSettings_P_TabHeight") _
            , LocalizedCategory("LC_Appearance")> _
        Public Overridable Property TabHeight() As Integer
            Get
                Return Me._tabHeight
            End Get
            Set(ByVal Value As Integer)
                If Me._tabHeight = Value Then
                    Return
                End If

                ' Minus one (TabHeightDefault) is the lowest accepted height. Anything below
                ' throws ArgumentOutOfRangeException.
                If Value < -1 Then
                    Throw New ArgumentOutOfRangeException(SR.GetString("LE_ArgumentOutOfRangeException_161"))
                End If

                Me._tabHeight = Value
                Me.NotifyPropChange(TabPropertyIds.TabHeight)
            End Set
        End Property

        Friend ReadOnly Property IsTabHeightSet() As Boolean
            Get
                ' Compares the public property against the -1 marker, so an explicit height of 0
                ' still counts as set.
                Return Me.TabHeight <> -1
            End Get
        End Property

        ''' <summary>
        ''' Controls whether image scaled up or down in tabs
        ''' </summary>
        <LocalizedDescription("LD_TabSettings_P_ScaleImages") _
            , DefaultValue(ScaleImageDefault) _
            , LocalizedCategory("LC_Appearance")> _
        Public Overridable Property ScaleImages() As ScaleImage
            Get
                Return Me.scaleImage
            End Get
            Set(ByVal Value As ScaleImage)
                If Me.scaleImage = Value Then
                    Return
                End If

                ' Undefined ScaleImage values throw before the field changes.
                If Not ([Enum].IsDefined(GetType(ScaleImage), Value)) Then
                    Throw New InvalidEnumArgumentException("value", CInt(Value), GetType(ScaleImage))
                End If

                Me.scaleImage = Value
                Me.NotifyPropChange(TabPropertyIds.ScaleImages)
            End Set
        End Property

        ''' <summary>
        ''' The Size property specifies an image size to be used when scaling tab images
        ''' </summary>
        ''' <remarks>
        ''' <para>When set, images will be scaled to the fixed size.</para>
        ''' </remarks>
        <LocalizedCategory("LC_Appearance") _
            , LocalizedDescription("LD_TabSettings_P_ImageSize")> _
        Public Overridable Property ImageSize() As Size
            Get
                Return Me._imageSize
            End Get
            Set(ByVal Value As Size)
                ' Size equality compares width and height, so assigning (16, 16) while the size is
                ' already (16, 16) is silent.
                If Me._imageSize = Value Then
                    Return
                End If

                ' Zero is allowed in either dimension and negatives are not. For example (0, 16)
                ' is stored, while (-1, 16) throws NotSupportedException.
                If Value.Width < 0 OrElse Value.Height < 0 Then
                    Throw New NotSupportedException(SR.GetString("LE_NotSupportedException_162"))
                End If

                Me._imageSize = Value
                Me.NotifyPropChange(TabPropertyIds.ImageSize)
            End Set
        End Property

        Protected Overridable Function ShouldSerializedImageSize() As Boolean
            ' Serialized only when the size differs from (16, 16). ResetImageSize restores that
            ' value through the setter.
            Return Me.ImageSize <> ImageSizeDefault
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub [ResetImageSize]()
            ' Routed through the setter so the unchanged-value check and the ImageSize
            ' notification both apply.
            Me.ImageSize = ImageSizeDefault
        End Sub

        ''' <summary>
        ''' Determines how Tab caption text is displayed
        ''' </summary>
        <LocalizedDescription("LD_TabSettings_P_HotkeyPrefix") _
            , DefaultValue(HotKeyPrefixDefault) _
            , LocalizedCategory("LC_Appearance")> _
        Public Overridable Property HotkeyPrefix() As System.Drawing.Text.HotkeyPrefix
            Get
                Return Me._hotkeyPrefix
            End Get
            Set(ByVal Value As System.Drawing.Text.HotkeyPrefix)
                If Me._hotkeyPrefix = Value Then
                    Return
                End If

                ' Enum.IsDefined validates against the System.Drawing.Text.HotkeyPrefix members,
                ' so undefined casts throw.
                If Not ([Enum].IsDefined(GetType(System.Drawing.Text.HotkeyPrefix), Value)) Then
                    Throw New InvalidEnumArgumentException("value", CInt(Value), GetType(System.Drawing.Text.HotkeyPrefix))
                End If

                Me._hotkeyPrefix = Value
                Me.NotifyPropChange(TabPropertyIds.HotkeyPrefix)
            End Set
        End Property

        ''' <summary>
        ''' Links the tab control to the images rendered in the tabs
        ''' </summary>
        <DefaultValue(CType(Nothing, String)) _
           , LocalizedDescription("LD_TabSettings_P_ImageList") _
           , LocalizedCategory("LC_Appearance")> _
        Public Overridable Property ImageList() As ImageList
            Get
                Return Me._imageList
            End Get
            Set(ByVal Value As ImageList)
                ' Reference comparison: only a different ImageList instance, or Nothing replacing
                ' one, is stored and reported.
                If Me._imageList Is Value Then
                    Return
                End If

                Me._imageList = Value

                Me.NotifyPropChange(TabPropertyIds.ImageList)
            End Set
        End Property

        <LocalizedDescription("LD_TabSettings_P_ScrollArrowStyle") _
             , LocalizedCategory("LC_Appearance") _
             , DefaultValue(ScrollArrowStyleDefault)> _
        Public Overridable Property ScrollArrowStyle() As ScrollArrowStyle
            Get
                Return Me._scrollArrowStyle
            End Get
            Set(ByVal Value As ScrollArrowStyle)
                If Me._scrollArrowStyle = Value Then
                    Return
                End If

                ' Undefined arrow-style values throw InvalidEnumArgumentException and leave the
                ' current style in place.
                If Not (System.Enum.IsDefined(GetType(ScrollArrowStyle), Value)) Then
                    Throw New InvalidEnumArgumentException("value", CInt(Value), GetType(ScrollArrowStyle))
                End If

                Me._scrollArrowStyle = Value
                Me.NotifyPropChange(TabPropertyIds.ScrollArrowStyle)
            End Set
        End Property

        <LocalizedDescription("LD_TabSettings_P_Padding") _
                , LocalizedCategory("LC_Appearance")> _
             Public Overridable Property Padding() As Size
            Get
                Return Me._padding
            End Get
            Set(ByVal Value As Size)
                If Me._padding = Value Then
                    Return
                End If

                ' Same rule as ImageSize: negative width or height throws NotSupportedException,
                ' while zero is accepted.
                If Value.Width < 0 OrElse Value.Height < 0 Then
                    Throw New NotSupportedException(SR.GetString("LE_NotSupportedException_163"))
                End If

                Me._padding = Value
                Me.NotifyPropChange(TabPropertyIds.Padding)
            End Set
        End Property

        Protected Overridable Function ShouldSerializedPadding() As Boolean
            ' Padding is written only when it differs from the (5, 3) default.
            Return Me.Padding <> PaddingDefault
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetPadding()
            ' Uses the setter, so a notification is raised only when the padding actually changes.
            Me.Padding = PaddingDefault
        End Sub

        <LocalizedDescription("LD_TabSettings_P_TabsPerRow") _
                , LocalizedCategory("LC_Appearance") _
                , DefaultValue(TabsPerRowDefault)> _
                    Public Overridable Property TabsPerRow() As Integer
            Get
                Return Me._tabsPerRow
            End Get
            Set(ByVal Value As Integer)
                ' Unchanged values return before validation, so reassigning the current count
                ' never throws.
                If Me._tabsPerRow = Value Then
                    Return
                End If

                ' At least one tab per row is required. 0 or any negative count throws.
                If Value < 1 Then
                    Throw New ArgumentOutOfRangeException(SR.GetString("LE_ArgumentOutOfRangeException_164"))
                End If

                Me._tabsPerRow = Value
                Me.NotifyPropChange(TabPropertyIds.TabsPerRow)
            End Set
        End Property

        <LocalizedDescription("LD_TabSettings_P_MaxTabWidth") _
        , LocalizedCategory("LC_Appearance") _
        , DefaultValue(MaxTabWidthDefault)> _
        Public Overridable Property MaxTabWidth() As Integer
            Get
                Return Me._maxTabWidth
            End Get
            Set(ByVal value As Integer)
                ' Equal values exit before the lower-bound check.
                If Me._maxTabWidth = value Then
                    Return
                End If

                ' MaxTabWidthDefault is both the starting value and the minimum. Zero is accepted,
                ' and -1 throws with the actual value attached to the exception.
                If value < MaxTabWidthDefault Then
                    Throw New ArgumentOutOfRangeException("value", value, String.Format("MaxTabWidth must be at least {0}", MaxTabWidthDefault))
                End If

                Me._maxTabWidth = value
                Me.NotifyPropChange(TabPropertyIds.MaxTabWidth)
            End Set
        End Property

        ''' <summary>
        ''' The ElseIf chain checks the holders in a fixed order (tab area, hot track, selected tab,
        ''' tab) and re-raises the change under the first one whose root appearance is the source.
        ''' Each Has check comes first so a missing holder is never dereferenced.
        ''' </summary>
        Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As PropChangeInfo)
            If Me.HasTabAreaAppearance AndAlso _
                propChange.Source Is Me.tabAreaAppearanceHolder.RootAppearance Then

                ' The original change is passed along with the id, so listeners see which
                ' appearance property was affected and also the underlying change.
                Me.NotifyPropChange(TabPropertyIds.TabAreaAppearance, propChange)
            ElseIf Me.HasHotTrackTabAppearance AndAlso _
                propChange.Source Is Me.hotTrackTabAppearanceHolder.RootAppearance Then

                Me.NotifyPropChange(TabPropertyIds.HotTrackTabAppearance, propChange)
            ElseIf Me.HasSelectedTabAppearance AndAlso _
                propChange.Source Is Me.selectedTabAppearanceHolder.RootAppearance Then

                Me.NotifyPropChange(TabPropertyIds.SelectedTabAppearance, propChange)
            ElseIf Me.HasTabAppearance AndAlso _
                propChange.Source Is Me.tabAppearanceHolder.RootAppearance Then

                Me.NotifyPropChange(TabPropertyIds.TabAppearance, propChange)
            End If

            ' Runs for every change, including ones that matched no appearance holder, so
            ' base-class handling is never skipped.
            MyBase.OnSubObjectPropChanged(propChange)
        End Sub

        ''' <summary>
        ''' Resets the tab settings to its default settings. 
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Overridable Sub [Reset]()
            ' Each assignment goes through its property setter. Values already at their defaults
            ' stay silent, and every changed value raises its own notification, so one Reset can
            ' produce many notifications.
            Me.HotTracking = True
            ' The four appearance resets clear only holders that hold something. The holders
            ' themselves remain and the Appearances collection is left as it is.
            Me.ResetHotTrackTabAppearance()
            Me.ResetImageSize()
            Me.ResetInterTabSpacing()
            Me.ResetPadding()
            Me.ResetSelectedTabAppearance()
            Me.ResetTabAppearance()
            Me.ResetTabAreaAppearance()
            ' ResetTag is inherited. It returns the tag to its default together with the other
            ' settings.
            Me.ResetTag()

            ' Enum defaults are assigned through the validating setters. They are all defined
            ' members, so none of these assignments can throw.
            Me.TabSizing = TabSizing.Default
            Me.TabButtonStyle = UIElementButtonStyle.Default
            Me.TabStyle = TabStyle.Default

            Me.AutoSelect = DefaultableBoolean.Default
            Me.AutoSelectDelay = AutoSelectDelayDefault
            Me.ShowToolTips = True

            ' The literals True, False, TabLocation.Top and TabScrollButtons.Automatic match their
            ' Default constants. A constant changed above must be updated here as well.
            Me.TabLocation = TabLocation.Top
            Me.ShowCloseButton = False
            Me.ShowButtonSeparators = True
            Me.ScrollButtons = TabScrollButtons.Automatic
            Me.TabWidth = TabWidthDefault
            Me.CaptionOrientation = CaptionOrientation.Default
            Me.ButtonStyle = UIElementButtonStyle.Default
            Me.HotkeyPrefix = HotKeyPrefixDefault
            Me.ImageList = Nothing
            Me.ScrollArrowStyle = ScrollArrowStyleDefault
            Me.TabsPerRow = TabsPerRowDefault
            Me.TabHeight = TabHeightDefault
            Me.ScaleImages = ScaleImageDefault
            ' MaxTabWidth is reset last. Its setter accepts MaxTabWidthDefault because the
            ' lower-bound test is "less than", not "less than or equal".
            Me.MaxTabWidth = MaxTabWidthDefault
        End Sub

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Overridable Function ShouldSerialize() As Boolean

            ' Returns True as soon as one setting differs from its default, checked through the
            ' same values Reset restores. For example, only TabLocation set to Left makes the
            ' first eleven tests False and the TabLocation test True, and OrElse skips the rest.
            Return Me.HotTracking = False OrElse
            Me.ShouldSerializeTabAreaAppearance() OrElse
            Me.TabSizing <> TabSizing.Default OrElse
            Me.TabButtonStyle <> UIElementButtonStyle.Default OrElse
            Me.TabStyle <> TabStyle.Default OrElse
            Me.ShowToolTips = False OrElse
            Me.AutoSelect <> DefaultableBoolean.Default OrElse
            Me.AutoSelectDelay <> AutoSelectDelayDefault OrElse
            Me.ShouldSerializeTabAppearance() OrElse
            Me.ShouldSerializeSelectedTabAppearance() OrElse
            Me.ShouldSerializeHotTrackTabAppearance() OrElse
            Me.TabLocation <> TabLocation.Top OrElse
            Me.ShowCloseButton = True OrElse
            Me.ScrollButtons <> TabScrollButtons.Automatic OrElse
            Me.ShowButtonSeparators = False OrElse
            Me.ShouldSerializedInterTabSpacing() OrElse
            Me.TabWidth <> TabWidthDefault OrElse
            Me.CaptionOrientation <> CaptionOrientation.Default OrElse
            Me.ButtonStyle <> UIElementButtonStyle.Default OrElse
            Me.TabHeight <> TabHeightDefault OrElse
            Me.ScaleImages <> ScaleImageDefault OrElse
            Me.ShouldSerializedImageSize() OrElse
            Me.HotkeyPrefix <> HotKeyPrefixDefault OrElse
            Me.ImageList IsNot Nothing OrElse
            Me.ScrollArrowStyle <> ScrollArrowStyleDefault OrElse
            Me.ShouldSerializedPadding() OrElse
            Me.TabsPerRow <> 3 OrElse
            Me.MaxTabWidth <> MaxTabWidthDefault

        End Function

    End Class
#End Region

End Namespace
