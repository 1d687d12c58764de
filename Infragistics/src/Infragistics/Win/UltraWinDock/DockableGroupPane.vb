#Region " Imports "

Imports System.ComponentModel
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.Runtime.Serialization
Imports Infragistics.Shared
Imports Infragistics.Shared.Serialization
Imports Infragistics.Win.UltraWinTabs

#End Region ' Imports

Namespace Infragistics.Win.UltraWinDock

    ''' <summary>
    ''' A class implements <see cref="DockablePaneBase"/> containing other panes
    ''' </summary>
    ''' <remarks>
    ''' <see cref="Panes"/> stores panes inside this group. The style of this group is defined in <see cref="ChildPaneStyle"/> property
    ''' </remarks>
    <Serializable()> Partial Public Class DockableGroupPane
        Inherits DockablePaneBase
        Implements ISerializable, IDeserializationCallback


#Region " Private constants "

        ''' <summary>
        ''' This must agree with the initial value of _childPaneStyle, the DefaultValue attribute
        ''' and the check in GetObjectData, all of which use HorizontalSplit.
        ''' </summary>
        Friend Const ChildPaneStyleDefault As ChildPaneStyle = ChildPaneStyle.HorizontalSplit
        Private Const SelectedTabIndexDefault As Integer = 0

#End Region '        Private constants

#Region " Private variables "

        Private _panes As DockablePanesCollection = Nothing
        Private _defaultPaneSettings As PaneSettings = Nothing
        Private _groupSettings As GroupSettings = Nothing
        Private _groupSettingsResolved As GroupSettingsResolved = Nothing
        Private _childPaneStyle As ChildPaneStyle = ChildPaneStyle.HorizontalSplit
        Private _selectedTabIndex As Integer = 0
        Private _tabInfo As GroupTabManager = Nothing

        Private tabComparer As TabPaneComparer = Nothing

#End Region ' Private variables

#Region "De/Serialization Support Constructors"

#Region "New(Guid..."

        ''' <summary>
        ''' Creates a new <see cref="DockableGroupPane"/> instance.
        ''' </summary>
        ''' <param name="internalId">Internal unique identifier.</param>
        ''' <param name="floatingParentId">The unique id that will be used for the floating parent of the newly created DockableGroupPane instance</param>
        ''' <param name="floatingIndex">Index into the floating parent's <see cref="DockablePanesCollection"/> collection where the newly created DockableGroupPane instance will be inserted</param>
        ''' <param name="dockedParentId">The unique id that will be used for the docked parent of the newly created DockableGroupPane instance</param>
        ''' <param name="dockedIndex">Index into the docked parent's <see cref="DockablePanesCollection"/> collection where the newly created DockableGroupPane instance will be inserted</param>
        Public Sub New(ByVal internalId As Guid, ByVal floatingParentId As Guid, ByVal floatingIndex As Integer, ByVal dockedParentId As Guid, ByVal dockedIndex As Integer)
            MyBase.New(internalId, floatingParentId, floatingIndex, dockedParentId, dockedIndex)

        End Sub

#End Region ' New(Guid...

#Region "New()..."

        ''' <summary>
        ''' Creates a new <see cref="DockableGroupPane"/> instance.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

#End Region ' New()...

#Region "New(System.String key)..."

        ''' <summary>
        ''' Creates a new <see cref="DockableGroupPane"/> instance.
        ''' </summary>
        ''' <param name="key">The string used as the <see cref="DockablePaneBase.Key"/></param>
        Public Sub New(ByVal key As System.String)
            MyBase.New(key)
        End Sub

#End Region ' New(System.String key)...

#Region "New(System.String key...)..."

        ''' <summary>
        ''' Creates a new <see cref="DockableGroupPane"/> instance.
        ''' </summary>
        ''' <param name="key">The string used as the <see cref="DockablePaneBase.Key"/></param>
        ''' <param name="text">The string used as the <see cref="DockablePaneBase.Text"/></param>
        Public Sub New(ByVal key As System.String, ByVal text As System.String)
            MyBase.New(key, text)
        End Sub

#End Region ' New(System.String key...)...

#Region "New(SerializationInfo info, StreamingContext context)"

        ''' <summary>
        ''' Initializes a new instance of the <see cref="DockableGroupPane"/> class and loads property values from the specified SerializationInfo.
        ''' </summary>
        ''' <param name="info">An instance of System.Runtime.Serialization.SerializationInfo containing all the object Data to be loaded.</param>
        ''' <param name="context">An instance of System.Runtime.Serialization.StreamingContext indicating the source of the serialization Data (ignored).</param>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)

            ' Entries not listed here are ignored, and a missing entry leaves the field at its
            ' default. No change handlers are attached here. OnDeserializationCallback does that
            ' once the object graph is complete.
            For Each entry As SerializationEntry In info

                Select Case entry.Name
                    Case "Panes"
                        Me._panes = CType(Utils.DeserializeProperty(entry, GetType(DockablePanesCollection), Me._panes), DockablePanesCollection)
                    Case "DefaultPaneSettings"
                        Me._defaultPaneSettings = CType(Utils.DeserializeProperty(entry, GetType(PaneSettings), Me._defaultPaneSettings), PaneSettings)
                    Case "GroupSettings"
                        Me._groupSettings = CType(Utils.DeserializeProperty(entry, GetType(GroupSettings), Me._groupSettings), GroupSettings)
                    Case "ChildPaneStyle"
                        Me._childPaneStyle = DirectCast(Utils.DeserializeProperty(entry, GetType(ChildPaneStyle), Me._childPaneStyle), ChildPaneStyle)
                    Case "SelectedTabIndex"
                        Me._selectedTabIndex = DirectCast(Utils.DeserializeProperty(entry, GetType(Integer), Me._selectedTabIndex), Integer)
                End Select
            Next

        End Sub

#End Region ' New(SerializationInfo info, StreamingContext context)

#End Region ' De/Serialization Support Constructors

#Region "Properties"

#Region "           -- FirstVisiblePane --"

        ''' <summary>
        ''' Gets the first visible <see cref="DockablePaneBase"/> in this <see cref="DockableGroupPane"/>
        ''' </summary>
        ''' <remarks>
        ''' <b>Note:</b> This method does not indicate whether the child panes are visible in the <see cref="UltraDockManager"/> (i.e., ActiveAutoHidePane or non-active MDI child). The visible panes are determined only by their <see cref="DockablePaneBase.Closed"/> property. Also note that invisible panes don't show up in the <see cref="ChildPaneStyle.TabGroup"/>
        ''' </remarks>
        <Browsable(False)> Public ReadOnly Property FirstVisiblePane() As DockablePaneBase
            Get
                For Each pane As DockablePaneBase In Me.Panes
                    If pane.IsVisible Then Return pane
                Next

                Return Nothing
            End Get
        End Property

#End Region ' FirstVisiblePane

#Region "           -- LastVisiblePane --"

        ''' <summary>
        ''' Gets the last visible <see cref="DockablePaneBase"/> in this <see cref="DockableGroupPane"/>.
        ''' </summary>
        ''' <remarks>
        ''' <b>Note:</b> This method does not indicate whether the child panes are visible in the <see cref="UltraDockManager"/> (i.e., ActiveAutoHidePane or non-active MDI child). The visible panes are determined only by their <see cref="DockablePaneBase.Closed"/> property. Also note that invisible panes don't show up in the <see cref="ChildPaneStyle.TabGroup"/>
        ''' </remarks>
        <Browsable(False)> Public ReadOnly Property LastVisiblePane() As DockablePaneBase
            Get
                For index As Integer = Me.Panes.Count - 1 To 0 Step -1
                    Dim pane As DockablePaneBase = Me.Panes(index)
                    If pane.IsVisible Then Return pane
                Next

                Return Nothing
            End Get
        End Property

#End Region ' LastVisiblePane

#Region "           -- Panes --"

        ''' <summary>
        ''' Gets the collection of panes contained in this group.
        ''' </summary>
        ''' <remarks>
        ''' 	<para class="body">
        '''   Use the Add method of this collection to add a new child pane. No need to use ctor to create a new instance directly.
        ''' </para>
        ''' </remarks>
        <LocalizedCategory("LC_Collection"), LocalizedDescription("LD_DockableGroupPane_P_Panes"), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property Panes() As DockablePanesCollection
            Get
                ' Created on first access, so merely reading Panes or FirstVisiblePane allocates a
                ' collection. HasChildPanes and ShouldSerializePanes check the field to avoid
                ' that.
                If Me._panes Is Nothing Then
                    Me._panes = New DockablePanesCollection(Me)
                    ' With no manager yet, the collection is initialised later by InitControl.
                    If Not Manager Is Nothing Then
                        Me._panes.InitControl(Manager, Me)
                    End If

                    ' The handler is attached once, when the collection is created. A collection
                    ' restored by deserialization gets it in OnDeserializationCallback instead.
                    AddHandler Me._panes.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                Return Me._panes
            End Get
        End Property

        ''' <summary>
        ''' This checks the field, so calling it never creates the Panes collection.
        ''' </summary>
        Public Function HasChildPanes() As Boolean
            Return Me._panes IsNot Nothing AndAlso Me._panes.Count > 0
        End Function

        Protected Function ShouldSerializePanes() As Boolean
            Return Me._panes IsNot Nothing AndAlso Me._panes.Count > 0
        End Function

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Sub ResetPanes()
            ' If the collection was never created there is nothing to clear, and none is created.
            If Not Me._panes Is Nothing Then Me._panes.Clear()
        End Sub

#End Region ' Panes

#Region "           -- DefaultPaneSettings --"

        ''' <summary>
        ''' Gets the <see cref="PaneSettings"/> used to style all panes contained in this group.
        ''' </summary>
        <LocalizedDescription("LD_DockableGroupPane_P_DefaultPaneSettings"), LocalizedCategory("LC_Appearance"), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property DefaultPaneSettings() As PaneSettings
            Get
                ' Like Panes, this is created on demand and gets the manager now if one exists,
                ' otherwise in InitControl.
                If Me._defaultPaneSettings Is Nothing Then
                    Me._defaultPaneSettings = New PaneSettings
                    If Not Me.Manager Is Nothing Then Me._defaultPaneSettings.InitControl(Me.Manager)

                    AddHandler Me._defaultPaneSettings.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                Return Me._defaultPaneSettings
            End Get
        End Property

        ''' <summary>
        ''' Checks to see if the DefaultPaneSettings property should be serialized.
        ''' </summary>
        ''' <returns>True, if DefaultPaneSettings has been set.</returns>
        ''' <seealso cref="DefaultPaneSettings"/>
        ''' <seealso cref="ResetDefaultPaneSettings"/>
        <EditorBrowsable(EditorBrowsableState.Never), Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property HasDefaultPaneSettings() As Boolean
            Get
                Return Not Me._defaultPaneSettings Is Nothing
            End Get
        End Property

        ''' <summary>
        ''' Checks to see if the <see cref="DefaultPaneSettings"/> property should be serialized.
        ''' </summary>
        ''' <returns>True, if <see cref="DefaultPaneSettings"/> has been set.</returns>
        ''' <seealso cref="DefaultPaneSettings"/>
        ''' <seealso cref="ResetDefaultPaneSettings"/>
        Protected Function ShouldSerializeDefaultPaneSettings() As Boolean
            ' This is serialized only when the settings object exists and holds a non-default
            ' value. Merely reading the property creates an object but adds nothing to the
            ' serialized data.
            Return Me.HasDefaultPaneSettings AndAlso Me._defaultPaneSettings.ShouldSerialize
        End Function

        ''' <summary>
        ''' Resets the <see cref="DefaultPaneSettings"/> property to its default value.
        ''' </summary>
        ''' <seealso cref="DefaultPaneSettings"/>
        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Sub ResetDefaultPaneSettings()
            If Me.HasDefaultPaneSettings Then Me._defaultPaneSettings.Reset()
        End Sub


#End Region ' DefaultPaneSettings

#Region "           -- GroupSettings --"

        ''' <summary>
        ''' Gets the default settings for this group
        ''' </summary>
        <LocalizedDescription("LD_DockableGroupPane_P_GroupSettings"), LocalizedCategory("LC_Appearance"), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property GroupSettings() As GroupSettings
            Get
                If Me._groupSettings Is Nothing Then
                    Me._groupSettings = New GroupSettings
                    If Not Me.Manager Is Nothing Then Me._groupSettings.InitControl(Me.Manager)

                    AddHandler Me._groupSettings.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                Return Me._groupSettings
            End Get
        End Property

        ''' <summary>
        ''' Checks to see if the <see cref="GroupSettings"/> property should be serialized.
        ''' </summary>
        ''' <returns>True, if <see cref="GroupSettings"/> has been set.</returns>
        ''' <seealso cref="GroupSettings"/>
        ''' <seealso cref="ResetGroupSettings"/>
        <EditorBrowsable(EditorBrowsableState.Never), Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property HasGroupSettings() As Boolean
            Get
                Return Not Me._groupSettings Is Nothing
            End Get
        End Property

        ''' <summary>
        ''' Checks to see if the <see cref="GroupSettings"/> property should be serialized.
        ''' </summary>
        ''' <returns>True, if <see cref="GroupSettings"/> has been set.</returns>
        ''' <seealso cref="GroupSettings"/>
        ''' <seealso cref="ResetGroupSettings"/>
        Protected Function ShouldSerializeGroupSettings() As Boolean
            Return Me.HasGroupSettings AndAlso Me._groupSettings.ShouldSerialize
        End Function

        ''' <summary>
        ''' Resets the <see cref="GroupSettings"/> property to its default value.
        ''' </summary>
        ''' <seealso cref="GroupSettings"/>
        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Sub ResetGroupSettings()
            If Me.HasGroupSettings Then Me._groupSettings.Reset()
        End Sub


#End Region ' GroupSettings

#Region "           -- GroupSettingsResolved --"

        ''' <summary>
        ''' Returns a wrapper for the resolved property values.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property GroupSettingsResolved() As GroupSettingsResolved
            Get
                If Me._groupSettingsResolved Is Nothing Then
                    Me._groupSettingsResolved = New GroupSettingsResolved(Me)
                End If

                Return Me._groupSettingsResolved
            End Get
        End Property

#End Region ' GroupSettingsResolved

#Region "           -- ChildPaneStyle --"

        ''' <summary>
        ''' Gets or sets the <see cref="ChildPaneStyle"/> of this group.
        ''' </summary>
        ''' <remarks>
        ''' 	<para class="body">
        '''   The ChildPaneStyle determines how the child panes are laid out. 
        '''   <ul>
        '''     <li> For <see cref="ChildPaneStyle.HorizontalSplit"/> ChildPaneStyle, the childrend are split horizontally.</li>
        '''     <li> For <see cref="ChildPaneStyle.TabGroup"/> ChildPaneStyle, the childrend are grouped as tab items.</li>
        '''   </ul>
        ''' </para>
        ''' </remarks>
        <DefaultValue(ChildPaneStyle.HorizontalSplit), LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_DockableGroupPane_P_ChildPaneStyle")> _
        Public Property ChildPaneStyle() As ChildPaneStyle
            Get
                Return Me._childPaneStyle
            End Get
            Set(ByVal Value As ChildPaneStyle)
                ' The equality check comes before validation, so assigning the current value never
                ' throws.
                If Me._childPaneStyle = Value Then Return

                ' Values outside the enum are rejected before they can reach the layout code,
                ' whose Select Case statements only handle the defined styles.
                If Not [Enum].IsDefined(GetType(ChildPaneStyle), Value) Then
                    Throw New InvalidEnumArgumentException("value", CInt(Value), GetType(ChildPaneStyle))
                End If

                Me._childPaneStyle = Value

                ' Layout changes with the style, so sizes are recomputed before the change
                ' notification goes out.
                Me.SyncPaneSize()
                Me.PropertyChanged(PropertyIds.ChildPaneStyle)
            End Set
        End Property

#End Region ' ChildPaneStyle

#Region "           -- IsVisible -- "

        ''' <summary>
        ''' Gets a value indicating whether this pane is visible.
        ''' </summary>
        ''' <remarks>
        ''' <para class="body">
        ''' The visibility of the group is determined by this <see cref="DockablePaneBase.Closed"/> property and <see cref="Manager"/> property.
        ''' This group is visible if it has a non-null manager and any of its direct child panes is visible.
        ''' </para>
        ''' </remarks>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Overrides ReadOnly Property IsVisible() As Boolean
            Get
                ' A group with no manager, or with no visible child, is never visible. Visibility
                ' is checked recursively through nested groups.
                If Me.Closed Then Return False
                If Me.Manager Is Nothing Then Return False

                For Each pane As DockablePaneBase In Me.Panes
                    If pane.IsVisible Then Return True
                Next

                Return False
            End Get
        End Property

#End Region ' IsVisible

#Region " -- IsActive -- "

        ''' <summary>
        ''' Determines if this <see cref="DockablePaneBase"/> is the current active pane
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">A <see cref="DockableGroupPane"/> can only be active when one of its non-closed child panes is active</p>
        ''' </remarks>
        <Browsable(False)> _
        Public Overrides ReadOnly Property IsActive() As Boolean
            Get
                ' Checking the field avoids creating an empty collection just to answer false.
                If Me._panes Is Nothing Then Return False

                For Each pane As DockablePaneBase In Me.Panes
                    ' An active unpinned MDI child does not make the group active. Every other
                    ' active child does.
                    If pane.IsActive Then
                        Dim paneAsControlPane As DockableControlPane = TryCast(pane, DockableControlPane)

                        '// Check to see if the pane is a DockableControlPane and if so, if it
                        '// is pinned or it is not an mdi child.
                        If paneAsControlPane Is Nothing OrElse paneAsControlPane.Pinned OrElse Not paneAsControlPane.IsMdiChild Then
                            Return True
                        End If

                    End If
                Next

                Return False
            End Get
        End Property

#End Region ' IsActive

#Region " -- ActualMinimumSize -- "

        ''' <summary>
        ''' Gets the minumim size for this pane after all the automatic calculation has been applied
        ''' </summary>
        Protected Friend Overrides ReadOnly Property ActualMinimumSize() As Size
            Get
                ' With no visible children the group's own minimum is the only constraint.
                Dim visibleChildCount As Integer = Me.Panes.GetVisibleCount
                Dim baseSize As Size = MyBase.ActualMinimumSize
                If 0 = visibleChildCount Then Return baseSize
                Dim childrenSize As Size = Size.Empty

                Dim myChildPaneStyle As ChildPaneStyle = Me.ChildPaneStyle

                Dim childMinSize As Size
                For Each pane As DockablePaneBase In Me.Panes

                    If pane.IsVisible Then
                        childMinSize = pane.ActualMinimumSize
                        ' A child with an empty minimum imposes none and is skipped.
                        If Not childMinSize.IsEmpty Then
                            Select Case myChildPaneStyle
                                ' HorizontalSplit stacks children, so minimum heights add and the
                                ' width is the widest child minimum. Example: minima 100x50 and
                                ' 80x70 give 100x120. VerticalSplit swaps the axes.
                                Case ChildPaneStyle.HorizontalSplit
                                    childrenSize.Height += childMinSize.Height
                                    If childrenSize.Width < childMinSize.Width Then childrenSize.Width = childMinSize.Width
                                Case ChildPaneStyle.VerticalSplit
                                    childrenSize.Width += childMinSize.Width
                                    If childrenSize.Height < childMinSize.Height Then childrenSize.Height = childMinSize.Height
                                Case ChildPaneStyle.TabGroup, ChildPaneStyle.SlidingGroup
                                    '// Only the selected item's minimum and maximum sizes should matter
                                    If childrenSize.Width < childMinSize.Width Then childrenSize.Width = childMinSize.Width
                                    If childrenSize.Height < childMinSize.Height Then childrenSize.Height = childMinSize.Height

                            End Select
                        End If
                    End If
                Next pane

                ' If either size is empty the other is returned whole. Otherwise each axis takes
                ' the larger value, so neither the group's own minimum nor the children's is
                ' violated.
                If childrenSize.IsEmpty Then
                    Return baseSize

                ElseIf baseSize.IsEmpty Then
                    Return childrenSize
                Else
                    '//use the greater of the two
                    If baseSize.Width < childrenSize.Width Then baseSize.Width = childrenSize.Width
                    If baseSize.Height < childrenSize.Height Then baseSize.Height = childrenSize.Height
                End If

                Return baseSize
            End Get
        End Property

#End Region ' ActualMinimumSize 

#Region " -- ActualMaximumSize -- "

        ''' <summary>
        ''' Gets the maximum size for this pane after all the automatic calculations and constraints has been applied
        ''' </summary>
        Protected Friend Overrides ReadOnly Property ActualMaximumSize() As Size
            Get
                Dim visibleChildCount As Integer = Me.Panes.GetVisibleCount
                Dim baseSize As Size = MyBase.ActualMaximumSize
                If 0 = visibleChildCount Then Return baseSize
                ' In this method a size component of 0 means "unlimited". disableHorz and
                ' disableVert record that an axis has no limit at all, which is different from an
                ' axis that has not been seen yet.
                Dim disableHorz As Boolean = False
                Dim disableVert As Boolean = False
                Dim childrenSize As Size = Size.Empty

                Dim myChildPaneStyle As ChildPaneStyle = Me.ChildPaneStyle

                Dim childMaxSize As Size
                For Each pane As DockablePaneBase In Me.Panes

                    If pane.IsVisible Then
                        childMaxSize = pane.ActualMaximumSize
                        Select Case myChildPaneStyle
                            Case ChildPaneStyle.HorizontalSplit
                                ' In a HorizontalSplit the children stack vertically and their
                                ' heights add. One child with no maximum therefore leaves the
                                ' group's height unlimited.
                                If childMaxSize.IsEmpty Then
                                    disableVert = True
                                Else
                                    ' Heights add up and the width takes the smallest child limit.
                                    ' A running value of 0 counts as not yet set, so the first
                                    ' limit replaces it. Example: child maxima 200x100 and 150x80
                                    ' give 150x180.
                                    childrenSize.Height += childMaxSize.Height
                                    If childrenSize.Width > childMaxSize.Width OrElse childrenSize.Width = 0 Then
                                        childrenSize.Width = childMaxSize.Width
                                    End If
                                End If
                            Case ChildPaneStyle.VerticalSplit
                                If childMaxSize.IsEmpty Then
                                    disableHorz = True
                                Else
                                    childrenSize.Width += childMaxSize.Width
                                    If childrenSize.Height > childMaxSize.Height OrElse childrenSize.Height = 0 Then
                                        childrenSize.Height = childMaxSize.Height
                                    End If
                                End If
                            ' A tab or sliding group shows one child at full size, so the group
                            ' can be no larger than the tightest limit of any visible child on
                            ' each axis.
                            Case ChildPaneStyle.TabGroup, ChildPaneStyle.SlidingGroup
                                'Only selected tab bounds can contribute to groups max bound
                                If childrenSize.Width > childMaxSize.Width OrElse childrenSize.Width = 0 Then
                                    childrenSize.Width = childMaxSize.Width
                                End If
                                If childrenSize.Height > childMaxSize.Height OrElse childrenSize.Height = 0 Then
                                    childrenSize.Height = childMaxSize.Height
                                End If
                        End Select
                    End If
                Next pane

                'Adjust children size to accoutn for group's min size.
                Dim minSize As Size = Me.ActualMinimumSize
                If Not baseSize.IsEmpty Then
                    If baseSize.Width < minSize.Width Then baseSize.Width = minSize.Width
                    If baseSize.Height < minSize.Height Then baseSize.Height = minSize.Height
                End If

                ' An axis that no child limited stays at 0 here and is marked unlimited.
                If 0 = childrenSize.Width Then disableHorz = True
                If 0 = childrenSize.Height Then disableVert = True
                If Not childrenSize.IsEmpty Then
                    If childrenSize.Width < minSize.Width Then childrenSize.Width = minSize.Width
                    If childrenSize.Height < minSize.Height Then childrenSize.Height = minSize.Height
                End If

                'adjust based on visibility of children
                'If this is a HSplit group and all its children are BLimited or blockLimited the Y set max = 0
                'If this is VSplit group and all its children are RLimited or BLimited then set Max X = 0
                If disableVert Then childrenSize.Height = 0
                If disableHorz Then childrenSize.Width = 0

                ' An empty size means unlimited on both axes, so the other size is used unchanged.
                If baseSize.IsEmpty Then
                    Return childrenSize
                ElseIf childrenSize.IsEmpty Then
                    Return baseSize
                Else
                    '//use the lesser of the two
                    If baseSize.Width > childrenSize.Width AndAlso Not disableHorz Then baseSize.Width = childrenSize.Width
                    If baseSize.Height > childrenSize.Height AndAlso Not disableVert Then baseSize.Height = childrenSize.Height
                End If

                Return baseSize
            End Get
        End Property

#End Region ' ActualMaximumSize

#Region "           -- SelectTab, SelectTabPane --"

        ''' <summary>
        ''' Gets or sets the selected tab index
        ''' </summary>
        ''' <remarks>
        ''' <para class="body">
        ''' <see cref="SelectedTabIndex"/> is meaningless for <see cref="ChildPaneStyle.HorizontalSplit"/> or <see cref="ChildPaneStyle.VerticalSplit"/> 
        ''' ChildPaneStyle.
        ''' </para>
        ''' </remarks>
        <DefaultValue(SelectedTabIndexDefault), Browsable(False)> _
        Public Property SelectedTabIndex() As Integer
            Get
                Return Me._selectedTabIndex
            End Get
            Set(ByVal Value As Integer)
                ' The value is stored without a range check. Out-of-range and hidden selections
                ' are resolved lazily by SelectedTabPane.
                If Value = Me._selectedTabIndex Then Return

                Me._selectedTabIndex = Value

                '// Optimization. Don't launch the auto hide window atm until the manager is
                '// set on the pane.
                If Me.Manager Is Nothing Then Return

                '// Bug 1297
                Dim selectedPane As DockablePaneBase = Me.SelectedTabPane
                Me.TabInfo.SelectedTabItem = selectedPane
                Me.TabInfo.Dirty(True, False, True)

                ' Only tab and sliding groups lay out by the selected child, so only they need a
                ' resize and a child element refresh.
                Select Case Me.ChildPaneStyle

                    Case ChildPaneStyle.TabGroup, ChildPaneStyle.SlidingGroup
                        Me.SyncPaneSize()

                        Dim elem As UIElement = Me.Element
                        If Not elem Is Nothing Then elem.DirtyChildElements()
                End Select

            End Set
        End Property

        ''' <summary>
        ''' get or set the selected <see cref="DockablePaneBase"/>, only meaningful for <see cref="ChildPaneStyle.TabGroup"/>
        ''' </summary>
        ''' <remarks>
        ''' <para class="body">        
        ''' <see cref="SelectedTabPane"/> is meaningless for <see cref="ChildPaneStyle.HorizontalSplit"/> or <see cref="ChildPaneStyle.VerticalSplit"/> 
        ''' ChildPaneStyle.
        ''' </para>
        ''' </remarks>
        Friend Property SelectedTabPane() As DockablePaneBase
            Get
                ' This getter has side effects. It may rewrite _selectedTabIndex and move the tab
                ' manager's selection to the pane it returns.
                If Me._panes Is Nothing OrElse Me._panes.Count = 0 Then Return Nothing

                ' A negative index is not changed and is resolved to the first visible pane on
                ' every read. Reset relies on this when it stores -1.
                If Me._selectedTabIndex < 0 Then Return Me.FirstVisiblePane

                ' An index beyond the end is clamped to the last pane and written back.
                If Me._selectedTabIndex >= Me._panes.Count Then
                    Me._selectedTabIndex = Me._panes.Count - 1
                End If

                Dim pane As DockablePaneBase = Me.Panes(_selectedTabIndex)

                '//if not visible , get next visible pane
                If Not pane.IsVisible Then
                    Dim npane As DockablePaneBase
                    npane = Me.GetNextVisiblePane(pane)
                    If Not npane Is Nothing Then pane = npane _
                    Else pane = Me.GetPreviousVisiblePane(pane)
                End If

                If Not pane Is Nothing Then
                    ' The index is rewritten to the pane actually chosen, so later reads are
                    ' stable.
                    Me._selectedTabIndex = Me.Panes.IndexOf(pane)
                    ' Any exception from syncing the tab manager is discarded, so the getter still
                    ' returns the resolved pane.
                    Try
                        If pane.Tab IsNot Me.TabInfo.SelectedTabItem Then
                            Me.TabInfo.SelectedTabItem = pane.Tab
                            Me.TabInfo.Dirty(True, False, True)
                        End If
                    Catch
                    End Try
                End If

                Return pane

            End Get
            Set(ByVal Value As DockablePaneBase)
                ' A pane not in Panes gives an index of -1, which the getter resolves to the first
                ' visible pane.
                Me.SelectedTabIndex = Me.Panes.IndexOf(Value)
            End Set
        End Property


#End Region ' SelectTab, SelectTabPane

#Region "           -- ContainingControl --"

        ''' <summary>
        ''' get the containing group pane, override to get next parent's containing Control
        ''' </summary>
        Protected Friend Overrides ReadOnly Property ContainingControl() As DockControlBase
            Get
                ' A group has no control of its own and asks up through its parents. A group with
                ' no parent returns Nothing.
                Dim parentPane As DockableGroupPane = Me.Parent
                If Not parentPane Is Nothing Then Return parentPane.ContainingControl
                Return Nothing
            End Get
        End Property

#End Region ' ContainingControl

#Region "           -- MaximizedChild --"

        ''' <summary>
        ''' Gets the maximized child pane or return <b>null</b> if none
        ''' </summary>
        Friend ReadOnly Property MaximizedChild() As DockablePaneBase
            Get
                ' A visible, non-minimized, maximized child wins immediately. Minimized children
                ' are only counted.
                Dim minimized As Integer = 0
                Dim visibleChildren As Integer = 0

                For Each child As DockablePaneBase In Me.Panes

                    If child.IsVisible Then
                        visibleChildren += 1
                        If child.Minimized Then
                            minimized += 1
                        ElseIf child.Maximized Then
                            Return child
                        End If
                    End If
                Next
                ' When every visible child is minimized (including when none are visible, since 0
                ' = 0), some pane must still be treated as maximized. The first child flagged
                ' Maximized is taken even if hidden, and otherwise the first visible pane, which
                ' may be Nothing.
                If minimized = visibleChildren Then
                    For Each child As DockablePaneBase In Me.Panes

                        If child.Maximized Then
                            Return child
                        End If
                    Next
                    Return Me.FirstVisiblePane

                End If

                Return Nothing
            End Get
        End Property

#End Region ' MaximizedChild

#Region "           -- HasMaximizedChild --"

        ''' <summary>
        ''' checks to see if there is a maximized child pane
        ''' </summary>
        Friend ReadOnly Property HasMaximizedChild() As Boolean
            Get
                Return Not Me.MaximizedChild Is Nothing
            End Get
        End Property

#End Region ' HasMaximizedChild

#Region " -- TabInfo -- "

        ''' <summary>
        ''' Gets the tab manager for this pane
        ''' </summary>
        Friend ReadOnly Property TabInfo() As GroupTabManager
            Get
                If Me._tabInfo Is Nothing Then Me._tabInfo = New GroupTabManager(Me)
                Return Me._tabInfo
            End Get
        End Property

#End Region ' TabInfo

#Region " -- HasChildControlPane -- "

        ''' <summary>
        ''' Determines if the <see cref="DockableGroupPane"/> has any <see cref="DockableControlPane"/>s as direct children.
        ''' </summary>
        Friend Function HasChildControlPane(ByVal recursive As Boolean) As Boolean
            ' Without recursion only direct children count. With it, any control pane anywhere
            ' below is found.
            For Each child As DockablePaneBase In Me.Panes

                If TypeOf child Is DockableControlPane Then
                    Return True
                End If

                ' If recuriving, then check the children groups as well.
                If recursive AndAlso _
                    TypeOf child Is DockableGroupPane AndAlso _
                    CType(child, DockableGroupPane).HasChildControlPane(recursive) Then
                    Return True
                End If
            Next

            Return False
        End Function

#End Region ' HasChildControlPane

#Region " -- HasVisibleChildControlPane -- "

        Friend ReadOnly Property HasVisibleChildControlPane() As Boolean
            Get
                For Each child As DockablePaneBase In Me.Panes

                    ' Visibility is checked on control panes only. A nested group is searched even
                    ' if it is itself hidden.
                    If TypeOf child Is DockableControlPane AndAlso child.IsVisible Then
                        Return True
                    End If

                    If TypeOf child Is DockableGroupPane AndAlso CType(child, DockableGroupPane).HasVisibleChildControlPane Then
                        Return True
                    End If
                Next

                Return False
            End Get
        End Property

#End Region ' HasVisibleChildControlPane

#Region " -- HasControlPaneWithFloatingParent -- "

        Friend ReadOnly Property HasControlPaneWithFloatingParent() As Boolean
            Get
                For Each child As DockablePaneBase In Me.Panes

                    If TypeOf child Is DockableControlPane Then
                        ' These four checks search the whole subtree for a control pane with or
                        ' without a floating or docked parent link, so callers can tell whether
                        ' every control pane has a parent for both states.
                        If Not child.ParentFloating Is Nothing Then Return True
                    End If

                    If TypeOf child Is DockableGroupPane AndAlso CType(child, DockableGroupPane).HasControlPaneWithFloatingParent Then
                        Return True
                    End If

                Next

                Return False
            End Get
        End Property

#End Region ' HasControlPaneWithFloatingParent

#Region " -- HasControlPaneWithDockedParent -- "

        Friend ReadOnly Property HasControlPaneWithDockedParent() As Boolean
            Get
                For Each child As DockablePaneBase In Me.Panes

                    If TypeOf child Is DockableControlPane Then
                        If Not child.ParentDocked Is Nothing Then Return True
                    End If

                    If TypeOf child Is DockableGroupPane AndAlso CType(child, DockableGroupPane).HasControlPaneWithDockedParent Then
                        Return True
                    End If
                Next

                Return False
            End Get
        End Property

#End Region ' HasControlPaneWithDockedParent

#Region " -- HasControlPaneWithoutFloatingParent -- "

        Friend ReadOnly Property HasControlPaneWithoutFloatingParent() As Boolean
            Get
                For Each child As DockablePaneBase In Me.Panes

                    If TypeOf child Is DockableControlPane Then
                        If child.ParentFloating Is Nothing Then Return True
                    End If

                    If TypeOf child Is DockableGroupPane AndAlso CType(child, DockableGroupPane).HasControlPaneWithoutFloatingParent Then
                        Return True
                    End If
                Next

                Return False
            End Get
        End Property

#End Region ' HasControlPaneWithoutFloatingParent

#Region " -- HasControlPaneWithoutDockedParent -- "

        Friend ReadOnly Property HasControlPaneWithoutDockedParent() As Boolean
            Get
                For Each child As DockablePaneBase In Me.Panes

                    If TypeOf child Is DockableControlPane Then
                        If child.ParentDocked Is Nothing Then Return True
                    End If

                    If TypeOf child Is DockableGroupPane AndAlso CType(child, DockableGroupPane).HasControlPaneWithoutDockedParent Then
                        Return True
                    End If
                Next

                Return False
            End Get
        End Property

#End Region ' HasControlPaneWithoutDockedParent

#Region " -- TabItemComparer -- "

        ''' <summary>
        ''' Returns a comparer for sorting the tab items based on the panes' <see cref="DockablePaneBase.TabOrder"/>
        ''' </summary>
        Friend ReadOnly Property TabItemComparer() As TabPaneComparer
            Get
                If Me.tabComparer Is Nothing Then
                    Me.tabComparer = New TabPaneComparer()
                End If

                Return Me.tabComparer
            End Get
        End Property

#End Region ' TabItemComparer

#End Region ' Properties

#Region "Base Class Overrides"

#Region "GetObjectData"

        ''' <summary>
        ''' Populates a System.Runtime.Serialization.SerializationInfo with the Data needed to serialize the target object.
        ''' </summary>
        ''' <param name="info">The System.Runtime.Serialization.SerializationInfo to populate with Data.</param>
        ''' <param name="context">The destination (see System.Runtime.Serialization.StreamingContext) for this serialization (ignored).</param>
        Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, _
                    ByVal context As StreamingContext)

            MyBase.GetObjectData(info, context)

            If Me.ShouldSerializePanes Then
                Utils.SerializeProperty(info, "Panes", Me._panes)
            End If

            If Me.ShouldSerializeDefaultPaneSettings Then
                Utils.SerializeProperty(info, "DefaultPaneSettings", Me._defaultPaneSettings)
            End If

            If Me.ShouldSerializeGroupSettings Then
                Utils.SerializeProperty(info, "GroupSettings", Me._groupSettings)
            End If

            ' HorizontalSplit is the default, so it is left out. The deserialization constructor
            ' keeps that default when the entry is missing.
            If Me.ChildPaneStyle <> ChildPaneStyle.HorizontalSplit Then
                Utils.SerializeProperty(info, "ChildPaneStyle", Me._childPaneStyle)
            End If

            ' SelectedTabIndex is always written, and written as the raw field, possibly -1 or out
            ' of range. Reading it back is corrected by SelectedTabPane.
            Utils.SerializeProperty(info, "SelectedTabIndex", Me.SelectedTabIndex)

        End Sub

#End Region ' GetObjectData

#Region "Reset"

        ''' <summary>
        ''' Resets this pane to the default property values
        ''' </summary>
        ''' <remarks>
        ''' <para class="body">
        '''   This method clears the <see cref="Panes"/>, resets the <see cref="DefaultPaneSettings"/> and <see cref="GroupSettings"/>,
        '''   and restores the <see cref="ChildPaneStyle"/> and <see cref="SelectedTabIndex"/>.
        ''' </para>	
        ''' </remarks>
        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Overrides Sub Reset()
            MyBase.Reset()

            ' The children are cleared and the settings reset before the style changes, so the
            ' resize triggered by the ChildPaneStyle setter runs on the cleared group.
            Me.ResetPanes()
            Me.ResetDefaultPaneSettings()
            Me.ResetGroupSettings()

            Me.ChildPaneStyle = ChildPaneStyle.HorizontalSplit

            ' -1 makes SelectedTabPane fall back to the first visible pane.
            Me.SelectedTabIndex = -1
        End Sub

#End Region ' Reset

#Region "Close"

        ''' <summary>
        ''' Closes this pane.
        ''' </summary>
        ''' <param name="closeChildPanes">determines if close child panes</param>
        ''' <seealso cref="DockablePaneBase.Close"/>
        Public Overrides Sub Close(ByVal closeChildPanes As Boolean)
            'close child panes before closing self
            ' to ensure events trigger.
            If closeChildPanes Then
                ' Children are closed before the group so that their close events fire while the
                ' group is still open.
                For Each paneChild As DockablePaneBase In Me.Panes
                    'Don't close panes that are unpinned or are visible
                    'as an MDI child.
                    If Not paneChild.IsUnpinned AndAlso Not paneChild.IsVisibleInMdiChild Then
                        paneChild.Close(closeChildPanes)
                    End If
                Next
            End If
            MyBase.Close(closeChildPanes)
        End Sub

#End Region ' Close

#End Region ' Base Class Overrides

#Region "Methods"

#Region "           -- GetNextVisiblePane --"

        ''' <summary>
        ''' Gets the next visible <see cref="DockablePaneBase"/> of the <paramref name="pane"/> or logical first visible <see cref="DockablePaneBase"/> if <paramref name="pane"/> is <b>null</b>
        ''' </summary>
        ''' <param name="pane">a previous visible <see cref="DockablePaneBase"/></param>
        Public Function GetNextVisiblePane(ByVal pane As DockablePaneBase) As DockablePaneBase
            ' Nothing means "start from the beginning". A pane not in this group also gives
            ' Nothing, the same as reaching the end.
            If pane Is Nothing Then Return Me.FirstVisiblePane

            Dim paneIndex As Integer = Me.Panes.IndexOf(pane)

            If paneIndex < 0 Then Return Nothing

            For i As Integer = paneIndex + 1 To Me.Panes.Count - 1
                Dim child As DockablePaneBase = Me.Panes(i)
                If child.IsVisible Then Return child
            Next

            'reach here if no visible child, return null
            Return Nothing
        End Function

#End Region ' GetNextVisiblePane

#Region "           -- GetPreviousVisiblePane --"

        ''' <summary>
        ''' Gets the previous visible <see cref="DockablePaneBase"/> of the <paramref name="pane"/> or logical last visible <see cref="DockablePaneBase"/> if <paramref name="pane"/> is <b>null</b>
        ''' </summary>
        ''' <param name="pane">a next visible <see cref="DockablePaneBase"/></param>
        Public Function GetPreviousVisiblePane(ByVal pane As DockablePaneBase) As DockablePaneBase
            ' Nothing means "start from the end". A pane not in this group gives Nothing.
            If pane Is Nothing Then Return Me.LastVisiblePane

            Dim paneIndex As Integer = Me.Panes.IndexOf(pane)

            If paneIndex < 0 Then Return Nothing

            For i As Integer = paneIndex - 1 To 0 Step -1
                Dim child As DockablePaneBase = Me.Panes(i)
                If child.IsVisible Then Return child
            Next

            'reach here if no visible child, return null
            Return Nothing
        End Function

#End Region ' GetPreviousVisiblePane

#Region "           -- Pin --"

        ''' <summary>
        ''' Pins this pane to the <see cref="Manager"/>
        ''' </summary>
        ''' <seealso cref="Unpin"/>
        Public Overrides Sub Pin()
            ' The base pin comes first. The children are pinned inside the manager's
            ' Begin/EndGroupPin bracket, and Finally makes sure the bracket is closed even if a
            ' child throws.
            MyBase.Pin()

            Dim manager_ As UltraDockManager = Me.Manager


            If manager_ IsNot Nothing Then
                manager_.BeginGroupPin(Me)
            End If

            Try

                For Each child As DockablePaneBase In Me.Panes

                    ' Closed children and MDI children keep their state. Only open non-MDI
                    ' children are pinned.
                    If Not child.Closed Then
                        If TypeOf child Is DockableControlPane AndAlso _
                            CType(child, DockableControlPane).IsMdiChild Then
                            ' don't pin/unpin MDI children
                        Else
                            child.Pin()
                        End If
                    End If
                Next child

                ' After pinning, the parent group must have this group's tab, or the group would
                ' not appear among the parent's tabs.
                If Not Me.Parent Is Nothing AndAlso _
                    Not Me.Parent.TabInfo.Tabs.Contains(Me.Tab) Then
                    Me.Parent.TabInfo.Tabs.Add(Me.Tab)
                End If

            Finally
                If manager_ IsNot Nothing Then
                    manager_.EndGroupPin(Me)
                End If
            End Try

        End Sub

#End Region ' Pin

#Region "           -- Unpin --"

        ''' <summary>
        ''' Unpins this pane to the <see cref="Manager"/>
        ''' </summary>
        ''' <seealso cref="Pin"/>
        Public Overrides Sub Unpin()
            ' Same bracket as Pin, with the manager told the unpin is for the whole group.
            MyBase.Unpin()

            Dim manager_ As UltraDockManager = Me.Manager

            If manager_ IsNot Nothing Then
                manager_.BeginGroupUnpin(Me)
            End If

            Try
                For Each child As DockablePaneBase In Me.Panes

                    If Not child.Closed Then
                        If TypeOf child Is DockableControlPane AndAlso _
                            CType(child, DockableControlPane).IsMdiChild Then
                            ' don't pin/unpin MDI children
                        Else
                            child.Unpin()
                        End If
                    End If
                Next child

            Finally
                If manager_ IsNot Nothing Then
                    manager_.EndGroupUnpin(Me)
                End If
            End Try

        End Sub

#End Region ' Unpin

#Region " -- ShowChildPanes -- "
        ''' <summary>
        ''' Shows all non-closed Child Panes unpinned
        ''' </summary>
        Public Overridable Sub ShowChildPanes()
            Me.ShowChildPanes(False)
        End Sub

        ''' <summary>
        ''' Shows all non-closed child panes
        ''' </summary>
        ''' <param name="pinChildPanes">
        ''' <see cref="ShowChildPanes(Boolean)"/> will set the <see cref="Closed"/> property of the child panes to <c>false</c> and Pin the pane only if <paramref name="pinChildPanes"/> is <c>true</c> 
        ''' </param>
        Public Overridable Sub ShowChildPanes(ByVal pinChildPanes As Boolean)

            For Each child As DockablePaneBase In Me.Panes
                If TypeOf child Is DockableControlPane Then
                    ' Pinned is set before the pane is reopened. Every child control pane is
                    ' reopened regardless of its previous Closed state, and nested groups do the
                    ' same for their own subtrees.
                    If pinChildPanes Then
                        CType(child, DockableControlPane).Pinned = True
                    End If
                    child.Closed = False
                ElseIf TypeOf child Is DockableGroupPane Then
                    CType(child, DockableGroupPane).ShowChildPanes(pinChildPanes)
                End If
            Next

            ' The group itself is reopened only after its children, then resized for the new set
            ' of visible panes.
            Me.Closed = False
            Me.SyncPaneSize()

        End Sub

#End Region ' ShowChildPanes

#Region "           -- ToString --"

        Public Overrides Function ToString() As String
            ' Example output: "DockableGroupPane (TabGroup) - docs" with a key, or
            ' "DockableGroupPane - TabGroup" without one.
            If Not Me.Key Is Nothing AndAlso Me.Key.Length > 0 Then
                Return String.Format("DockableGroupPane ({0}) - {1}", Me.ChildPaneStyle.ToString(), Me.Key)
            Else
                Return String.Format("DockableGroupPane - {0}", Me.ChildPaneStyle.ToString())
            End If
        End Function

#End Region ' ToString

#Region "           -- Activate --"

        ''' <summary>
        ''' Activates and brings the pane to front
        ''' </summary>
        Public Overrides Function Activate() As Boolean
            '' If already active, just return
            If Me.IsActive Then Return True

            ' Try the SelectTabPane first for a TabGroup even if it is 
            ' hidden in AutoHide mode.
            ' Only do this once otherwise we may never get out of an infinite loop
            Dim selectTabPane As DockablePaneBase
            ' For tab and sliding groups the selected child is the one shown, so it is tried
            ' first. Other visible children are tried only if it refuses activation.
            If Me.ChildPaneStyle = ChildPaneStyle.TabGroup OrElse _
                Me.ChildPaneStyle = ChildPaneStyle.SlidingGroup Then
                selectTabPane = Me.SelectedTabPane
                If Not selectTabPane Is Nothing Then
                    If selectTabPane.Activate() Then
                        Return True
                    End If
                End If
            End If

            ' Hidden children are never activated. The first visible child that accepts activation
            ' wins.
            For Each child As DockablePaneBase In Me.Panes

                If child.IsVisible Then
                    If child.Activate() Then
                        Return True
                    End If
                End If
            Next

            Return False
        End Function

#End Region ' Activate

#Region "           -- Contains --"

        ''' <summary>
        ''' Returns if the specified pane is a direct or indirect child pane
        ''' </summary>
        ''' <param name="pane">The pane to check</param>
        ''' <param name="recursive">determines if this method will detect if the specified pane is indirect child</param>
        Public Function Contains(ByVal pane As DockablePaneBase, ByVal recursive As Boolean) As Boolean

            For Each child As DockablePaneBase In Me.Panes

                If pane Is child Then
                    Return True
                End If

                If recursive AndAlso TypeOf child Is DockableGroupPane AndAlso _
                    CType(child, DockableGroupPane).Contains(pane, recursive) Then
                    Return True
                End If
            Next

            Return False
        End Function

#End Region ' Contains

#End Region ' Methods

#Region "Internal Methods"

        Protected Friend Overrides Sub InitControl(ByVal manager As UltraDockManager)
            ' Skipping a repeat call for the same manager avoids reinitialising every child and
            ' running another resize.
            If Me.Manager Is manager Then Return

            MyBase.InitControl(manager)

            ' Sub-objects that do not exist yet get the manager when they are created, in their
            ' lazy getters.
            If Not Me._panes Is Nothing Then
                Me._panes.InitControl(manager, Me)
            End If

            If Not Me._defaultPaneSettings Is Nothing Then
                Me._defaultPaneSettings.InitControl(manager)
            End If

            If Not Me._groupSettings Is Nothing Then
                Me._groupSettings.InitControl(manager)
            End If

            Me.SyncPaneSize()
        End Sub

        ''' <summary>
        ''' Hides all child controls of children panes
        ''' </summary>
        Protected Friend Overrides Sub HideControls()
            ' Hidden children are skipped. Each visible child hides its own controls, recursively
            ' for nested groups.
            For Each pane As DockablePaneBase In Me.Panes

                If pane.IsVisible Then
                    pane.HideControls()
                End If
            Next
        End Sub

        ''' <summary>
        ''' recursive check if this pane can use the specified pane in its parent chain
        ''' </summary>
        ''' <param name="pane"></param>
        ''' <returns></returns>
        Protected Friend Overrides Function CanParent(ByVal pane As DockablePaneBase) As Boolean
            ' A pane cannot be its own parent. Walking up the parents also rejects any pane that
            ' is already an ancestor, which prevents cycles in the pane tree.
            If pane Is Me OrElse pane Is Nothing Then Return False

            If Me.Parent Is Nothing Then Return True

            Return Me.Parent.CanParent(pane)

        End Function

        Friend Function CanMaximizePane(ByVal pane As DockablePaneBase) As Boolean
            If Not Me.Panes.Contains(pane) Then Return False

            ' Maximizing only makes sense when there is another visible sibling to minimize. Tab
            ' and sliding groups already show a single child, so they never allow it.
            If Me.Panes.GetVisibleCount < 2 Then Return False

            Select Case Me.ChildPaneStyle

                Case ChildPaneStyle.TabGroup, ChildPaneStyle.SlidingGroup
                    Return False
            End Select

            Return True
        End Function

        Friend Function IsPaneMinimized(ByVal pane As DockablePaneBase) As Boolean
            ' A null pane and a pane that does not belong to this group are both rejected with
            ' exceptions rather than answered.
            If pane Is Nothing Then Throw New ArgumentNullException(SR.GetString("LE_V2_Exception_6"))
            If Not Me.Panes.Contains(pane) Then Throw New NotSupportedException(SR.GetString("LE_V2_Exception_7"))

            Dim maxChild As DockablePaneBase = Me.MaximizedChild
            ' Once any child is maximized, every other child counts as minimized, whatever its own
            ' Minimized flag says.
            If pane Is maxChild Then
                Return False
            ElseIf Not maxChild Is Nothing Then
                Return True
            End If

            Return pane.Minimized
        End Function

        Friend Function GetVisibleIndexOf(ByVal pane As DockablePaneBase) As Integer
            Dim index As Integer = 0
            For Each child As DockablePaneBase In Me.Panes
                ' The target pane is counted even when it is not visible in the dock area, so the
                ' result is the slot it would take among the visible panes. Example: A visible, B
                ' hidden, target C hidden gives 1. -1 is returned only when the pane is not a
                ' child.
                If child.IsVisibleInDockArea OrElse child Is pane Then
                    If child Is pane Then Return index
                    index += 1
                End If
            Next
            Return -1
        End Function

        Protected Friend Overrides Function CreateNewPane() As DockablePaneBase
            Return New DockableGroupPane()
        End Function

        Protected Friend Overrides Sub InitializeFrom(ByVal source As DockablePaneBase, ByVal categories As PropertyCategories)
            ' Each PropertyCategories flag copies one group of settings.
            If PropertyCategories.None = categories Then Return
            MyBase.InitializeFrom(source, categories)
            Dim srcPane As DockableGroupPane = TryCast(source, DockableGroupPane)
            If srcPane Is Nothing Then Return
            If (PropertyCategories.GroupSettings And categories) <> 0 Then
                ' Settings are copied only when the source has non-default values. Otherwise this
                ' pane's own non-default settings are reset, so both panes end up matching.
                If (srcPane.HasGroupSettings AndAlso srcPane.ShouldSerializeGroupSettings) Then
                    Me.GroupSettings.InitializeFrom(srcPane.GroupSettings)
                ElseIf Me.ShouldSerializeGroupSettings Then
                    Me.GroupSettings.Reset()
                End If

            End If
            If (PropertyCategories.DefaultPaneSettings And categories) <> 0 Then
                If srcPane.HasDefaultPaneSettings AndAlso srcPane.ShouldSerializeDefaultPaneSettings Then
                    Me.DefaultPaneSettings.InitializeFrom(srcPane.DefaultPaneSettings)
                ElseIf Me.ShouldSerializeDefaultPaneSettings Then
                    Me.DefaultPaneSettings.Reset()
                End If
            End If
            If (PropertyCategories.General And categories) <> 0 Then
                ' The fields are assigned directly, bypassing the ChildPaneStyle validation, the
                ' resize and the change notifications done by the property setters.
                Me._childPaneStyle = srcPane._childPaneStyle
                Me._selectedTabIndex = srcPane._selectedTabIndex
            End If
        End Sub

        Friend Function GetVisibleControlPaneCount() As Integer
            Return GetVisibleControlPaneCount(Me)
        End Function

        Private Function GetVisibleControlPaneCount(ByVal group As DockableGroupPane) As Integer
            Dim count As Integer = 0
            For Each pane As DockablePaneBase In group.Panes
                ' A hidden group is skipped along with all its children. Visible groups add their
                ' visible control panes recursively.
                If TypeOf pane Is DockableControlPane AndAlso pane.IsVisible Then
                    count += 1
                ElseIf TypeOf pane Is DockableGroupPane AndAlso pane.IsVisible Then
                    count += GetVisibleControlPaneCount(TryCast(pane, DockableGroupPane))
                End If
            Next
            Return count
        End Function

        Friend Sub DirtyTabInfo(ByVal changeType As Utilities.TabManagerChangeType, ByVal recursive As Boolean)
            ' If no tab manager has been created yet, nothing happens, and child groups are not
            ' visited either.
            If _tabInfo Is Nothing Then Return
            ' Only TabGroup uses this group's tab manager for display, so only that style marks it
            ' dirty.
            If Me.ChildPaneStyle = ChildPaneStyle.TabGroup Then
                Me.TabInfo.DirtyTabInfo(changeType)
            End If
            If Not recursive Then Return
            For Each pane As DockablePaneBase In Me.Panes
                If TypeOf pane Is DockableGroupPane Then
                    CType(pane, DockableGroupPane).DirtyTabInfo(changeType, True)
                End If
            Next
        End Sub


        ''' <summary>
        ''' Under VisualStudio2005 window and tab styles, the group's client area border becomes
        ''' transparent. This happens only when the caller asked for BorderAlpha and has not already
        ''' set it.
        ''' </summary>
        Friend Sub ResolveClientAreaAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            If Manager IsNot Nothing AndAlso Manager.WindowStyle = WindowStyle.VisualStudio2005 AndAlso _
                Me.GroupSettingsResolved.TabStyle = UltraWinTabs.TabStyle.VisualStudio2005 AndAlso _
                Not appearance.HasPropertyBeenSet(AppearancePropFlags.BorderAlpha) AndAlso _
                (requestedProps And AppearancePropFlags.BorderAlpha) <> 0 Then
                appearance.BorderAlpha = Alpha.Transparent
                ' Removing the flag from requestedProps marks BorderAlpha as resolved, so later
                ' steps in the resolution chain keep the transparent value.
                requestedProps = requestedProps And Not AppearancePropFlags.BorderAlpha
            End If
        End Sub


#Region " -- OnSubObjectPropChanged -- "

        Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As Infragistics.Shared.PropChangeInfo)
            ' A change whose trigger is the collection itself comes from adding, removing or
            ' reordering panes, and any of these needs a new layout. Changes from deeper objects
            ' are looked at by property id.
            If propChange.Source Is Me._panes Then
                Dim changeInfo As PropChangeInfo = propChange.FindTrigger(Nothing)

                If propChange Is changeInfo Then
                    Me.SyncPaneSize()
                Else
                    If TypeOf changeInfo.PropId Is PropertyIds Then
                        Dim childPane As DockablePaneBase = TryCast(changeInfo.Source, DockablePaneBase)
                        ' The trigger may come from a pane further down the tree. Only direct
                        ' children are handled here, and nested groups handle their own children.
                        If Not childPane Is Nothing AndAlso Me.Panes.Contains(childPane) Then
                            Select Case DirectCast(changeInfo.PropId, PropertyIds)
                                Case PropertyIds.Maximized
                                    ' Maximizing one child clears Maximized on the other visible
                                    ' siblings, so at most one visible child stays maximized. The
                                    ' nested property changes this causes are handled by this same
                                    ' method.
                                    If childPane.Maximized Then
                                        Dim pane As DockablePaneBase
                                        For Each pane In Me.Panes
                                            If pane.IsVisible AndAlso pane IsNot childPane Then
                                                pane.Maximized = False
                                            End If
                                        Next pane
                                    End If

                                    ' The Maximization/Minimization affects how the panes are laid out.
                                    Me.SyncPaneSize()

                                Case PropertyIds.Closed, PropertyIds.IsSelectedTab, _
                                     PropertyIds.Minimized, PropertyIds.MinimumSize, _
                                     PropertyIds.MaximumSize, PropertyIds.Size
                                    Me.SyncPaneSize()
                            End Select
                        End If
                    End If
                End If
                ' The change is passed on under the Panes id whether or not it caused a resize, so
                ' listeners above see every nested change.
                Me.NotifyPropChange(PropertyIds.Panes, propChange)
            ElseIf propChange.Source Is Me._defaultPaneSettings Then
                ' Settings changes can alter tab appearance and pane metrics, so tabs, elements
                ' and the current size are all refreshed before notifying.
                Me.DirtyTabInfo(Utilities.GetTabChangeType(PropertyIds.DefaultPaneSettings, propChange), False)
                Me.DirtyUIElement()
                Me.ProcessPaneSize(True, Me.Size)
                Me.NotifyPropChange(PropertyIds.DefaultPaneSettings, propChange)
            ElseIf propChange.Source Is Me._groupSettings Then
                Me.DirtyTabInfo(Utilities.GetTabChangeType(PropertyIds.DefaultPaneSettings, propChange), False)
                Me.DirtyUIElement()
                Me.ProcessPaneSize(True, Me.Size)
                Me.NotifyPropChange(PropertyIds.GroupSettings, propChange)
            End If

            MyBase.OnSubObjectPropChanged(propChange)
        End Sub

#End Region ' OnSubObjectPropChanged

#Region " -- OnPropertyChanged -- "

        Protected Overrides Sub PropertyChanged(ByVal propId As PropertyIds)
            Select Case propId

                ' The style setter has already resized. This second resize and the element refresh
                ' also run when the change notification arrives here by another route.
                Case PropertyIds.ChildPaneStyle
                    Me.SyncPaneSize()
                    Me.DirtyUIElement()
            End Select
            MyBase.PropertyChanged(propId)
        End Sub

#End Region ' OnPropertyChanged

#Region " -- ItemAdded / ItemRemoved -- "

        Protected Friend Overridable Sub ItemAdded(ByVal pane As DockablePaneBase)

            ' Parent links and manager initialisation are only possible once this group is part of
            ' a dock area with a manager. Otherwise the child is set up later through UpdateParent
            ' or InitControl.
            If Not Me.Manager Is Nothing AndAlso Not Me.DockAreaPane Is Nothing Then
                If Me.DockedState = DockedState.Floating Then
                    pane.SetParentFloating(Me)
                Else
                    pane.SetParentDocked(Me)
                End If
                pane.InitControl(Me.Manager)
            End If

            ' An unpinned pane gets no tab in this group. Its tab belongs to an unpinned tab area.
            If Not pane.IsUnpinned AndAlso _
                Not Me.TabInfo.Tabs.Contains(pane.Tab) Then
                Me.TabInfo.Tabs.Add(pane.Tab)
            End If

            Me.SynchronizeChildPaneInfo()
        End Sub

        Protected Friend Overridable Sub ItemRemoved(ByVal pane As DockablePaneBase)
            Dim controlPane As DockableControlPane = TryCast(pane, DockableControlPane)
            ' An unpinned control pane also appears in an unpinned tab area, and it must be taken
            ' out of that area as well, or it would still show there after removal.
            If Not Me.Manager Is Nothing AndAlso Not controlPane Is Nothing AndAlso Not controlPane.Pinned Then
                Dim area As UnpinnedTabArea = Manager.GetUnpinnedAreaForPane(controlPane)
                If Not area Is Nothing Then
                    area.RemoveUnpinnedPane(controlPane)
                End If
            End If
            Me.TabInfo.Tabs.Remove(pane.Tab)
            ' The tab is removed first, then the pane's tab tag is cleared.
            pane.ResetTabItemTag()
            Me.SynchronizeChildPaneInfo()
        End Sub


        Private Sub SynchronizeChildPaneInfo()
            ' Without a manager the tab manager is not touched. InitControl's SyncPaneSize leads
            ' here again once a manager is set.
            If Me.Manager Is Nothing Then Return

            'We need to sort the tabs
            Me.TabInfo.Tabs.SortTabs(Me.TabItemComparer)
            ' Reading SelectedTabPane can itself correct _selectedTabIndex and the tab manager's
            ' selection before the comparison.
            If TabInfo.SelectedTabItem IsNot Me.SelectedTabPane Then
                TabInfo.SelectedTabItem = Me.SelectedTabPane
                TabInfo.Dirty(True, False, True)
            End If

            'In case we added or removed the first visible tab make sure the first displayed tab is correct.
            'The FirstDisplayedTab is not reset when the selected tab changes,
            'so if all tabs were hidden and then one was shown the FirstDisplayedTab
            'could still be invisible.
            Dim firstDisplayedTab As ITabItem = Me.TabInfo.FirstDisplayedTabItem
            If firstDisplayedTab Is Nothing OrElse Not firstDisplayedTab.Visible Then
                Dim firstVisibleTab As ITabItem = Me.TabInfo.FirstVisibleTabItem
                If Not firstVisibleTab Is Nothing Then
                    Me.TabInfo.FirstDisplayedTabItem = firstVisibleTab
                End If
            End If
        End Sub


        Friend Sub UpdateParent(ByVal stateChanging As DockedState)
            ' Each child's docked or floating parent link points at this group. Nested groups
            ' repeat this for their own children, so the whole subtree follows a docked/floating
            ' change.
            For Each pane As DockablePaneBase In Me.Panes
                If stateChanging = DockedState.Docked Then
                    pane.SetParentDocked(Me)
                Else
                    pane.SetParentFloating(Me)
                End If

                'The child panes of a nested group are now maintained by the parent
                'pane when it is moved, therefore we nedd to check for groups and
                'update their parents as well. because this method sets the 
                'parent property on each child pane, we need to call it recurisvely
                Dim childGroup As DockableGroupPane = TryCast(pane, DockableGroupPane)
                If Not childGroup Is Nothing Then
                    childGroup.UpdateParent(stateChanging)
                End If

            Next
        End Sub

        Protected Overrides Sub OnAddedToCollection(ByVal primaryCollection As KeyedSubObjectsCollectionBase)
            MyBase.OnAddedToCollection(primaryCollection)
            ' Without a dock area the child parent links stay unset until the group is placed in
            ' one.
            If Not Me.DockAreaPane Is Nothing Then
                ' Go ahead and update the parent of the child panes only if the dock area pane is not null
                ' because otherwise setting that to null will result in exception at Manager property.
                ' As far as I can tell this won't affect any other scenario since at the time when this method 
                ' is called, the new pane is not hooked up in the parent chain anyways so the container control
                ' wouldn't return anything even if it was set.
                UpdateParent(Me.DockedState)
            End If
        End Sub

#End Region ' ItemAdded / ItemRemoved

#Region " -- DeserializationCallback -- "

        Protected Friend Overrides Sub DeserializationCallback(ByVal parentPane As DockableGroupPane)
            MyBase.DeserializationCallback(parentPane)

            ' The base class finishes this pane first, then every child gets this group as its
            ' parent, recursing through nested groups.
            For Each child As DockablePaneBase In Me.Panes
                child.DeserializationCallback(Me)
            Next
        End Sub

#End Region ' DeserializationCallback

#Region "           -- ContentsMargins --"

        ''' <summary>
        ''' get the margins around the non-chilren element. 
        ''' </summary>
        ''' <remarks>
        ''' <para class="body">
        ''' The tabgroupPane needs to take the tabs into consideration when getting margins
        ''' </para>
        ''' </remarks>
        Protected Friend Overrides ReadOnly Property ContentsMargins() As Margins
            Get
                Dim contentMargins As Margins = MyBase.ContentsMargins
                Dim style As ChildPaneStyle = Me.ChildPaneStyle
                ' A tab group shows its tab strip only with more than one visible child. The
                ' strip's size is then added to the margin on the configured side. Example: tabs
                ' at the top with a tab area 24 high add 24 to the top margin.
                If style = ChildPaneStyle.TabGroup AndAlso Me.Panes.GetVisibleCount > 1 Then
                    Dim settings As GroupSettingsResolved = Me.GroupSettingsResolved
                    Dim tabAreaSize As Size = Me.TabInfo.TabAreaSize
                    Select Case settings.TabLocation
                        Case Location.Left
                            contentMargins.Left += tabAreaSize.Width
                        Case Location.Right
                            contentMargins.Right += tabAreaSize.Width
                        Case Location.Top
                            contentMargins.Top += tabAreaSize.Height
                        Case Location.Bottom
                            contentMargins.Bottom += tabAreaSize.Height
                    End Select


                End If
                Return contentMargins
            End Get
        End Property


#End Region ' ContentsMargins

#Region "           -- GetSplitterRange --"

        'This routine will calculate the max before and after extent based on a lot of constraints
        '
        'Eg 1.
        'Let's say user tries to move left SplitterBar right and right TabGroup pane's autoHideSize 
        'is reduced as the result, then we need to check whether this shrinking will reach its
        'min Width, if so, no group autoHideSize change is allowed, it's meaningless to change other 
        'panes' size if the group size doesn't change. But because this splitterBar move can
        'cause group size to change, we can't disallow the splitterBar to move, so this method will
        'take into account of this situation and return the range of valid splitterMovement.
        '
        'Eg 2.
        'Let's say user tries to move right TabGroup's left SplitterBar to left and the group has a 
        'MaxWidth that right TG's pane's autoHideSize won't have any need to shrink to accommodate the
        'left tg's autoHideSize increase, we will calculate based so that no Sizes change at all
        Friend Sub GetSplitterRange(ByVal paneBefore As DockablePaneBase, _
                                    ByVal paneAfter As DockablePaneBase, _
                                    <Out()> ByRef beforeExtent As Integer, _
                                    <Out()> ByRef afterExtent As Integer)

            ' A VerticalSplit group places its children side by side, so its splitter moves along
            ' X and "width" below means Width. In a HorizontalSplit group it means Height. For
            ' both panes a maximum of 0 means no limit. Example: the before pane is 100 wide with
            ' min 40 and max 150, and the after pane is 200 wide with min 50 and no max. The
            ' splitter may then go right by min(200 - 50, 150 - 100) = 50 and left by 100 - 40 =
            ' 60, so afterExtent = 50 and beforeExtent = -60.
            Dim fHorizontal As Boolean = (Me.ChildPaneStyle = ChildPaneStyle.VerticalSplit)

            Dim minSizeBefore As Size = paneBefore.MinimumSizeResolved
            Dim maxSizeBefore As Size = paneBefore.MaximumSizeResolved
            Dim minSizeAfter As Size = paneAfter.MinimumSizeResolved
            Dim maxSizeAfter As Size = paneAfter.MaximumSizeResolved

            Dim displaySizeBefore As Size = paneBefore.DisplaySize
            Dim displaySizeAfter As Size = paneAfter.DisplaySize

            '// Get the width of the minimum width of the left pane
            Dim minWidthBefore As Integer = If(fHorizontal, minSizeBefore.Width, minSizeBefore.Height)

            '// Get the Width of the maximum Width of the left pane
            Dim maxWidthBefore As Integer = If(fHorizontal, maxSizeBefore.Width, maxSizeBefore.Height)

            '// Get the width of the minimum width of the right pane
            Dim minWidthAfter As Integer = If(fHorizontal, minSizeAfter.Width, minSizeAfter.Height)

            '// Get the width of the maximum width of the right pane
            Dim maxWidthAfter As Integer = If(fHorizontal, maxSizeAfter.Width, maxSizeAfter.Height)

            '// Get the current width of the left pane
            Dim curWidthBefore As Integer = If(fHorizontal, displaySizeBefore.Width, displaySizeBefore.Height)

            '// Get the current width of the right pane
            Dim curWidthAfter As Integer = If(fHorizontal, displaySizeAfter.Width, displaySizeAfter.Height)

            Dim splitterBarWidth As Integer = Me.Manager.SplitterBarWidth

            '// If the minwidth of the left/top pane when greater or equal than the
            '// maxwidth of the left/top pane Or the minwidth of the right/bottom
            '// pane is greater or equal than the maxwidth of the right/bottom pane
            '// then the splitter can not be moved
            If (minWidthBefore >= maxWidthBefore AndAlso maxWidthBefore <> 0) OrElse _
                (minWidthAfter >= maxWidthAfter AndAlso maxWidthAfter <> 0) Then

                ' If either pane has a real maximum that does not exceed its minimum, neither pane
                ' can change size, so both directions are locked at 0.
                afterExtent = 0
                beforeExtent = afterExtent
                Return
            End If

            '// If the left/top pane has reached its maximum width or the right/bottom
            '// pane has reached its minimum width, then the splitter can not be
            '// moved toward the right/bottom.
            If maxWidthBefore <> 0 AndAlso curWidthBefore >= maxWidthBefore Then
                ' A before pane already at or over its maximum cannot grow, so the splitter cannot
                ' go toward the after pane.
                afterExtent = 0

            ElseIf curWidthAfter <= minWidthAfter Then
                afterExtent = 0

            Else
                '// Else the pane can only be moved by the minimum of the following two:
                '// 1) the difference of the current extent and the maximum width
                '// 2) difference of the current extent and the minimum width
                If maxWidthBefore <> 0 Then
                    ' The move toward the after pane is bounded both by what the after pane can
                    ' give up and by what the before pane can still take. afterExtent is always
                    ' zero or positive.
                    afterExtent = System.Math.Min(Math.Min(curWidthAfter - minWidthAfter, maxWidthBefore - curWidthBefore), Integer.MaxValue)
                Else
                    afterExtent = System.Math.Min(Math.Min(curWidthAfter - minWidthAfter, Integer.MaxValue), Integer.MaxValue)
                End If
            End If

            '// If the current pane width is less the minimum pane width then we don't
            '// want to allow movement on the negative side since the current extent is
            '// already at it's minimum.
            If maxWidthAfter <> 0 AndAlso curWidthAfter >= maxWidthAfter Then
                ' This mirrors the afterExtent logic for the other direction. The result is zero
                ' or negative, because moving toward the before pane shrinks it.
                beforeExtent = 0

            ElseIf curWidthBefore <= minWidthBefore Then
                beforeExtent = 0
            Else
                '// Else the pane can only be moved by the minimum of
                '// 1) the difference of the current extent and the minimum width
                '// 2) the difference of the current extent and the maximum width

                beforeExtent = 0
                If maxWidthAfter <> 0 Then
                    ' The negation makes beforeExtent an offset toward the before pane. Callers
                    ' combine it with afterExtent as a range from beforeExtent to afterExtent.
                    beforeExtent = -System.Math.Min(Math.Min(curWidthBefore - minWidthBefore, maxWidthAfter - curWidthAfter), Integer.MaxValue)
                Else
                    beforeExtent = -System.Math.Min(Math.Min(curWidthBefore - minWidthBefore, Integer.MaxValue), Integer.MaxValue)

                End If
            End If


        End Sub


#End Region ' GetSplitterRange

#Region "           -- SetSlidingGroupItemsSize --"

        Private Sub SetSlidingGroupItemsSize(ByVal availableSize As Size)

            ' If nothing can be selected, the first visible pane is used. With no visible children
            ' there is nothing to size.
            Dim selectedPane As DockablePaneBase = Me.SelectedTabPane
            If selectedPane Is Nothing Then
                selectedPane = Me.FirstVisiblePane
                If selectedPane Is Nothing Then
                    Return
                End If
            End If

            'Use HSBEnabled flag to know if the autohide button is vertical
            Dim isButtonVertical As Boolean = selectedPane.HasVerticalSlidingGroupButton

            'We will track the remaining size here so we can allocate any
            'remaining size in the direction of the buttons to the
            'selcted pane
            Dim remainingSize As Size = availableSize

            For Each pane As DockablePaneBase In Me.Panes

                If pane.IsVisible AndAlso pane IsNot selectedPane Then
                    'Use the sliding size instead of the autoHideSize
                    Dim buttonSize As Size = pane.Metrics.SlidingGroupSize

                    ' Each unselected pane is stretched across the group on the cross axis and
                    ' keeps its sliding size on the stacking axis. The selected pane gets what is
                    ' left. Example: available 300x200 with horizontal buttons and two unselected
                    ' panes 20 high gives each 300x20 and the selected pane 300x160.
                    If isButtonVertical Then
                        buttonSize.Height = remainingSize.Height
                    Else
                        buttonSize.Width = remainingSize.Width
                    End If

                    'Always use the button size as both the display and size values
                    pane.InternalProcessPaneSize(False, buttonSize, buttonSize)

                    If isButtonVertical Then
                        remainingSize.Width -= buttonSize.Width
                    Else
                        remainingSize.Height -= buttonSize.Height
                    End If
                End If

            Next

            ' Always call InternalProcessPaneSize on the selected pane so it uses all 
            ' remaining space
            selectedPane.InternalProcessPaneSize(False, remainingSize, remainingSize)
        End Sub

#End Region ' SetSlidingGroupItemsSize

#Region " -- InternalProcessPaneSize -- "

        Protected Friend Overrides Sub InternalProcessPaneSize(ByVal enforceMinMax As Boolean, ByVal newSize As Size, ByVal displaySize As Size)

            ' While layout is suspended, tab syncing is skipped as well.
            If Me.IsLayoutSuspended Then Return

            ' Make sure that when tabs are added/removed directly (vs. through the add(), remove() or 
            ' clear() methods), then we update the tabs as well.
            For Each child As DockablePaneBase In Me.Panes
                ' Unpinned children deliberately have no tab in this group. Every other child is
                ' made sure to have one, even if it was added without ItemAdded running.
                If Not child.IsUnpinned AndAlso Not Me.TabInfo.Tabs.Contains(child.Tab) Then
                    Me.TabInfo.Tabs.Add(child.Tab)
                End If
            Next

            Me.SynchronizeChildPaneInfo()

            ' The tab manager gets the new size before the base sizing runs.
            Me.TabInfo.AvailableSize = newSize

            MyBase.InternalProcessPaneSize(enforceMinMax, newSize, displaySize)
        End Sub

#End Region ' InternalProcessPaneSize

#Region " -- AdjustChildPaneSize -- "

        Protected Overrides Sub AdjustChildPaneSize()
            Dim ClientSize As Size
            'Use the contents area size to account for group's margins.
            ClientSize = Me.ContentsAreaSize

            Select Case Me.ChildPaneStyle

                Case ChildPaneStyle.SlidingGroup
                    Me.SetSlidingGroupItemsSize(ClientSize)
                Case ChildPaneStyle.TabGroup
                    ' Since our tab child panes inherit the same size as
                    ' the parent group, we only need to call
                    ' InternalProcessPaneSize(...) for each child tab item
                    For Each child As DockablePaneBase In Me.Panes
                        child.InternalProcessPaneSize(False, ClientSize, ClientSize)
                    Next child
                Case ChildPaneStyle.VerticalSplit, ChildPaneStyle.HorizontalSplit
                    'need to insure that at least one pane has a non-zero size but
                    'don't set tab items (documents)
                    Me.AdjustSplitGroupPaneSize(ClientSize)

            End Select
        End Sub

#End Region ' AdjustChildPaneSize

#Region "           -- SplitterBarMoved --"

        ''' <summary>
        ''' Update a group after the split bar between two of our child panes was moved
        ''' </summary>
        ''' <param name="childBefore"></param>
        ''' <param name="childAfter"></param>
        ''' <param name="ptDelta">The offset that the split bar was moved</param>
        ''' <remarks>
        ''' <para class="note"><b>Note</b> this method assumes that this group is a split group of some kind
        ''' i.e. it's ChildPaneStyle property is either ChildPaneStyle.VerticalSplit or ChildPaneStyle.HorizontalSplit
        ''' </para>
        ''' </remarks>
        Protected Friend Overridable Sub SplitterBarMoved(ByVal childBefore As DockablePaneBase, ByVal childAfter As DockablePaneBase, ByVal ptDelta As Point)
            Dim newbefore As Size = childBefore.Size
            Dim newAfter As Size = childAfter.Size

            ' The Display Size will be ajusted to meet other panes space
            ' changes in the group, the Size of the panes are not. The display 
            ' size and the size will be kept in synch based on the lengths of 
            ' each expressed as a decimal
            Dim displayBefore As Size = childBefore.DisplaySize
            Dim displayAfter As Size = childAfter.DisplaySize

            ' Both panes keep two sizes. The display size takes the splitter offset directly. The
            ' stored Size gets the same before/after ratio applied to the sum of the stored sizes,
            ' so the sum stays the same.
            Dim fHorz As Boolean = Me.ChildPaneStyle = ChildPaneStyle.VerticalSplit

            ' Get the size of the widths
            Dim beforeSize As Integer = If(fHorz, newbefore.Width, newbefore.Height)

            Dim afterSize As Integer = If(fHorz, newAfter.Width, newAfter.Height)

            Dim beforeDisplaySize As Integer = If(fHorz, displayBefore.Width, displayBefore.Height)

            Dim afterDisplaySize As Integer = If(fHorz, displayAfter.Width, displayAfter.Height)
            'Get the amount that the CBEF pane size is to be adjusted
            Dim delta As Integer = If(fHorz, ptDelta.X, ptDelta.Y)
            ' Example: display sizes 100 and 300 (total 400) moved by delta 60 become 160 and 240,
            ' and ratioBefore = 0.4. Stored sizes 200 and 200 (total 400) become 160 and 240.
            Dim totalDisSize As Integer = beforeDisplaySize + afterDisplaySize
            'adjust pane displaysize to reflect the change
            beforeDisplaySize = beforeDisplaySize + delta
            afterDisplaySize = afterDisplaySize - delta
            'CalculateRatios
            Dim ratioBefore As Decimal = CDec(beforeDisplaySize) / CDec(Math.Max(totalDisSize, 1))
            Dim ratioAfter As Decimal = New Decimal(1) - ratioBefore
            Dim total As Integer = beforeSize + afterSize
            'set size based on percentages
            Dim before As Integer = Decimal.ToInt32(ratioBefore * CDec(total))
            Dim after As Integer = total - before

            If fHorz Then
                newbefore.Width = before
                newAfter.Width = after
                displayBefore.Width = beforeDisplaySize
                displayAfter.Width = afterDisplaySize
            Else
                newbefore.Height = before
                newAfter.Height = after
                displayBefore.Height = beforeDisplaySize
                displayAfter.Height = afterDisplaySize
            End If

            ' And set the new sizes for both panes
            Dim saveBefore As Boolean = childBefore.ShouldUpdateSizeField
            Dim saveAfter As Boolean = childAfter.ShouldUpdateSizeField

            ' The flag is forced on only around these two calls and then restored, so the panes
            ' keep their previous setting after the move.
            childBefore.ShouldUpdateSizeField = True
            childAfter.ShouldUpdateSizeField = True

            childBefore.InternalProcessPaneSize(False, newbefore, displayBefore)
            childAfter.InternalProcessPaneSize(False, newAfter, displayAfter)

            childBefore.ShouldUpdateSizeField = saveBefore
            childAfter.ShouldUpdateSizeField = saveAfter

            ' Both children are resized without min/max enforcement. The callers are expected to
            ' have limited ptDelta using GetSplitterRange beforehand.
            Me.DirtyUIElement()
        End Sub

#End Region ' SplitterBarMoved

#End Region ' Internal Methods

#Region "ISerializable Interface"

        ''' <summary>
        ''' Populates a System.Runtime.Serialization.SerializationInfo with the Data needed to serialize the target object.
        ''' </summary>
        ''' <param name="info">The System.Runtime.Serialization.SerializationInfo to populate with Data.</param>
        ''' <param name="context">The destination (see System.Runtime.Serialization.StreamingContext) for this serialization (ignored).</param>
        Private Overloads Sub ISerializable_GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
            Me.GetObjectData(info, context)
        End Sub

#End Region ' ISerializable Interface

#Region "IDeserializationCallback Interface"

        Private Sub IDeserializationCallback_OnDeserialization(ByVal sender As Object) Implements IDeserializationCallback.OnDeserialization
            Me.OnDeserializationCallback()
        End Sub

        Protected Overrides Sub OnDeserializationCallback()

            ' The deserialization constructor assigns these fields directly, bypassing the lazy
            ' getters that normally attach the handler. Without this step, child changes after a
            ' load would never reach this group.
            If Not Me._panes Is Nothing Then
                AddHandler Me._panes.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            If Not Me._defaultPaneSettings Is Nothing Then
                AddHandler Me._defaultPaneSettings.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            If Not Me._groupSettings Is Nothing Then
                AddHandler Me._groupSettings.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            MyBase.OnDeserializationCallback()

        End Sub

#End Region ' IDeserializationCallback Interface

    End Class

End Namespace
