#Region "Imports"

Imports System
Imports System.ComponentModel
Imports System.Collections
Imports Infragistics.Shared
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinTabs
Imports System.Runtime.Serialization
Imports System.Drawing

#End Region ' Imports

Namespace Infragistics.Win.UltraWinDock

    ''' <summary>
    ''' The base class for classes that represent a pane.
    ''' </summary>
    <Serializable()> _
    <TypeConverter(GetType(PaneBaseConverter))> _
    Public MustInherit Class DockablePaneBase
        Inherits KeyedSubObjectBase
        Implements ISerializable, ICloneable, IDeserializationCallback, Infragistics.Win.UltraWinTabs.ITabItem

#Region "Constants"

        Private Const ClosedDefault As Boolean = False
        ''' <summary>
        ''' The Index of a pane not found in a parent group, and the starting value of both stored
        ''' parent indexes.
        ''' </summary>
        Friend Const ParentIndexDefault As Integer = -1
        Private Const MaximizedDefault As Boolean = False
        Private Const MinimizedDefault As Boolean = False

#End Region ' Constants

#Region "Private Members"

        ''' <summary>
        ''' Set only in constructors. The deserialization constructor reads it from the Id entry.
        ''' </summary>
        Private ReadOnly _internalId As Guid

        ''' <summary>
        ''' (-1, -1) is the "not set" value for sizes. For Size it means take each part from
        ''' DefaultPaneSize; for MinimumSize and MaximumSize it means no limit. Values below it are
        ''' rejected or clamped.
        ''' </summary>
        Friend Shared ReadOnly DefaultSize As Size = New Size(-1, -1)
        ''' <summary>
        ''' The size DefaultPaneSize returns in this class. Subclasses can override DefaultPaneSize
        ''' to supply a different one.
        ''' </summary>
        Friend Shared ReadOnly DefaultResolvedSize As Size = New Size(100, 100)

#End Region ' Private Members

        ''' <summary>
        ''' Indicates whether the pane is active.
        ''' </summary>
        <Browsable(False)> _
        Public MustOverride ReadOnly Property IsActive() As Boolean

        ''' <summary>
        ''' Indicates whether the pane is visible.
        ''' </summary>
        ''' <remarks>
        ''' <p class="note"><b>Note:</b> Concrete implementations of this property must ensure that the result of calling this property and related action (setting Closed to true, Auto-Hide, etc...) is true by making sure all of the ancestors of this pane are visible.  This is typically done by calling this property on the parent (if any).</p>
        ''' </remarks>
        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public MustOverride ReadOnly Property IsVisible() As Boolean

        ''' <summary>
        ''' Moves the focus to the <see cref="DockablePaneBase"/>. Returns a flag indicating whether the focus was set or not.
        ''' </summary>
        ''' <remarks>
        ''' <p class="note"><b>Note:</b> Calling this method results in setting focus to the actual control contained in the pane. This method will not set focus to a <see cref="DockableGroupPane"/>, or <see cref="DockAreaPane"/> even if the pane is <see cref="PaneSizingMode.Child"/>, or is not empty.</p>
        ''' </remarks>
        Public MustOverride Function Activate() As Boolean

        ''' <summary>
        ''' Creates a new, empty pane of the same kind.
        ''' </summary>
        Protected Friend MustOverride Function CreateNewPane() As DockablePaneBase

        ''' <summary>
        ''' Hides the controls hosted by the pane.
        ''' </summary>
        Protected Friend MustOverride Sub HideControls()

        ''' <summary>
        ''' Returns the control that hosts the pane.
        ''' </summary>
        Protected Friend MustOverride ReadOnly Property ContainingControl() As DockControlBase

        ''' <summary>
        ''' Returns a boolean value indicating whether the specified pane may be parented to this pane.
        ''' </summary>
        Protected Friend MustOverride Function CanParent(ByVal pane As DockablePaneBase) As Boolean

#Region "Constructor"

        ''' <summary>
        ''' Initializes a new instance of this component.
        ''' </summary>
        Protected Sub New(ByVal internalId As Guid, ByVal floatingParentId As Guid, ByVal floatingIndex As Integer, ByVal dockedParentId As Guid, ByVal dockedIndex As Integer)
            ' Guid.Empty asks for a fresh id. Any other value is kept, so stored parent ids that
            ' name this pane still resolve through PaneFromId.
            If internalId = Guid.Empty Then
                Me._internalId = Guid.NewGuid()
            Else
                Me._internalId = internalId
            End If

            ' Parent ids and indexes are held unresolved here. ParentDocked and ParentFloating
            ' look up the panes through the Manager on first read.
            Me.serializedFloatingParentId = floatingParentId
            Me.serializedDockedParentId = dockedParentId
            Me.floatingParentIndex = floatingIndex
            Me.dockedParentIndex = dockedIndex
        End Sub

        ''' <summary>
        ''' Initializes a new instance of this component.
        ''' </summary>
        Protected Sub New()
            Me.New(Nothing)
        End Sub

        ''' <summary>
        ''' Initializes a new instance of this component.
        ''' </summary>
        ''' <param name="key"></param>
        Protected Sub New(ByVal key As String)
            MyBase.New(key)
            Me._internalId = Guid.NewGuid()
        End Sub

        ''' <summary>
        ''' Initializes a new instance of this component.
        ''' </summary>
        ''' <param name="key"></param>
        ''' <param name="text"></param>
        Protected Sub New(ByVal key As String, ByVal text As String)
            Me.New(key)
            Me._text = text
        End Sub

        ''' <summary>
        ''' Initializes a new instance of this component.
        ''' </summary>
        ''' <param name="info"></param>
        ''' <param name="context"></param>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            ' The table that maps serialized names to property ids is created once and shared.
            If SharedStaticData.PaneBaseSerializationTable Is Nothing Then
                ' The table is built on the first deserialization and kept in shared data. Each
                ' number only selects a branch of the Select Case below, so a name and its number
                ' must change together. The arguments are the initial capacity and a load factor
                ' of 0.5.
                Dim ids As New Hashtable(36, 0.5F)
                ids.Add(TagSerializationName, 0)
                ids.Add("Closed", 1)
                ids.Add("Settings", 2)
                ids.Add("Maximized", 3)
                ids.Add("Minimized", 4)
                ids.Add("MaximumSize", 5)
                ids.Add("MinimumSize", 6)
                ids.Add("Text", 7)
                ids.Add("TextTab", 8)
                ids.Add("ToolTipCaption", 9)
                ids.Add("ToolTipTab", 10)
                ids.Add("Id", 11)
                ids.Add("FloatingParentId", 12)
                ids.Add("DockedParentId", 13)
                ids.Add("Size", 14)
                ids.Add("FloatingSize", 15)
                ids.Add("DockedSize", 16)
                ids.Add("Key", 17)
                SharedStaticData.PaneBaseSerializationTable = ids
            End If

            Dim entry As SerializationEntry
            Dim objEnum As SerializationInfoEnumerator
            objEnum = info.GetEnumerator()

            While objEnum.MoveNext()
                entry = objEnum.Current
                Dim name As String = entry.Name

                If name IsNot Nothing Then
                    ' Hashtable returns Nothing for a missing key, so entries whose names are not
                    ' in the table are skipped without error.
                    Dim id As Object = SharedStaticData.PaneBaseSerializationTable(name)

                    If id IsNot Nothing Then
                        Select Case DirectCast(id, Integer)
                            Case 0
                                Me.DeserializeTag(entry)
                            Case 1
                                ' The current field value is passed in as the default, so the
                                ' field initializers stand for any entry the stream leaves out.
                                Me._closed = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Boolean), Me._closed), Boolean)
                            Case 2
                                Me._settings = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(PaneSettings), Me._settings), PaneSettings)
                            Case 3
                                Me._maximized = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Boolean), Me._maximized), Boolean)
                            Case 4
                                Me._minimized = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Boolean), Me._minimized), Boolean)
                            Case 5
                                Me._maximumSize = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Size), Me._maximumSize), Size)
                            Case 6
                                Me._minimumSize = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Size), Me._minimumSize), Size)
                            Case 7
                                Me._text = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(String), Me._text), String)
                            Case 8
                                Me._textTab = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(String), Me._textTab), String)
                            Case 9
                                Me._toolTipCaption = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(String), Me._toolTipCaption), String)
                            Case 10
                                Me._toolTipTab = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(String), Me._toolTipTab), String)
                            Case 11
                                ' If the stream has no Id entry, _internalId stays Guid.Empty.
                                ' Unlike the other constructors, this one does not generate a new
                                ' id. The ReadOnly field can be assigned here only because this is
                                ' a constructor.
                                Me._internalId = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Guid), Me._internalId), Guid)
                            Case 12
                                Me.serializedFloatingParentId = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Guid), Me.serializedFloatingParentId), Guid)
                            Case 13
                                Me.serializedDockedParentId = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Guid), Me.serializedDockedParentId), Guid)
                            Case 14
                                Me._size = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Size), Me._size), Size)
                            Case 15
                                Me._floatingSize = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Size), Me._floatingSize), Size)
                            Case 16
                                Me._dockedSize = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Size), Me._dockedSize), Size)
                            Case 17
                                ' Key is set through the property because it belongs to the base
                                ' class.
                                Me.Key = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(String), Me.Key), String)
                        End Select
                    End If
                End If
            End While
        End Sub

#End Region ' Constructor

#Region "Properties"

#Region "Public"

#Region "Manager"

        ''' <summary>
        ''' Returns the <see cref="UltraDockManager"/> associated with this pane.
        ''' </summary>
        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property Manager() As UltraDockManager
            Get
                Return Me._manager
            End Get
        End Property

#End Region 'Manager

#Region "Closed"

        ''' <summary>
        ''' Determines whether the pane has been closed by the end-user.  
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">Concrete implementations of this class may set this property if respective actions have been performed.</p>
        ''' </remarks>
        <LocalizedCategory("LC_Appearance"), _
        LocalizedDescription("LD_DockablePaneBase_P_Closed"), _
        DefaultValue(DockablePaneBase.ClosedDefault), _
        RefreshProperties(RefreshProperties.Repaint)> _
        Public Overridable Property Closed() As Boolean
            Get
                Return _closed
            End Get
            Set(ByVal value As Boolean)
                ' Setting the current value returns before HideControls or any notification.
                If Me._closed = value Then
                    Return
                End If

                ' The controls are hidden while _closed is still False. On reopening, the flag is
                ' cleared first so that UpdateControlPaneVisibility sees the pane as open.
                If True = value Then
                    Me.HideControls()
                End If

                Me._closed = value

                If False = value Then
                    If Me.Manager IsNot Nothing Then
                        Me.Manager.UpdateControlPaneVisibility(Me)
                    End If
                End If

                Me.PropertyChanged(PropertyIds.Closed)
            End Set
        End Property

#End Region 'Closed

#Region "Settings"

        ''' <summary>
        ''' Represents the basic appearance properties for the pane and/or it's children controls.
        ''' </summary>
        <LocalizedCategory("LC_Appearance"), _
        LocalizedDescription("LD_DockablePaneBase_P_Settings"), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property Settings() As PaneSettings
            Get
                ' The settings are created on first read and hooked to SubObjectPropChangeHandler
                ' here. Settings restored by deserialization never pass through this getter, which
                ' is why OnDeserializationCallback attaches the same handler.
                If Me._settings Is Nothing Then
                    Me._settings = New PaneSettings()

                    ' Without a Manager the settings start uninitialized. InitControl passes the
                    ' manager on once one is assigned.
                    If Me.Manager IsNot Nothing Then
                        Me._settings.InitControl(Me.Manager)
                    End If

                    AddHandler Me._settings.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                Return Me._settings
            End Get
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
         EditorBrowsable(EditorBrowsableState.Advanced), _
         Browsable(False)> _
        Public ReadOnly Property HasSettings() As Boolean
            Get
                ' Tests the field directly, so callers can check for settings without the getter
                ' creating them.
                Return Not Me._settings Is Nothing
            End Get
        End Property

        ''' <summary>
        ''' Returns a boolean value indicating whether Settings should be serialized.
        ''' </summary>
        Protected Function ShouldSerializeSettings() As Boolean
            Return Not Me._settings Is Nothing AndAlso Me._settings.ShouldSerialize()
        End Function

        ''' <summary>
        ''' Resets the value of the Settings property to its default state.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetSettings()
            If Not Me._settings Is Nothing Then
                Me._settings.Reset()
            End If
        End Sub

#End Region 'Settings

#Region "SettingsResolved"

        ''' <summary>
        ''' Represents the resolved basic appearance properties for the pane and its children controls.
        ''' </summary>
        <DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden), _
        Browsable(False)> _
        Public ReadOnly Property SettingsResolved() As PaneSettingsResolved
            Get
                If Me._settingsResolved Is Nothing Then
                    Me._settingsResolved = New PaneSettingsResolved(Me)
                End If

                Return Me._settingsResolved
            End Get
        End Property

#End Region 'SettingsResolved

#Region "DockAreaPane"

        ''' <summary>
        ''' Returns the <see cref="DockAreaPane"/> that contains this pane
        ''' </summary>
        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property DockAreaPane() As DockAreaPane
            Get
                ' Walks up the Parent chain to the first DockAreaPane. A pane outside any group
                ' returns Nothing.
                If TypeOf Me Is DockAreaPane Then
                    Return CType(Me, DockAreaPane)
                End If

                If Me.Parent IsNot Nothing Then
                    Return Me.Parent.DockAreaPane
                End If

                Return Nothing
            End Get
        End Property

#End Region 'DockAreaPane

#Region "Index"

        ''' <summary>
        ''' Returns the index of this pane in its containing <see cref="DockableGroupPane"/>, if applicable.
        ''' </summary>
        ''' <remarks>
        ''' <p class="note"><b>Note:</b> The value of this property will be -1 if the pane does not have a parent.</p>
        ''' </remarks>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
        Browsable(False)> _
        Public ReadOnly Property Index() As Integer
            Get
                Dim parentPane As DockableGroupPane = Me.Parent

                ' -1 covers both cases: no parent, and not found in the parent's Panes.
                If (parentPane IsNot Nothing AndAlso parentPane.Panes.Contains(Me)) Then
                    Return parentPane.Panes.IndexOf(DirectCast(Me, IKeyedSubObject))
                End If

                Return ParentIndexDefault
            End Get
        End Property

#End Region 'Index

#Region "Parent"

        ''' <summary>
        ''' Returns the parent <see cref="DockableGroupPane"/> for this pane.
        ''' </summary>
        ''' <remarks>
        ''' <p class="note"><b>Note:</b> The value of this property may be null (nothing in Visual Basic) if the pane is not in a group pane or if the group pane is within a <see cref="DockAreaPane"/> in the <see cref="DockedState.Docked"/> state.</p>
        ''' </remarks>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
        Browsable(False)> _
        Public ReadOnly Property Parent() As DockableGroupPane
            Get
                Dim paneList As DockablePanesCollection

                ' The parent comes from the primary collection. Only a DockablePanesCollection has
                ' a Group, so membership in any other collection gives Nothing.
                paneList = TryCast(Me.PrimaryCollection, DockablePanesCollection)
                If paneList IsNot Nothing Then
                    Return paneList.Group
                End If

                Return Nothing
            End Get
        End Property

#End Region 'Parent

#Region "Element"

        ''' <summary>
        ''' Returns the <see cref="PaneUIElement"/> for this pane
        ''' </summary>
        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property Element() As PaneUIElement
            Get
                ' This can be called while UI elements are not yet created.
                Return If(Me.Manager Is Nothing, Nothing, Me.Manager.GetPaneUIElement(Me, False))
            End Get
        End Property

#End Region 'Element

#Region "IsSelectedTab"

        ''' <summary>
        ''' Indicates whether the pane is displayed in a <see cref="ChildPaneStyle.TabGroup"/> or a <see cref="ChildPaneStyle.SlidingGroup"/> and if it is the currently selected tab/sliding group. 
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">Setting this property to true will activate the selected tab in the parent pane.  When set to false the next visible tab within the parent pane will be selected.</p>
        ''' </remarks>        
        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property IsSelectedTab() As Boolean
            Get
                Return Not Me.Parent Is Nothing AndAlso Me.Parent.SelectedTabPane Is Me
            End Get
            Set(ByVal value As Boolean)
                ' Unpinned panes ignore this setter silently. The check comes before the parent
                ' check, so no exception is thrown for them.
                If True = Me.IsUnpinned Then
                    Return
                End If
                Dim parentPane As DockableGroupPane = Me.Parent
                If parentPane Is Nothing Then
                    Throw New NotSupportedException(SR.GetString("LE_V2_Exception_8"))
                End If

                If value = True Then
                    parentPane.SelectedTabPane = Me
                Else
                    ' Clearing a tab that is not selected does nothing. If the selected tab is the
                    ' first visible one, selection moves to the next visible pane; otherwise it
                    ' goes back to the first visible pane. Example: with visible tabs A, B and C
                    ' and B selected, clearing B selects A.
                    If Me Is parentPane.SelectedTabPane Then
                        If Me Is parentPane.FirstVisiblePane Then
                            parentPane.SelectedTabPane = parentPane.GetNextVisiblePane(Me)
                        Else
                            parentPane.SelectedTabPane = parentPane.FirstVisiblePane
                        End If
                    End If
                End If
            End Set
        End Property

#End Region 'IsSelectedTab

#Region "MinimumSize"

        ''' <summary>
        ''' Represents the minimum size, in pixels, of the pane.
        ''' </summary>
        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_DockablePaneBase_P_MinimumSize")> _
        Public Property MinimumSize() As Size
            Get
                Return Me._minimumSize
            End Get
            Set(ByVal value As Size)
                If Me._minimumSize = value Then
                    Return
                End If

                ' -1 is the "not set" value, so any part below it is rejected while -1 and zero
                ' are allowed. Example: (-2, 50) throws and (-1, 50) is accepted.
                If value.Width < DockablePaneBase.DefaultSize.Width OrElse value.Height < DockablePaneBase.DefaultSize.Height Then
                    Throw New ArgumentOutOfRangeException(String.Format(SR.GetString("LE_V2_Exception_9"), DockablePaneBase.DefaultSize))
                End If

                Me._minimumSize = value
                Me.PropertyChanged(PropertyIds.MinimumSize)
            End Set
        End Property

        ''' <summary>
        ''' Returns a boolean value indicating whether MinimumSize should be serialized.
        ''' </summary>
        Protected Function ShouldSerializeMinimumSize() As Boolean
            Return Me._minimumSize <> DockablePaneBase.DefaultSize
        End Function

        ''' <summary>
        ''' Resets the value of the MinimumSize property to its default state.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetMinimumSize()
            Me.MinimumSize = DockablePaneBase.DefaultSize
        End Sub

#End Region 'MinimumSize

#Region "MaximumSize"

        ''' <summary>
        ''' Represents the maximum size, in pixels, of the pane.
        ''' </summary>
        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_DockablePaneBase_P_MaximumSize")> _
        Public Property MaximumSize() As Size
            Get
                Return Me._maximumSize
            End Get
            Set(ByVal value As Size)
                If Me._maximumSize = value Then
                    Return
                End If

                ' Follows the same range rule as MinimumSize. Nothing here keeps the maximum above
                ' the minimum; EnforceMinMax ignores a maximum that is not larger than the
                ' minimum.
                If value.Width < DockablePaneBase.DefaultSize.Width OrElse value.Height < DockablePaneBase.DefaultSize.Height Then
                    Throw New ArgumentOutOfRangeException(String.Format(SR.GetString("LE_V2_Exception_10"), DockablePaneBase.DefaultSize))
                End If

                Me._maximumSize = value
                Me.PropertyChanged(PropertyIds.MaximumSize)
            End Set
        End Property

        ''' <summary>
        ''' Returns a boolean value indicating whether MaximumSize should be serialized.
        ''' </summary>
        Protected Function ShouldSerializeMaximumSize() As Boolean
            Return Me._maximumSize <> DockablePaneBase.DefaultSize
        End Function

        ''' <summary>
        ''' Resets the value of the MaximumSize property to its default state.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetMaximumSize()
            Me.MaximumSize = DockablePaneBase.DefaultSize
        End Sub

#End Region 'MaximumSize

#Region "MinimumSizeResolved"

        ''' <summary>
        ''' Gets/Sets the resolved value of <see cref="MinimumSize"/> property 
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
        Browsable(False)> _
        Public Overridable ReadOnly Property MinimumSizeResolved() As Size
            Get
                ' Starts from ActualMinimumSize, which subclasses may override. It only ever
                ' raises that value, to at least the caption or sliding group button size on the
                ' axis that crosses it.
                Dim minimumSizeLocal As Size = Me.ActualMinimumSize

                ' Only an explicit True counts the caption here. Default and False leave the
                ' minimum as set.
                If (Me.SettingsResolved.ShowCaption = Infragistics.Win.DefaultableBoolean.[True]) Then

                    Dim expectedSize As Size

                    If (Me.PaneStyle = Infragistics.Win.UltraWinDock.ChildPaneStyle.SlidingGroup) Then

                        expectedSize = Me.Metrics.SlidingGroupSize

                        ' A vertical sliding group button is added to the Left margin in
                        ' ContentsMargins, so it bounds the width. Otherwise the button is added
                        ' to the Top margin and bounds the height.
                        If (Me.HasVerticalSlidingGroupButton) Then

                            If (minimumSizeLocal.Width < expectedSize.Width) Then
                                minimumSizeLocal.Width = expectedSize.Width
                            End If
                        Else

                            If (minimumSizeLocal.Height < expectedSize.Height) Then
                                minimumSizeLocal.Height = expectedSize.Height
                            End If
                        End If
                    Else

                        expectedSize = Me.Metrics.CaptionSize

                        ' Example: a horizontal caption 20 pixels high with MinimumSize (-1, -1)
                        ' gives (-1, 20). The width keeps its -1 "no limit" value.
                        If (Me.HasVerticalCaption) Then

                            ' Handle it as vertical
                            If (minimumSizeLocal.Width < expectedSize.Width) Then
                                minimumSizeLocal.Width = expectedSize.Width
                            End If
                        Else

                            ' Handle it as horizontal
                            If (minimumSizeLocal.Height < expectedSize.Height) Then
                                minimumSizeLocal.Height = expectedSize.Height
                            End If
                        End If
                    End If
                End If

                Return minimumSizeLocal

            End Get
        End Property

#End Region 'MinimumSizeResolved

#Region "MaximumSizeResolved"

        ''' <summary>
        ''' Gets/Sets the resolved value of <see cref="MaximumSize"/> property 
        ''' </summary>
        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Overridable ReadOnly Property MaximumSizeResolved() As Size
            Get
                Return Me.ActualMaximumSize
            End Get
        End Property

#End Region 'MaximumSizeResolved

#Region "ActualMinimumSize/ActualMaximumSize"

        ''' <summary>
        ''' Returns the minimum size used when resolving <see cref="MinimumSizeResolved"/>.
        ''' </summary>
        Protected Friend Overridable ReadOnly Property ActualMinimumSize() As Size
            Get
                Return Me.MinimumSize
            End Get
        End Property

        ''' <summary>
        ''' Returns the maximum size used when resolving <see cref="MaximumSizeResolved"/>.
        ''' </summary>
        Protected Friend Overridable ReadOnly Property ActualMaximumSize() As Size
            Get
                Return Me.MaximumSize
            End Get
        End Property

#End Region 'ActualMinimumSize/ActualMaximumSize

#Region "Text"

        ''' <summary>
        ''' Determines what is displayed in the <see cref="DockablePaneBase"/>'s caption.  If <b>Text</b> is empty, the caption displays the empty string (""), but the tab displays the type name of the <b>Control</b>.  If you set <see cref="TextTab"/> and/or <see cref="ToolTipTab"/> and/or <see cref="ToolTipCaption"/>, they override the display of the tab and tooltips in addition to the value of Text.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">If you set <see cref="TextTab"/> and/or <see cref="ToolTipTab"/> and/or <see cref="ToolTipCaption"/>, they override the display of the tab and tooltips in addition to the value of Text.</p>
        ''' </remarks>
        <DefaultValue(""), _
        LocalizedCategory("LC_Appearance"), _
        LocalizedDescription("LD_DockablePaneBase_P_Text"), _
        Localizable(True)> _
        Public Property Text() As String
            Get
                Return _text
            End Get
            Set(ByVal value As String)
                If Me._text = value Then
                    Return
                End If
                Me._text = value
                If Me.Manager IsNot Nothing Then
                    ' The owning tab manager is told the item changed, since Text feeds the tab
                    ' label. ToolTipTab and ToolTipCaption do not dirty the tab.
                    Dim owningTabInfo As TabManagerBase = Me.Manager.GetOwningTabInfo(Me)
                    If owningTabInfo IsNot Nothing Then
                        owningTabInfo.DirtyTabItem(Me, True, True, False)
                    End If
                End If
                Me.PropertyChanged(PropertyIds.Text)
            End Set
        End Property

#End Region 'Text

#Region "TextTab"

        ''' <summary>
        ''' Determines what is displayed in the <see cref="DockablePaneBase"/>'s tab.  If <b>TextTab</b> is empty, the tab displays the type name of the <b>Control</b> in <see cref="Text"></see>.  If you do not set <b>TextTab</b> the value of <b>Text</b> is displayed in the tab.
        ''' </summary>
        ''' <remarks>
        ''' <para class="body">If you set <see cref="Text"/> or <see cref="ToolTipTab"/> or <see cref="ToolTipCaption"/> they override the display of the tab and tooltips in addition to the value of <b>TextTab</b>.</para>
        ''' </remarks>        
        <DefaultValue(DirectCast(Nothing, String)), _
        LocalizedCategory("LC_Appearance"), _
        LocalizedDescription("LD_DockablePaneBase_P_TextTab"), _
        Localizable(True)> _
        Public Property TextTab() As String
            Get
                Return Me._textTab
            End Get
            Set(ByVal value As String)
                If Me._textTab = value Then
                    Return
                End If
                Me._textTab = value
                If Not Me.Manager Is Nothing Then
                    Dim owningTabInfo As TabManagerBase = Me.Manager.GetOwningTabInfo(Me)
                    If Not owningTabInfo Is Nothing Then
                        owningTabInfo.DirtyTabItem(Me, True, True, False)
                    End If
                End If
                Me.PropertyChanged(PropertyIds.TextTab)
            End Set
        End Property

        ''' <summary>
        ''' Returns the resolved value for the <see cref="TextTab"/> property. 
        ''' </summary>
        ''' <remarks>
        ''' <p class="note"><b>Note:</b> If this value is null then the Text is displayed in the tab.</p>
        ''' </remarks>
        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property TextTabResolved() As String
            Get
                ' Only Nothing falls back to Text. An empty TextTab shows as an empty tab.
                Return If(Me.TextTab Is Nothing, Me.Text, Me.TextTab)
            End Get
        End Property

#End Region 'TextTab

#Region "ToolTipTab"

        ''' <summary>
        ''' Determines what is displayed in the ToolTip for the tab representing the pane.  If <b>ToolTipTab</b> is empty, the tooltip displays is not visible.  If you do not set <b>ToolTipTab</b>, the tooltip displays the content of <see cref="Text"/>.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">If you set either <see cref="TextTab"/> or <see cref="Text"/> or <see cref="ToolTipCaption"/>, they override the display of the tooltip in addition to the value of <b>ToolTipTab</b>.</p>
        ''' </remarks>        
        <LocalizedCategory("LC_Appearance"), _
        LocalizedDescription("LD_DockablePaneBase_P_ToolTipTab"), _
        Localizable(True), _
        DefaultValue(DirectCast(Nothing, String))> _
        Public Property ToolTipTab() As String
            Get
                Return Me._toolTipTab
            End Get
            Set(ByVal value As String)
                If Me._toolTipTab = value Then
                    Return
                End If
                Me._toolTipTab = value
                Me.PropertyChanged(PropertyIds.ToolTipTab)
            End Set
        End Property

#End Region 'ToolTipTab

#Region "ToolTipCaption"

        ''' <summary>
        ''' Determines what is displayed in the ToolTip for the caption of the pane.  Setting <see cref="ToolTipTab"/> you override the display of the tooltip in addition caption.
        ''' </summary>
        <LocalizedCategory("LC_Appearance"), _
        LocalizedDescription("LD_DockablePaneBase_P_ToolTipCaption"), Localizable(True), _
        DefaultValue("")> _
        Public Property ToolTipCaption() As String
            Get
                Return Me._toolTipCaption
            End Get
            Set(ByVal value As String)
                If Me._toolTipCaption = value Then
                    Return
                End If
                Me._toolTipCaption = value
                Me.PropertyChanged(PropertyIds.ToolTipCaption)
            End Set
        End Property

#End Region 'ToolTipCaption

#Region "DockedState"

        ''' <summary>
        ''' Determines whether the pane is in the ''Floating'' state or the ''Docked'' state.  Panes are considered to be ''Docked'' when they are within the area of the <see cref="UltraDockManager"/>. A pane is docked to the left or top, or any of the four sides of the <b>UltraDockManager</b> control. Panes are considered to be ''Floating'' when they are within a floating window in the <b>UltraDockManager</b> control.
        ''' </summary>
        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property DockedState() As DockedState
            Get
                ' Throws for any pane not yet inside a DockAreaPane. Pin, Unpin, ToggleDockState
                ' and the pin and menu button checks read this property and share that
                ' precondition.
                Dim dockArea As DockAreaPane = Me.DockAreaPane
                If dockArea Is Nothing Then
                    Throw New NotSupportedException(SR.GetString("LE_V2_Exception_11"))
                End If

                ' Only DockedLocation.Floating counts as floating. Every docked side reports
                ' Docked.
                If dockArea.DockedLocation = Infragistics.Win.UltraWinDock.DockedLocation.Floating Then
                    Return Infragistics.Win.UltraWinDock.DockedState.Floating
                End If

                Return Infragistics.Win.UltraWinDock.DockedState.Docked
            End Get
        End Property

#End Region 'DockedState

#Region "Maximized"

        ''' <summary>
        ''' Determines whether the pane is displayed in a maximized fashion. When maximized the pane will resize to fill all available space in its docked area.
        ''' </summary>
        <DefaultValue(MaximizedDefault), LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_DockablePaneBase_P_Maximized")> _
        Public Property Maximized() As Boolean
            Get
                Return Me._maximized
            End Get
            Set(ByVal value As Boolean)
                If Me._maximized = value Then
                    Return
                End If

                Me._maximized = value

                ' Minimized is cleared on the field directly, so only the Maximized change is
                ' notified. The reverse does not apply: setting Minimized leaves Maximized alone,
                ' and both flags can be true at once.
                If value AndAlso Me._minimized Then
                    Me._minimized = False
                End If

                Me.PropertyChanged(PropertyIds.Maximized)
            End Set
        End Property

#End Region 'Maximized

#Region "MaximizedResolved"

        ''' <summary>
        ''' Gets/Sets the resolved value of <see cref="Maximized"/> property 
        ''' </summary>
        ''' <remarks>
        ''' <p class="note"><b>Note: </b>Getting this value accounts for whether the pane can indeed be maximized. The Maximized property never returns true whenever the pane is parented to a <see cref="ChildPaneStyle.TabGroup"/> or <see cref="ChildPaneStyle.SlidingGroup"/>. In addition, the Maximized property will never be true if <see cref="MinimizedResolved"/> is True.</p>
        ''' <p class="note"><b>Note: </b>Setting this value has no affect. Use the <see cref="Maximized"/> property to set pane maximization.</p>
        ''' </remarks>
        <EditorBrowsable(EditorBrowsableState.Advanced), _
        Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property MaximizedResolved() As Boolean
            Get
                ' Tab and sliding group children never resolve as maximized. A pane that resolves
                ' as minimized is not reported as maximized, even when Maximized is set.
                Select Case Me.PaneStyle
                    Case ChildPaneStyle.TabGroup, ChildPaneStyle.SlidingGroup
                        Return False

                    Case Else
                        Return If(Me.MinimizedResolved, False, Me.Maximized)
                End Select
            End Get

        End Property

#End Region 'MaximizedResolved

#Region "Minimized"

        ''' <summary>
        ''' Determines whether the pane is displayed in a minimized fashion. When minimized the pane will collapse to just display the <see cref="DockablePaneBase"/>'s caption.
        ''' </summary>
        ''' <remarks>
        ''' <p class="note"><b>Note:</b> Exceptions are throw whenever the layout of the UltraDockManager is not valid to minimize the <see cref="DockablePaneBase"/>. For example, a <see cref="DockableControlPane"/> object will not be minimized unless there are at least two visible <b>DockablePaneBase </b> instances within the same <see cref="DockableGroupPane"/>.</p>
        ''' </remarks>
        <DefaultValue(MinimizedDefault), _
        LocalizedCategory("LC_Appearance"), _
        LocalizedDescription("LD_DockablePaneBase_P_Minimized")> _
        Public Property Minimized() As Boolean
            Get
                Return Me._minimized
            End Get
            Set(ByVal value As Boolean)
                If Me._minimized = value Then
                    Return
                End If

                Me._minimized = value
                Me.PropertyChanged(PropertyIds.Minimized)
            End Set
        End Property

#End Region 'Minimized

#Region "MinimizedResolved"

        ''' <summary>
        ''' Gets/Sets the resolved value of the <see cref="Minimized"/> property.
        ''' </summary>
        ''' <remarks>
        ''' <p class="note"><b>Note: </b>The value of the MinimizedResolved property will always be false whenever the <see cref="PaneStyle"/> is <b>TabGroup</b> or <b>SlidingGroup</b>.</p>
        ''' <p class="note"><b>Note: </b>Setting this value has no affect. Use the <see cref="Minimized"/> property to set pane minimization.</p>
        ''' </remarks>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
        EditorBrowsable(EditorBrowsableState.Advanced), _
        Browsable(False)> _
        Public ReadOnly Property MinimizedResolved() As Boolean
            Get
                Select Case Me.PaneStyle
                    Case ChildPaneStyle.TabGroup, ChildPaneStyle.SlidingGroup
                        Return False

                    Case Else
                        Dim parentPane As DockableGroupPane = Me.Parent
                        If parentPane IsNot Nothing Then
                            ' Inside a group the parent decides, so Minimized alone is not enough.
                            ' Only a pane without a parent reports the raw flag.
                            Return parentPane.IsPaneMinimized(Me)
                        End If
                        Return Me.Minimized
                End Select

            End Get

        End Property

#End Region 'MinimizedResolved

#Region "NestDepth"

        ''' <summary>
        ''' Returns the depth of the pane within its containing <see cref="UltraDockManager"/>.
        ''' </summary>
        ''' <remarks>
        ''' <p class="note"><b>Note:</b> This will return 0 for those panes that are children of the <b>UltraDockManager</b>.</p>
        ''' </remarks>
        <Browsable(False)> _
        Public ReadOnly Property NestDepth() As Integer
            Get
                ' Each ancestor group adds 1. Example: a pane whose parent also has a parent has
                ' depth 2.
                If Me.Parent Is Nothing Then
                    Return 0
                Else
                    Return Me.Parent.NestDepth + 1
                End If
            End Get
        End Property

#End Region 'NestDepth

#Region "ActualSize"

        ''' <summary>
        ''' Returns the actual size of the pane as returned by the <see cref="DockablePaneBase.Element"/> (<see cref="PaneUIElement"/>)
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property ActualSize() As Size
            Get
                Dim paneElement As UIElement = Me.Element

                ' Before UI elements exist, or without a Manager, the result is Size.Empty rather
                ' than Size.
                If paneElement Is Nothing Then
                    Return Size.Empty
                End If

                Dim rect As Rectangle = paneElement.Rect
                Return rect.Size
            End Get
        End Property

#End Region 'ActualSize

#Region "ParentDocked"

        ''' <summary>
        ''' Represents the parent <see cref="DockableGroupPane"/> for the pane if the pane is current in the <see cref="DockedState.Docked"/> state.
        ''' </summary>
        ''' <remarks>
        ''' <p class="note"><b>Note:</b> This property may be different than the Parent property and will not be null (nothing in Visual Basic) if this pane was within a DockableGroupPane before being unpinned.</p>
        ''' </remarks>
        <Browsable(False)> _
        Public ReadOnly Property ParentDocked() As DockableGroupPane
            Get
                ' The parent is resolved by id and cached. A Manager is required whenever the
                ' stored id is not Guid.Empty. If the id names no group pane, TryCast leaves the
                ' cache empty and the lookup repeats on the next read.
                If Me._parentDocked Is Nothing AndAlso Me.ParentDockedId <> Guid.Empty Then
                    Me._parentDocked = TryCast(Me.Manager.PaneFromId(Me.ParentDockedId), DockableGroupPane)
                End If

                Return Me._parentDocked
            End Get
        End Property

#End Region 'ParentDocked

#Region "ParentFloating"

        ''' <summary>
        ''' Represents the parent <see cref="DockableGroupPane"/> for the pane if the pane is current in the <see cref="DockedState.Floating"/> state.
        ''' </summary>
        ''' <remarks>
        ''' <p class="note"><b>Note:</b> Set this property if you want to change the parent DockableGroupPane before calling <see cref="DockablePaneBase.Float()"/>. Setting the property takes place inside the the call to <see cref="DockablePaneBase.Float()"/>.</p>
        ''' </remarks>
        <Browsable(False)> _
        Public ReadOnly Property ParentFloating() As DockableGroupPane
            Get
                If Me._parentFloating Is Nothing AndAlso Me.ParentFloatingId <> Guid.Empty Then
                    Me._parentFloating = TryCast(Me.Manager.PaneFromId(Me.ParentFloatingId), DockableGroupPane)
                End If
                Return Me._parentFloating
            End Get
        End Property

#End Region 'ParentFloating

#Region "IsInitialized"

        ''' <summary>
        ''' Indicates whether the pane has been initialized.
        ''' </summary>
        <Browsable(False)> _
        Public ReadOnly Property IsInitialized() As Boolean
            Get
                Return Me._initialized
            End Get
        End Property

#End Region 'IsInitialized

#Region "Size"

        ''' <summary>
        ''' Represents the size of the pane.
        ''' </summary>
        <Browsable(False)> _
        Public Property Size() As Size
            Get
                ' Each dimension still at the -1 sentinel is replaced separately from
                ' DefaultPaneSize. Example: a stored (-1, 250) reads as (100, 250) with the base
                ' class DefaultPaneSize.
                Dim result As Size = Me._size

                If result.Width = DockablePaneBase.DefaultSize.Width Then
                    result.Width = Me.DefaultPaneSize.Width
                End If

                If result.Height = DockablePaneBase.DefaultSize.Height Then
                    result.Height = Me.DefaultPaneSize.Height
                End If

                Return result
            End Get
            Set(ByVal value As Size)
                ' Any part below -1 becomes 0. Exactly -1 is kept, because -1 means "use
                ' DefaultPaneSize" for that dimension. Example: (-5, 200) is stored as (0, 200).
                If value.Width < -1 Then
                    value.Width = 0
                End If

                If value.Height < -1 Then
                    value.Height = 0
                End If

                ' ProcessPaneSize writes _size only while ShouldUpdateSizeField is true. The flag
                ' is forced on for this public setter and then put back, so internal layout passes
                ' that leave it off can change the display size without overwriting the size set
                ' here.
                Dim oldShouldUpdate As Boolean = Me.ShouldUpdateSizeField
                Me.ShouldUpdateSizeField = True
                Me.ProcessPaneSize(True, value)
                Me.ShouldUpdateSizeField = oldShouldUpdate

                Me.PropertyChanged(PropertyIds.Size)
            End Set
        End Property

        ''' <summary>
        ''' Returns a boolean value indicating whether Size should be serialized.
        ''' </summary>
        Protected Function ShouldSerializeSize() As Boolean
            ' This compares the resolved Size, where each -1 part has already been replaced from
            ' DefaultPaneSize. GetObjectData writes the raw _size field.
            Return Me.Size <> DockablePaneBase.DefaultSize
        End Function

        ''' <summary>
        ''' Resets the value of the Size property to its default state.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetSize()
            Me.Size = DockablePaneBase.DefaultSize
        End Sub

#End Region 'Size

#End Region 'Public

#Region "Internal"

        Protected Friend ReadOnly Property InternalId() As Guid
            Get
                Return Me._internalId
            End Get
        End Property

        Friend ReadOnly Property InternalIdString() As String
            Get
                ' Cache the string instead of converting the id every time it is read.
                If Me._internalIdString Is Nothing Then
                    Me._internalIdString = Me._internalId.ToString()
                End If

                Return Me._internalIdString
            End Get
        End Property

        Friend ReadOnly Property ParentDockedIndex() As Integer
            Get
                Return Me.dockedParentIndex
            End Get
        End Property

        Friend ReadOnly Property ParentFloatingIndex() As Integer
            Get
                Return Me.floatingParentIndex
            End Get
        End Property

        Friend ReadOnly Property ParentDockedId() As Guid
            Get
                ' Once the parent pane is cached, its own id takes priority over the id read from
                ' the stream.
                If Me._parentDocked Is Nothing Then
                    Return Me.serializedDockedParentId
                End If

                Return Me._parentDocked.InternalId
            End Get
        End Property

        Friend ReadOnly Property ParentFloatingId() As Guid
            Get
                If Me._parentFloating Is Nothing Then
                    Return Me.serializedFloatingParentId
                End If

                Return Me._parentFloating.InternalId
            End Get
        End Property

        ''' <summary>
        ''' Sets both the cached pane and the stored id, so ParentFloatingId stays consistent with
        ''' ParentFloating. Nothing clears both.
        ''' </summary>
        Friend Sub SetParentFloating(ByVal pane As DockableGroupPane)
            Me._parentFloating = pane

            If pane Is Nothing Then
                Me.serializedFloatingParentId = Guid.Empty
                Return
            End If

            Me.serializedFloatingParentId = pane.InternalId
        End Sub

        Friend Sub SetParentDocked(ByVal pane As DockableGroupPane)
            Me._parentDocked = pane

            If pane Is Nothing Then
                Me.serializedDockedParentId = Guid.Empty
                Return
            End If

            Me.serializedDockedParentId = pane.InternalId
        End Sub

        Friend ReadOnly Property HasParent() As Boolean
            Get
                Return Not Me.Parent Is Nothing
            End Get
        End Property

        Protected Friend Overridable ReadOnly Property IsUnpinned() As Boolean
            Get
                Return False
            End Get
        End Property

        Friend ReadOnly Property PaneStyle() As ChildPaneStyle
            Get
                ' Unpinned panes and MDI-child panes count as vertical splits whatever their
                ' parent's style. A pane with no parent counts as a horizontal split.
                If Me.IsUnpinned Then
                    Return ChildPaneStyle.VerticalSplit
                End If

                If Me.IsVisibleInMdiChild Then
                    Return ChildPaneStyle.VerticalSplit
                End If

                If Me.Parent Is Nothing Then
                    Return ChildPaneStyle.HorizontalSplit
                End If

                Return Me.Parent.ChildPaneStyle
            End Get
        End Property

        Friend ReadOnly Property CaptionLocation() As Location
            Get
                ' Without resolved group settings the location is Default. Unpinned panes always
                ' put the caption on top. A minimized pane puts it on the left in a vertical split
                ' and on the top in a horizontal split.
                Dim groupSettings As GroupSettingsResolved = Me.ParentGroupSettingsResolved

                If groupSettings Is Nothing Then
                    Return Location.[Default]
                End If

                ' In this class ParentGroupSettingsResolved is Nothing when there is no parent, so
                ' the check above has already returned. This branch is reached only when an
                ' override supplies settings.
                If Me.Parent Is Nothing Then
                    Return groupSettings.CaptionLocation
                End If

                If Me.IsUnpinned Then
                    Return Location.Top
                End If

                Select Case Me.PaneStyle
                    Case ChildPaneStyle.VerticalSplit
                        If Me.MinimizedResolved Then
                            Return Location.Left
                        End If
                    Case ChildPaneStyle.HorizontalSplit
                        If Me.MinimizedResolved Then
                            Return Location.Top
                        End If
                End Select

                Return groupSettings.CaptionLocation
            End Get
        End Property

        Protected Friend Overridable ReadOnly Property ParentGroupSettingsResolved() As GroupSettingsResolved
            Get
                If Me.Parent IsNot Nothing Then
                    Return Me.Parent.GroupSettingsResolved
                End If

                Return Nothing
            End Get
        End Property

        Protected Friend Overridable ReadOnly Property Metrics() As PaneMetrics
            Get
                If Me._metrics Is Nothing Then
                    Me._metrics = New PaneMetrics(Me)
                End If

                Return Me._metrics
            End Get
        End Property

        Friend ReadOnly Property HasVerticalCaption() As Boolean
            Get
                ' Only an explicit False rules out a vertical caption; Default still goes on to
                ' check the location.
                If Me.SettingsResolved.ShowCaption = DefaultableBoolean.[False] Then
                    Return False
                End If

                Dim captionLoc As Location = Me.CaptionLocation
                Return captionLoc = Location.Left OrElse captionLoc = Location.Right
            End Get
        End Property

        Friend ReadOnly Property HasVerticalSlidingGroupButton() As Boolean
            Get
                ' Only sliding group children have the button. It is vertical only when the
                ' parent's SlidingGroupOrientation is Vertical.
                If Me.PaneStyle <> ChildPaneStyle.SlidingGroup Then
                    Return False
                End If

                Dim groupSettings As GroupSettingsResolved = Me.ParentGroupSettingsResolved

                If groupSettings Is Nothing Then
                    Return False
                End If

                Return groupSettings.SlidingGroupOrientation = DefaultableOrientation.Vertical
            End Get
        End Property

        Friend ReadOnly Property Tab() As Infragistics.Win.UltraWinTabs.ITabItem
            Get
                Return Me
            End Get
        End Property

        Friend ReadOnly Property IsAncestorClosed() As Boolean
            Get
                ' Any closed ancestor makes this true, whatever the pane's own Closed value.
                Dim ancestor As DockableGroupPane = Me.Parent

                While ancestor IsNot Nothing
                    If ancestor.Closed Then
                        Return True
                    End If

                    ancestor = ancestor.Parent
                End While

                Return False
            End Get
        End Property

        Friend Property IsBeingRepositioned() As Boolean
            Get
                Return Me._isBeingRepositioned
            End Get
            Set(ByVal value As Boolean)
                Me._isBeingRepositioned = value
            End Set
        End Property

        Friend ReadOnly Property DockedSize() As Size
            Get
                Return Me._dockedSize
            End Get
        End Property

        Friend ReadOnly Property FloatingSize() As Size
            Get
                Return Me._floatingSize
            End Get
        End Property

        Friend ReadOnly Property IsVisibleInUnpinnedTabArea() As Boolean
            Get
                If Not Me.IsUnpinned Then
                    Return False
                End If

                If Me.IsVisibleInMdiChild Then
                    Return False
                End If

                Return Not Me.Closed
            End Get
        End Property

        Friend ReadOnly Property IsVisibleInDockArea() As Boolean
            Get
                If Me.IsUnpinned Then
                    Return False
                End If

                If Me.Closed OrElse Me.IsAncestorClosed Then
                    Return False
                End If

                If Me.IsVisibleInMdiChild Then
                    Return False
                End If

                Return True
            End Get
        End Property

        Friend ReadOnly Property IsVisibleInMdiChild() As Boolean
            Get
                Dim controlPane As DockableControlPane = TryCast(Me, DockableControlPane)

                If controlPane Is Nothing Then
                    Return False
                End If

                If Not controlPane.IsMdiChild Then
                    Return False
                End If

                Return Not Me.Closed
            End Get
        End Property

        ' Indicates that the size fields should be set.
        Friend Property ShouldUpdateSizeField() As Boolean
            Get
                Return Me._shouldUpdateSizeField
            End Get
            Set(ByVal value As Boolean)
                Me._shouldUpdateSizeField = value
            End Set
        End Property

        Friend ReadOnly Property ContentsAreaSize() As Size
            Get
                Return Me._contentsAreaSize
            End Get
        End Property

#End Region 'Internal

#Region "Protected"

        Protected ReadOnly Property IsLayoutSuspended() As Boolean
            Get
                ' Layout counts as suspended when there is no Manager, when the Manager is
                ' suspended, when this pane is suspended, or when any ancestor is. Any one of
                ' these stops layout in ProcessPaneSize.
                If Me.Manager Is Nothing Then
                    Return True
                End If

                If Me.Manager.IsLayoutSuspended Then
                    Return True
                End If

                If Me._suspendPaneLayout Then
                    Return True
                End If

                Return Me.Parent IsNot Nothing AndAlso Me.Parent.IsLayoutSuspended
            End Get
        End Property

        Protected Overridable ReadOnly Property DefaultPaneSize() As Size
            Get
                Return DockablePaneBase.DefaultResolvedSize
            End Get
        End Property

        Protected Friend Overridable ReadOnly Property ContentsMargins() As Margins
            Get
                Dim result As Margins = New Margins()
                Dim resolved As PaneSettingsResolved = Me.SettingsResolved

                ' The caption or sliding group button area counts only when ShowCaption resolves
                ' to True.
                If resolved.ShowCaption = DefaultableBoolean.[True] Then
                    If Me.PaneStyle = ChildPaneStyle.SlidingGroup Then
                        Dim groupSize As Size = Me.Metrics.SlidingGroupSize

                        If Me.HasVerticalSlidingGroupButton Then
                            result.Left += groupSize.Width
                        Else
                            result.Top += groupSize.Height
                        End If
                    Else
                        Dim captionSize As Size = Me.Metrics.CaptionSize

                        ' A caption on the left or right adds its width to the margin, and one on
                        ' the top or bottom adds its height. Location.Default adds nothing.
                        Select Case Me.CaptionLocation
                            Case Location.Left
                                result.Left += captionSize.Width
                            Case Location.Right
                                result.Right += captionSize.Width
                            Case Location.Top
                                result.Top += captionSize.Height
                            Case Location.Bottom
                                result.Bottom += captionSize.Height
                        End Select
                    End If
                End If

                ' Border widths are added on every side, then the padding. Example: a top caption
                ' 20 high, a 1 pixel border and padding of 2 all round give Left 3, Right 3, Top
                ' 23 and Bottom 3.
                Dim borderWidths As UIElementBorderWidths = DrawUtility.CalculateBorderWidths(resolved.BorderStylePane)
                result.Inflate(borderWidths, System.Windows.Forms.Border3DSide.All)

                result.Left += resolved.PaddingLeft
                result.Right += resolved.PaddingRight
                result.Top += resolved.PaddingTop
                result.Bottom += resolved.PaddingBottom

                Return result
            End Get
        End Property

        ' The size of the pane after any size fixups, pane layout or autosize logic.
        Protected Friend ReadOnly Property DisplaySize() As Size
            Get
                Return Me._displaySize
            End Get
        End Property

#End Region 'Protected

#End Region 'Properties

#Region "Methods"

#Region "Public"

        ''' <summary>
        ''' Resets the pane's properties to their default values.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Overridable Sub Reset()
            ' Reset goes through the public setters, so each change raises its notification.
            ' Setting Closed to False reopens a closed pane through the Manager. ResetSize
            ' restores the -1 sentinel.
            Me.ResetMaximumSize()
            Me.ResetMinimumSize()
            Me.ResetSettings()
            Me.ResetTag()
            Me.ResetKey()
            Me.ResetSize()
            Me.Closed = False
            Me.Maximized = False
            Me.Minimized = False
            ' Text and ToolTipCaption return to empty strings. TextTab and ToolTipTab return to
            ' Nothing, so they again fall back to Text and ToolTipCaption.
            Me.Text = String.Empty
            Me.TextTab = Nothing
            Me.ToolTipCaption = String.Empty
            Me.ToolTipTab = Nothing
        End Sub

        ''' <summary>
        ''' Returns a boolean value indicating whether the pane should be serialized.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Overridable Function ShouldSerialize() As Boolean
            Return True
        End Function

        ''' <summary>
        ''' Serializes the pane's properties.
        ''' </summary>
        ''' <param name="info"></param>
        ''' <param name="context"></param>
        Public Overridable Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            If info Is Nothing Then
                Throw New ArgumentNullException(SR.GetString("LE_V2_Exception_12"))
            End If

            ' Boolean flags are written only when True. A missing entry leaves the field default
            ' of False on load.
            If Me._closed Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "Closed", Me._closed)
            End If

            If Me.ShouldSerializeSettings() Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "Settings", Me._settings)
            End If

            If Me._maximized Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "Maximized", Me._maximized)
            End If

            If Me._minimized Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "Minimized", Me._minimized)
            End If

            If Me.ShouldSerializeMaximumSize() Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "MaximumSize", Me._maximumSize)
            End If

            If Me.ShouldSerializeMinimumSize() Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "MinimumSize", Me._minimumSize)
            End If

            ' Only String.Empty is skipped. Nothing does not equal String.Empty, so a TextTab or
            ' ToolTipTab left at Nothing is still passed to SerializeProperty.
            If Not String.Empty.Equals(Me.Text) Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "Text", Me.Text)
            End If

            If Not String.Empty.Equals(Me.TextTab) Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "TextTab", Me.TextTab)
            End If

            If Not String.Empty.Equals(Me.ToolTipCaption) Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "ToolTipCaption", Me.ToolTipCaption)
            End If

            If Not String.Empty.Equals(Me.ToolTipTab) Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "ToolTipTab", Me._toolTipTab)
            End If

            Me.SerializeTag(info)

            ' Writes the raw _size, which may still hold -1 parts.
            If Me.ShouldSerializeSize() Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "Size", Me._size)
            End If

            ' The id and both parent ids are always written, even when they are Guid.Empty, so the
            ' loaded tree can be relinked by id.
            Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "Id", Me._internalId)
            Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "DockedParentId", Me.ParentDockedId)
            Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "FloatingParentId", Me.ParentFloatingId)

            ' The size remembered for each docked state is written only when one was stored.
            ' Size.Empty means none was stored.
            If Not Me.FloatingSize.IsEmpty Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "FloatingSize", Me.FloatingSize)
            End If

            If Not Me.DockedSize.IsEmpty Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "DockedSize", Me.DockedSize)
            End If

            If Me.ShouldSerializeKey() Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "Key", Me.Key)
            End If
        End Sub

        ''' <summary>
        ''' Closes the <see cref="DockablePaneBase"/>. If the pane is current in the <see cref="DockedState.Docked"/> state, the pane is unpinned. If the <b>DockablePaneBase</b> is a <see cref="DockableControlPane"/>, the <see cref="DockableControlPane.VisibilityChanged"/> event is fired for the control contained in the pane.
        ''' </summary>
        ''' <param name="closeChildPane">Determines if the action should be propagated to the child pane.</param>
        Public Overridable Overloads Sub Close(ByVal closeChildPane As Boolean)
            ' In the base class, closing only sets Closed to True, which hides the controls.
            Me.Closed = True
        End Sub

        ''' <summary>
        ''' Closes the <see cref="DockablePaneBase"/>.  If the pane is currently in the Docked state, the pane is unpinned.
        ''' </summary>
        Public Overloads Sub Close()
            Me.Close(False)
        End Sub

        ''' <summary>
        ''' Displays or enables the <see cref="DockablePaneBase"/> whether or not it is currently contained in an <see cref="DockModule"/>.
        ''' </summary>
        Public Overridable Overloads Sub Show()
            ' check to see if we are unpinned...
            If IsUnpinned Then
                ' Show does nothing for an unpinned pane.
                Return
            End If

            ' this should set the pane visibilty to true
            Me.Closed = False

            Dim parentPane As DockablePaneBase = Me.Parent

            ' show it's parent
            If parentPane IsNot Nothing Then
                ' Each parent is shown in turn, so Show reopens the whole chain of ancestors up to
                ' the top.
                parentPane.Show()
            End If
        End Sub

        ''' <summary>
        ''' If the <see cref="DockablePaneBase"/> is currently docked, calls <see cref="DockablePaneBase.Float()"/>. If the <b>DockablePaneBase</b> is Floating, calls <see cref="DockablePaneBase.Dock(Boolean)"/> with the value of MaintainPreviousState set to true. This method is useful for toggling the <see cref="DockablePaneBase.DockedState"/> of a pane.
        ''' </summary>
        Public Sub ToggleDockState()
            ' A handler can cancel the change through BeforeToggleDockState. Without a Manager no
            ' event fires and the Dock or Float call below throws.
            If Me.Manager IsNot Nothing Then
                Dim args As New CancelablePaneEventArgs(Me)
                Me.Manager.FireEvent(DockManagerEventIds.BeforeToggleDockState, args)

                If args.Cancel Then
                    Return
                End If
            End If

            If Me.Manager IsNot Nothing Then
                Me.Manager.SuspendLayout()
            End If

            ' Set the size field based on the current docked state
            ' so that the sizes don't get mixed up on the change 
            ' of state
            Select Case Me.DockedState
                Case DockedState.Floating

                    ' Only control panes swap _size. Before leaving one state, _size takes the
                    ' size last stored for the target state, so each state keeps its own size. An
                    ' empty stored size leaves _size unchanged.
                    If TypeOf Me Is DockableControlPane Then

                        If Not Me.DockedSize.IsEmpty Then
                            Me._size = Me.DockedSize
                        End If
                    End If

                    Me.Dock(True)

                Case DockedState.Docked

                    If TypeOf Me Is DockableControlPane Then

                        If Not Me.FloatingSize.IsEmpty Then
                            Me._size = Me.FloatingSize
                        End If
                    End If

                    Me.Float(True)
            End Select

            ' Layout resumes before Activate and AfterToggleDockState, so both run against the
            ' final arrangement.
            If Me.Manager IsNot Nothing Then
                Me.Manager.ResumeLayout()
            End If
            Me.Activate()

            Dim finalArgs As PaneEventArgs
            If Me.Manager IsNot Nothing Then

                finalArgs = New PaneEventArgs(Me)
                Me.Manager.FireEvent(DockManagerEventIds.AfterToggleDockState, finalArgs)
            End If
        End Sub

        ''' <summary>
        ''' If the <see cref="DockablePaneBase"/> is currently in the <see cref="DockedState.Floating"/> state or if the intended <see cref="DockedSide"/> is not equal to the side of the <see cref="DockAreaPane"/> the <b>DockablePaneBase</b> is currently docked to, this method calls Dock on the containing <b>DockAreaPane</b>. The behavior of this call is controlled in part by the <see cref="DisplaySize"/> property.
        ''' </summary>
        ''' <param name="side">The side to be docked against</param>
        ''' <returns>The <see cref="DockAreaPane"/> the pane was docked within.</returns>
        ''' <exception cref="System.ArgumentNullException">Thrown when the property Manager is null</exception>
        Public Function Dock(ByVal side As DockedSide) As DockAreaPane
            If Me.Manager Is Nothing Then
                Throw New System.ArgumentNullException(SR.GetString("LE_V2_Exception_13"))
            End If

            ' The pane's DisplaySize, not Size, is passed as the size to dock with.
            Return Me.Manager.DockPane(Me, False, side, Me.DisplaySize)
        End Function

        ''' <summary>
        ''' If the <see cref="DockablePaneBase"/> is currently in the <see cref="DockedState.Floating"/> state or if the intended <see cref="DockedSide.None"/> is not equal to the side of the <see cref="DockAreaPane"/> the pane is currently docked to, this method calls Dock on the containing <see cref="DockAreaPane"/>. The behavior of this call is controlled in part by the <see cref="DisplaySize"/> property.
        ''' </summary>
        ''' <param name="maintainPreviousState">Determines whether the new <see cref="DockAreaPane"/> will be created at the same hierachy at the last time a pane was returned to the docked state.</param>
        ''' <exception cref="System.ArgumentNullException">Thrown when the property Manager is null</exception>
        Public Sub Dock(ByVal maintainPreviousState As Boolean)
            If Me.Manager Is Nothing Then
                Throw New System.ArgumentNullException(SR.GetString("LE_V2_Exception_13"))
            End If

            'store the current activepane -- it will likely be cleared.
            Dim dockManager As UltraDockManager = Me.Manager
            Dim activePane As DockableControlPane = dockManager.ActivePane

            ' A floating pane, or one in no DockAreaPane, docks on the right. A docked pane stays
            ' on its current side.
            Dim s As DockedSide = DockedSide.Right
            If Me.DockAreaPane IsNot Nothing AndAlso Me.DockAreaPane.DockedState <> DockedState.Floating Then
                s = DockAreaPane.DockedLocationToDockedSide(Me.DockAreaPane.DockedLocation)
            End If

            Me.Manager.DockPane(Me, maintainPreviousState, s, Me.DisplaySize)

            'restore the activepane 
            '
            If activePane IsNot Nothing AndAlso DirectCast(dockManager.ControlPanes, KeyedSubObjectsCollectionBase).Contains(activePane) Then
                ' The earlier active pane is activated again only if it still belongs to
                ' ControlPanes after the move.
                activePane.Activate()
            End If
        End Sub

        ''' <summary>
        ''' If the <see cref="DockablePaneBase"/> instance is currently in the <see cref="DockedState.Floating"/> state, calling <b>Float</b> causes the <b>DockablePaneBase</b> to be associated with a <see cref="FloatingWindow"/> at the location specified by the <see cref="FloatingWindowLocation"/> property. This call will cause the ParentFloating property to be set to the containing DockableGroupPane if the value of ParentFloating is currently null (nothing in Visual Basic). The pane will be re-docked pay attention about MaintainPreviousState argument.
        ''' </summary>
        Public Overloads Sub Float()
            Me.Float(False)
        End Sub

        ''' <summary>
        ''' If the <see cref="DockablePaneBase"/> instance is currently in the <see cref="DockedState.Floating"/> state, calling <b>Float</b> causes the <b>DockablePaneBase</b> to be associated with a <see cref="FloatingWindow"/> at the location specified by the <see cref="FloatingWindowLocation"/> property. If the ParentFloating property is unassigned, it will be set to the containing <see cref="DockableGroupPane"/> and will remain until the pane is pinned or the <see cref="UltraDockManager"/> is disposed.
        ''' </summary>
        ''' <param name="maintainPreviousState">Determines whether the new <see cref="FloatingWindow"/> will be created at the same hierachy at the last time a pane was returned to the docked state.</param>
        ''' <remarks>
        ''' <p class="note"><b>Note:</b> Calling <b>Float</b> will have no effect if the pane is already in the <see cref="DockedState.Floating"/> state.</p>
        ''' </remarks>
        Public Overloads Sub Float(ByVal maintainPreviousState As Boolean)
            Me.Float(maintainPreviousState, DockAreaPane.FloatingLocationDefault)
        End Sub

        ''' <summary>
        ''' If the <see cref="DockablePaneBase"/> instance is currently in the <see cref="DockedState.Floating"/> state, calling <b>Float</b> causes the <b>DockablePaneBase</b> to be associated with a <see cref="FloatingWindow"/> at the given location. If the ParentFloating property is unassigned, it will be set to the containing <see cref="DockableGroupPane"/> and will remain until the pane is pinned or the <see cref="UltraDockManager"/> is disposed.
        ''' </summary>
        ''' <param name="maintainPreviousState">Determines whether the new <see cref="FloatingWindow"/> will be created at the same hierachy at the last time a pane was returned to the docked state.</param>
        ''' <param name="point">The location of the new Floating <see cref="FloatingWindow"/></param>
        Public Overloads Sub Float(ByVal maintainPreviousState As Boolean, ByVal point As Point)
            ' The floating window gets the pane's DisplaySize at the given location.
            Me.Float(maintainPreviousState, New Rectangle(point, Me.DisplaySize))
        End Sub

        ''' <summary>
        ''' If the <see cref="DockablePaneBase"/> instance is currently in the <see cref="DockedState.Floating"/> state, calling <b>Float</b> causes the <b>DockablePaneBase</b> to be associated with a <see cref="FloatingWindow"/> at the given location and with the given size. If the ParentFloating property is unassigned, it will be set to the containing <see cref="DockableGroupPane"/> and will remain until the pane is pinned or the <see cref="UltraDockManager"/> is disposed.
        ''' </summary>
        ''' <param name="maintainPreviousState">Determines whether the new <see cref="FloatingWindow"/> will be created at the same hierachy at the last time a pane was returned to the docked state.</param>
        ''' <param name="rect">The location and size of the new floating <see cref="FloatingWindow"/></param>
        Public Overloads Sub Float(ByVal maintainPreviousState As Boolean, ByVal rect As Rectangle)
            If Me.Manager Is Nothing Then
                Throw New System.ArgumentNullException(SR.GetString("LE_V2_Exception_14"))
            End If

            'store the current activepane -- it will likely be cleared.
            Dim dockManager As UltraDockManager = Me.Manager
            Dim activePane As DockableControlPane = dockManager.ActivePane

            Me.Manager.FloatPane(Me, maintainPreviousState, rect)

            'restore the activepane 
            '
            If activePane IsNot Nothing AndAlso DirectCast(dockManager.ControlPanes, KeyedSubObjectsCollectionBase).Contains(activePane) Then
                activePane.Activate()
            End If
        End Sub

        ''' <summary>
        ''' Pins the pane to the outermost removeable <see cref="DockedState.Docked"/> <see cref="DockableGroupPane"/>.
        ''' </summary>
        Public Overridable Sub Pin()
            ' The base class only checks the state: a floating pane cannot be pinned. DockedState
            ' itself throws for a pane outside any DockAreaPane.
            If Me.DockedState = DockedState.Floating Then
                Throw New NotSupportedException(SR.GetString("LE_V2_Exception_15"))
            End If
        End Sub

        ''' <summary>
        ''' Unpins the pane if it's <see cref="DockedState"/> is <see cref="DockedState.Docked"/>.
        ''' </summary>
        Public Overridable Sub Unpin()
            ' Applies the same state check as Pin.
            If Me.DockedState = DockedState.Floating Then
                Throw New NotSupportedException(SR.GetString("LE_V2_Exception_15"))
            End If
        End Sub

        ''' <summary>
        ''' Repositions the child pane within its parent group pane.
        ''' </summary>
        ''' <param name="newGroup">The <see cref="DockableGroupPane"/> to move this pane to.</param>
        ''' <remarks>
        ''' <p class="note">When option explicit is off, using this method causes an overload resolution failure in VB.Net. This method has been replaced by the <see cref="RepositionToGroup(DockableGroupPane)"/> method. This method will be removed in a future version of the control.</p>
        ''' </remarks>
        <Obsolete("When option explicit is off, using this method causes an overload resolution failure in VB.Net. This method has been replaced by the RepositionToGroup method. This method will be removed in a future version of the control. The new method is 'RepositionToGroup( DockableGroupPane )'.", False), EditorBrowsable(EditorBrowsableState.Never)> _
        Public Sub Reposition(ByVal newGroup As DockableGroupPane)
            Me.RepositionToGroup(newGroup, newGroup.Panes.Count)
        End Sub

        ''' <summary>
        ''' Repositions the child pane within its parent group pane.
        ''' </summary>
        ''' <param name="newGroup">The <see cref="DockableGroupPane"/> to move this pane to.</param>
        ''' <param name="newIndex">Index of this pane within the newGroup.Panes collection.</param>
        ''' <remarks>
        ''' <p class="note"><b>Note:</b> The <b>DockableGroupPane</b> represented in newGroup must be a descendent of <b>DockablePaneBase</b>, and can not be the parent </p>
        ''' <p class="note">When option explicit is off, using this method causes an overload resolution failure in VB.Net. This method has been replaced by the <see cref="RepositionToGroup(DockableGroupPane, Integer)"/> method. This method will be removed in a future version of the control.</p>
        ''' </remarks>
        <Obsolete("When option explicit is off, using this method causes an overload resolution failure in VB.Net. This method has been replaced by the RepositionToGroup method. This method will be removed in a future version of the control. The new method is 'RepositionToGroup( DockableGroupPane, Integer )'.", False), EditorBrowsable(EditorBrowsableState.Never)> _
        Public Sub Reposition(ByVal newGroup As DockableGroupPane, ByVal newIndex As Integer)
            Me.RepositionToGroup(newGroup, newIndex)
        End Sub

        ''' <summary>
        ''' Repositions the child pane relative to the given pane and PanePosition.
        ''' </summary>
        ''' <param name="relativePane">The pane within the current collection of <see cref="DockablePaneBase"/> elements. Must be a <see cref="DockableControlPane"/> or a <see cref="DockableGroupPane"/>.</param>
        ''' <param name="relationship">Specifies the pane to obtain the <see cref="DockableGroupPane"/> and index from.</param>
        ''' <remarks>
        ''' <p class="note">When option explicit is off, using this method causes an overload resolution failure in VB.Net. This method has been replaced by the <see cref="RepositionToPane"/> method. This method will be removed in a future version of the control.</p>
        ''' </remarks>
        <Obsolete("When option explicit is off, using this method causes an overload resolution failure in VB.Net. This method has been replaced by the RepositionToPane method. This method will be removed in a future version of the control. The new method is 'RepositionToPane( DockablePaneBase, PanePosition )'.", False), EditorBrowsable(EditorBrowsableState.Never)> _
        Public Sub Reposition(ByVal relativePane As DockablePaneBase, ByVal relationship As PanePosition)
            Me.RepositionToPane(relativePane, relationship)
        End Sub

        ''' <summary>
        ''' Repositions the child pane as the last child pane of the group pane to which it belongs.
        ''' </summary>
        ''' <param name="newGroup">Group pane to parent the child pane to</param>
        Public Sub RepositionToGroup(ByVal newGroup As DockableGroupPane)
            If newGroup Is Nothing Then
                Throw New ArgumentNullException(SR.GetString("LE_V2_Exception_58"))
            End If

            ' Appends the pane at the end, because the index equals the current pane count.
            Me.RepositionToGroup(newGroup, newGroup.Panes.Count)
        End Sub

        ''' <summary>
        ''' Repositions the child pane to the specified index in the specified group pane.
        ''' </summary>
        ''' <param name="newGroup">Group pane to parent the child pane to</param>
        ''' <param name="newIndex">Index of the child pane within the collection of group pane</param>
        Public Sub RepositionToGroup(ByVal newGroup As DockableGroupPane, ByVal newIndex As Integer)
            ' The checks run in this order, so a DockAreaPane is rejected before newGroup is
            ' examined. A missing Manager is reported only after the target passes CanParentTo.
            If TypeOf Me Is DockAreaPane Then
                Throw New NotSupportedException(SR.GetString("LE_V2_Exception_59"))
            End If

            If (newGroup Is Nothing) Then
                Throw New ArgumentNullException(SR.GetString("LE_V2_Exception_58"))
            End If

            If Not Me.CanParentTo(newGroup) Then
                Throw New NotSupportedException(SR.GetString("LE_V2_Exception_60"))
            End If

            Dim mgr As UltraDockManager = Me.Manager

            If mgr Is Nothing Then
                Throw New System.ArgumentNullException(SR.GetString("LE_V2_Exception_13"))
            End If

            ' Layout is resumed in Finally, so a failing MovePanes does not leave the Manager
            ' suspended.
            mgr.SuspendLayout()
            Try

                mgr.MovePanes(Me, newGroup, newIndex, False)

            Finally
                mgr.ResumeLayout()
            End Try
        End Sub

        ''' <summary>
        ''' Repositions the child pane relative to the given pane and PanePosition.
        ''' </summary>
        ''' <param name="relativePane"></param>
        ''' <param name="relationship"></param>
        Public Sub RepositionToPane(ByVal relativePane As DockablePaneBase, ByVal relationship As PanePosition)
            If relativePane Is Nothing Then
                Throw New ArgumentNullException(SR.GetString("LE_V2_Exception_61"))
            End If

            ' SameGroup means moving into relativePane itself, which therefore has to be a group.
            If relationship = PanePosition.SameGroup Then
                If Not TypeOf relativePane Is DockableGroupPane Then
                    Throw New NotSupportedException(SR.GetString("LE_V2_Exception_62"))
                End If

                Me.RepositionToGroup(CType(relativePane, DockableGroupPane))
                Return
            Else

                If TypeOf relativePane Is DockAreaPane OrElse TypeOf Me Is DockAreaPane Then
                    Throw New NotSupportedException(SR.GetString("LE_V2_Exception_63"))
                End If
            End If

            Dim group As DockableGroupPane = relativePane.Parent

            If group Is Nothing Then
                Throw New NotSupportedException(SR.GetString("LE_V2_Exception_64"))
            End If

            Dim paneIndex As Integer

            Select Case relationship
                Case PanePosition.First
                    Me.RepositionToGroup(group, 0)

                Case PanePosition.Last
                    Me.RepositionToGroup(group)

                Case PanePosition.Next, PanePosition.Previous
                    ' Previous inserts at relativePane's own index, ahead of it, and Next inserts
                    ' one place after it. Example: with relativePane at index 2, Previous gives 2
                    ' and Next gives 3.
                    paneIndex = group.Panes.IndexOf(DirectCast(relativePane, IKeyedSubObject))

                    If relationship = PanePosition.Next Then
                        paneIndex += 1
                    End If

                    Me.RepositionToGroup(group, paneIndex)
            End Select
        End Sub

        ''' <summary>
        ''' Initializes the values for the pane from the specified object.
        ''' </summary>
        ''' <param name="source">The source object to initialize from.</param>
        ''' <param name="categories">Indicates what properties should be copied.</param>
        Protected Friend Overridable Sub InitializeFrom(ByVal source As DockablePaneBase, ByVal categories As PropertyCategories)
            ' Settings are copied only when the source has non-default settings. Otherwise this
            ' pane's own non-default settings are reset, so the result matches the source either
            ' way.
            If categories = PropertyCategories.None Then
                Return
            End If

            'copy over the settings
            If (PropertyCategories.Settings And categories) <> 0 Then
                If source.HasSettings AndAlso source.ShouldSerializeSettings Then
                    Me.Settings.InitializeFrom(source.Settings)
                Else
                    If Me.ShouldSerializeSettings() Then
                        Me._settings.Reset()
                    End If
                End If
            End If

            ' Fields are copied directly, bypassing the setters: no notifications, no HideControls
            ' and no tab dirtying. Key, ids, parents and Manager are not copied.
            If (PropertyCategories.General And categories) <> 0 Then
                Me._closed = source._closed
                Me._maximized = source._maximized
                Me._maximumSize = source._maximumSize
                Me._minimized = source._minimized
                Me._minimumSize = source._minimumSize
                Me._size = source._size
                Me._text = source._text
                Me._textTab = source._textTab
                Me._toolTipCaption = source._toolTipCaption
                Me._toolTipTab = source._toolTipTab
                Me._displaySize = source._displaySize
                ' Tag is copied only when the source would serialize it. Otherwise this pane keeps
                ' its current Tag.
                If source.ShouldSerializeTag() Then
                    Me.tagValue = source.Tag
                End If
            End If
        End Sub

        ''' <summary>
        ''' Processes Execute commands
        ''' </summary>
        ''' <param name="button">Button Identifier.</param>
        ''' <param name="buttonElem">Source button element</param>
        Friend Sub ProcessButtonClick(ByVal button As PaneButton, ByVal buttonElem As PaneCaptionButtonUIElement)
            Select Case button
                Case PaneButton.Close
                    Dim pane As DockablePaneBase
                    ' For a tab or sliding group child, CloseButtonBehavior.CloseTabGroup closes
                    ' the parent group instead of the pane.
                    If Me.Parent IsNot Nothing _
                        AndAlso (Me.Parent.ChildPaneStyle = ChildPaneStyle.TabGroup OrElse Me.Parent.ChildPaneStyle = ChildPaneStyle.SlidingGroup) _
                        AndAlso Me.ParentGroupSettingsResolved IsNot Nothing _
                        AndAlso Me.ParentGroupSettingsResolved.CloseButtonBehavior = CloseButtonBehavior.CloseTabGroup Then
                        pane = Me.Parent
                    Else
                        pane = Me
                    End If
                    pane.Close(True)

                Case PaneButton.Minimize
                    Me.Minimized = Not Me.Minimized

                Case PaneButton.Maximize
                    ' If its minimized and maximized, then on the first
                    ' click restore the minimized state.
                    If Me.Minimized AndAlso Me.Maximized Then
                        Me.Minimized = False
                        Return
                    End If

                    Me.Maximized = Not Me.Maximized

                Case PaneButton.Pin
                    Dim pane As DockablePaneBase
                    ' PinButtonBehavior.PinTabGroup sends the pin action to the parent group. The
                    ' pinned test below still reads this pane, not the chosen one.
                    If Me.Parent IsNot Nothing _
                        AndAlso (Me.Parent.ChildPaneStyle = ChildPaneStyle.TabGroup OrElse Me.Parent.ChildPaneStyle = ChildPaneStyle.SlidingGroup) _
                        AndAlso Me.ParentGroupSettingsResolved IsNot Nothing _
                        AndAlso Me.ParentGroupSettingsResolved.PinButtonBehavior = PinButtonBehavior.PinTabGroup Then
                        pane = Me.Parent
                    Else
                        pane = Me
                    End If

                    If Me.IsUnpinned Then
                        pane.Pin()
                    Else
                        ' A floating pane has no pin action, so the Pin button throws while
                        ' floating.
                        Select Case Me.DockedState
                            Case DockedState.Docked
                                pane.Unpin()
                            Case DockedState.Floating
                                Throw New NotSupportedException(SR.GetString("LE_V2_Exception_16"))
                        End Select
                    End If

                Case PaneButton.Menu
                    If buttonElem IsNot Nothing AndAlso buttonElem.Control IsNot Nothing _
                        AndAlso Me.Manager IsNot Nothing AndAlso Not Me.Manager.ContextMenu Is Nothing AndAlso Not Me.Manager.IsDisposing Then

                        ' The context menu opens at the button's lower-left corner, in the
                        ' coordinates of the button's control.
                        Dim pt As Point = New Point(buttonElem.Rect.Left, buttonElem.Rect.Bottom)
                        Me.Manager.ContextMenu.Show(buttonElem.Control, pt)
                    End If
            End Select
        End Sub

        ' An InitControl method is used for an object to perform its initialization step and set its Manager reference.
        Protected Friend Overridable Sub InitControl(ByVal manager As UltraDockManager)
            ' Passing the same manager again does nothing. A new manager is handed to existing
            ' settings; settings created later get it from the Settings getter.
            If Object.ReferenceEquals(manager, Me._manager) Then
                Return
            End If

            Me._manager = manager

            If Me._settings IsNot Nothing Then
                Me._settings.InitControl(Me._manager)
            End If
        End Sub

        Friend Function CanParentTo(ByVal pane As DockableGroupPane) As Boolean
            If pane Is Nothing Then
                Return False
            End If

            ' Nothing is never a valid parent. Otherwise the target group decides.
            Return pane.CanParent(Me)
        End Function

#End Region 'Public

#Region "Internal"

        Friend Sub Initialized()
            Me._initialized = True
        End Sub

        Friend ReadOnly Property DisplaysButtons() As Boolean
            Get
                ' Unpinned panes show only close and pin. Docked panes may show close, maximize,
                ' minimize and pin. Floating panes never show pin, and a floating DockAreaPane
                ' shows only close.
                If Me.IsUnpinned Then
                    Return Me.ShowButton(PaneButton.Close) OrElse Me.ShowButton(PaneButton.Pin)
                End If

                Select Case Me.DockedState
                    Case DockedState.Docked
                        Return Me.ShowButton(PaneButton.Close) OrElse Me.ShowButton(PaneButton.Maximize) OrElse Me.ShowButton(PaneButton.Minimize) OrElse Me.ShowButton(PaneButton.Pin)

                    Case DockedState.Floating
                        If TypeOf Me Is DockAreaPane Then
                            Return Me.ShowButton(PaneButton.Close)
                        End If

                        Return Me.ShowButton(PaneButton.Close) OrElse Me.ShowButton(PaneButton.Maximize) OrElse Me.ShowButton(PaneButton.Minimize)
                    Case Else
                        Return False
                End Select
            End Get
        End Property

        Friend Function ShowButton(ByVal button As PaneButton) As Boolean
            If Me.Manager Is Nothing Then
                Return False
            End If

            ' Sliding group children never show caption buttons.
            If Me.PaneStyle = Infragistics.Win.UltraWinDock.ChildPaneStyle.SlidingGroup Then
                Return False
            End If

            ' Determine if we have to show disabled buttons and see if the current button is enabled
            If Not Me.Manager.ShowDisabledButtons _
                AndAlso Not Me.IsButtonEnabled(button) Then
                ' With ShowDisabledButtons off, a disabled button is hidden. With it on, a
                ' disabled button is decided by the checks below like any other.
                Return False
            End If

            Select Case button
                Case PaneButton.Close
                    Return Me.Manager.ShowCloseButton

                Case PaneButton.Maximize
                    Return Me.Manager.ShowMaximizeButton AndAlso Not Me.IsUnpinned

                Case PaneButton.Minimize
                    Return Me.Manager.ShowMinimizeButton AndAlso Not Me.IsUnpinned

                Case PaneButton.Pin
                    Return Me.Manager.ShowPinButton AndAlso Not Me.DockedState = Infragistics.Win.UltraWinDock.DockedState.Floating

                Case PaneButton.Menu
                    Return Me.Manager.ShowMenuButtonResolved AndAlso Not Me.DockedState = Infragistics.Win.UltraWinDock.DockedState.Floating
            End Select
            Return False
        End Function

        ''' <summary>
        ''' Returns a boolean value indicating whether the button is enabled
        ''' </summary>
        Friend Function IsButtonEnabled(ByVal button As PaneButton) As Boolean
            ' The menu button needs a ContextMenu. The close and pin buttons need an explicit True
            ' from the resolved settings, and pin is off while floating.
            If Me.Manager Is Nothing Then
                Return False
            End If

            Dim grpPane As DockableGroupPane
            Select Case button
                Case PaneButton.Menu
                    Return Me.Manager IsNot Nothing AndAlso Not Me.Manager.ContextMenu Is Nothing

                Case PaneButton.Close
                    Return Me.SettingsResolved.AllowClose = DefaultableBoolean.[True]

                Case PaneButton.Pin
                    If Me.DockedState = Infragistics.Win.UltraWinDock.DockedState.Floating Then
                        Return False
                    End If

                    Return Me.SettingsResolved.AllowPin = DefaultableBoolean.[True]

                Case PaneButton.Maximize
                    ' A pane with no parent group can never be maximized.
                    grpPane = Me.Parent
                    ' we do not get 'Maximize' button for top level pane
                    If grpPane Is Nothing Then
                        Return False
                    End If

                    ' we do not get 'Maximize' button for pane with 'Maximize-disallowed' flag.
                    If Me.SettingsResolved.AllowMaximize = DefaultableBoolean.[False] Then
                        Return False
                    End If

                    ' there is 'Maximized' ('Restore') button for such pane
                    If (Me.Maximized) Then
                        ' Unless AllowMaximize is False, an already maximized pane keeps the
                        ' button enabled so it can be restored. This is checked before
                        ' CanMaximizePane and the sibling checks.
                        Return True
                    End If

                    ' we do not get 'Maximize' button for pane in which one may not have 'Maximized state'.
                    If Not grpPane.CanMaximizePane(Me) Then
                        Return False
                    End If

                    ' we do not get 'Maximize' button for pane in which all other is 'Minimized' already or 'Maximized' state is not supported.
                    For Each paneInGroup As DockablePaneBase In grpPane.Panes
                        ' Maximizing needs at least one other visible sibling that is not
                        ' minimized. A pane alone in its group cannot be maximized.
                        If paneInGroup IsNot Me AndAlso paneInGroup.IsVisibleInDockArea AndAlso Not paneInGroup.Minimized Then
                            Return True
                        End If
                    Next

                    Return False
                Case PaneButton.Minimize

                    grpPane = Me.Parent

                    ' we do not get 'Minimize' button for single visible pane
                    If grpPane Is Nothing Then
                        Return False
                    End If

                    ' Minimizing needs at least two visible panes in the group, a PaneStyle other
                    ' than TabGroup, an explicit AllowMinimize of True, and no visible maximized
                    ' sibling. AllowMaximize, by contrast, is blocked only by an explicit False.
                    If grpPane.Panes.GetVisibleCount() < 2 Then
                        Return False
                    End If

                    If Me.PaneStyle = Infragistics.Win.UltraWinDock.ChildPaneStyle.TabGroup Then
                        Return False
                    End If

                    ' we do not get 'Minimize' button for pane with 'Minimize-disallowed' flag.
                    If Me.SettingsResolved.AllowMinimize <> DefaultableBoolean.[True] Then
                        Return False
                    End If

                    ' we do not get 'Minimize' button for pane in which all other is 'Maximized' already or 'Minimized' state is not supported.
                    For Each paneInGroup As DockablePaneBase In grpPane.Panes
                        If paneInGroup IsNot Me AndAlso paneInGroup.IsVisibleInDockArea AndAlso paneInGroup.Maximized Then
                            Return False
                        End If
                    Next

                    Return True
            End Select
            Return False
        End Function

        ''' <summary>
        ''' Returns a boolean value indicating whether we are capturing a cursor movement over the specified button.
        ''' </summary>
        Friend Function IsHotTracking(ByVal area As HotTrackPaneArea) As Boolean
            ' Without a manager nothing is hot tracked.
            If Me._manager Is Nothing Then
                Return False
            End If
            Return Me.Manager.IsHotTracking(Me, area)
        End Function

#Region "AutomaticallyGenerated"

        ''' <summary>
        ''' Specifies whether the pane was automatically displayed as a result of the end user dragging a pane into a dockable location. This property is read by the owning dockable area when the drag sequence completes to know when to restore the 'Closed' state. The problem this property attempts to fix is that holding drag over a pane that was initially closed causes that pane to be first unclosed. When unclosed, it will typically cause the pane to be 'included 'by the dockable area hit testing logic which will therefore keep the drag from annimating to the container of a closed pane. By restoring the closed state back to true and the re-hit testing, the annimation coordinates typically work out as expected.
        ''' </summary>
        Friend Property AutomaticallyGenerated() As Boolean
            Get
                Return Me._automaticallyGenerated
            End Get
            Set(ByVal value As Boolean)
                Me._automaticallyGenerated = value
            End Set
        End Property

#End Region 'AutomaticallyGenerated

#Region "StoreCurrentIndexes"

        ''' <summary>
        ''' Saves the current index values for the children panes based on the current DockedState;
        ''' </summary>
        Friend Sub StoreCurrentIndexes()
            ' A floating pane records its floating index and size. A docked pane records its
            ' docked index and size only when it has a parent; without one, the earlier values
            ' stay.
            If Me.DockAreaPane IsNot Nothing AndAlso Me.DockedState = DockedState.Floating Then
                Me.floatingParentIndex = Me.Index
                Me._floatingSize = Me._size
            Else

                If Me.Parent IsNot Nothing Then
                    Me.dockedParentIndex = Me.Index
                    Me._dockedSize = Me._size
                End If
            End If

            ' Group panes recurse, so one call on a DockAreaPane stores the values for its whole
            ' subtree.
            If TypeOf Me Is DockableGroupPane Then
                For Each pane As DockablePaneBase In CType(Me, DockableGroupPane).Panes
                    pane.StoreCurrentIndexes()
                Next
            End If
        End Sub

#End Region 'StoreCurrentIndexes

#Region "IsMnemonic"

        Friend Function IsMnemonic(ByVal charCode As Char) As Boolean

            ' Closed panes never match. A pane that is not visible can still match if it is
            ' unpinned.
            If Me.Closed Then
                Return False
            End If

            If Me.IsVisible = False AndAlso Me.IsUnpinned = False Then

                Return False
            End If

            ' Unpinned panes and tab group children match against the tab text. Sliding group
            ' children match against the caption Text. Panes in split groups never match.
            If Me.IsUnpinned Then
                Return System.Windows.Forms.Control.IsMnemonic(charCode, Me.TextTabResolved)
            ElseIf (Me.PaneStyle = ChildPaneStyle.TabGroup) Then
                Return System.Windows.Forms.Control.IsMnemonic(charCode, Me.TextTabResolved)
            ElseIf (Me.PaneStyle = ChildPaneStyle.SlidingGroup) Then
                Return System.Windows.Forms.Control.IsMnemonic(charCode, Me.Text)
            Else
                Return False
            End If
        End Function

#End Region ' IsMnemonic

#Region " ProcessMnemonic "

        Friend Function ProcessMnemonic(ByVal charCode As Char) As Boolean

            ' The result of Activate is not checked, so any matching mnemonic is reported as
            ' handled.
            If False = Me.IsMnemonic(charCode) Then

                Return False
            End If

            ' Now activate the pane
            '
            Me.Activate()
            Return True
        End Function

#End Region ' ProcessMnemonic

#Region "SuspendPaneLayout/ResumePaneLayout"

        ''' <summary>
        ''' This is a plain flag, not a counter, so one ResumePaneLayout ends any number of
        ''' SuspendPaneLayout calls.
        ''' </summary>
        Friend Sub SuspendPaneLayout()
            Me._suspendPaneLayout = True
        End Sub

        Friend Sub ResumePaneLayout()
            Me._suspendPaneLayout = False
        End Sub

#End Region 'SuspendPaneLayout/ResumePaneLayout

        Friend Sub DirtyContainingTabInfo(ByVal [property] As PropertyIds, ByVal propChange As PropChangeInfo)
            If Me.Manager Is Nothing Then
                Return
            End If

            Dim changeType As Utilities.TabManagerChangeType = Utilities.GetTabChangeType(PropertyIds.Settings, propChange)
            ' A change that does not affect the tabs stops here.
            If changeType = Utilities.TabManagerChangeType.None Then
                Return
            End If

            ' The parent group's tab info is dirtied. An unpinned pane also dirties the tab
            ' manager that owns it.
            If Me.Parent IsNot Nothing Then
                Me.Parent.DirtyTabInfo(changeType, False)
            End If

            If Me.IsUnpinned Then
                Dim tabInfo As TabManagerBase = Me.Manager.GetOwningTabInfo(Me)
                If tabInfo IsNot Nothing Then
                    tabInfo.DirtyTabInfo(changeType)
                End If

            End If
        End Sub

        ''' <summary>
        ''' Sets the size field only, with no layout and no notification.
        ''' </summary>
        Friend Sub InitializeSize(ByVal size As Size)
            Me._size = size
        End Sub

#End Region 'Internal

#Region "Protected"

        ''' <summary>
        ''' Handles processing properties of subobects that have changed.
        ''' </summary>
        ''' <param name="propChange">Collection of properties that have been updated</param>
        Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As Infragistics.Shared.PropChangeInfo)
            ' Notify the sub object of the property change
            If propChange.Source Is Me.Settings Then
                ' Reading Me.Settings in the test above creates the settings object if it does not
                ' exist yet.
                Me.DirtyContainingTabInfo(PropertyIds.Settings, propChange)

                Me.NotifyPropChange(CType(PropertyIds.Settings, System.Enum), propChange)
                Me.InvalidateUIElement()
            End If

            MyBase.OnSubObjectPropChanged(propChange)
        End Sub

        ''' <summary>
        ''' Property change notification occured
        ''' </summary>
        Protected Overridable Sub PropertyChanged(ByVal propId As PropertyIds)
            Me.NotifyPropChange(propId)
        End Sub

        ''' <summary>
        ''' Notification to dirty the element for a pane and its child elements.
        ''' </summary>
        Protected Friend Overridable Sub DirtyUIElement()
            Dim paneElement As UIElement = Me.Element

            If paneElement IsNot Nothing Then
                paneElement.DirtyChildElements(True)
            End If
        End Sub

        ''' <summary>
        ''' Notification to invalidate the element for a pane
        ''' </summary>
        Protected Friend Overridable Sub InvalidateUIElement()
            Dim paneElement As UIElement = Me.Element

            If paneElement IsNot Nothing Then
                paneElement.Invalidate()
            End If
        End Sub

        ''' <summary>
        ''' Invoked after deserialization to connect the pane to its parent's collection.
        ''' </summary>
        Protected Friend Overridable Sub DeserializationCallback(ByVal parentPane As DockableGroupPane)
            ' After deserialization, the link to the parent's Panes is rebuilt through
            ' OnAddedToCollection, so Parent resolves again.
            If parentPane IsNot Nothing Then
                Me.OnAddedToCollection(parentPane.Panes)
            End If
        End Sub

        Protected Overridable Function EnforceMinMax(ByVal requestedSize As Size) As Size
            Dim width As Boolean = True
            Dim height As Boolean = True

            ' A vertical split constrains only the width and a horizontal split only the height.
            ' Any other style returns the request unchanged.
            Select Case Me.PaneStyle
                Case ChildPaneStyle.VerticalSplit
                    height = False
                Case ChildPaneStyle.HorizontalSplit
                    width = False
                Case Else
                    Return requestedSize
            End Select

            Return Me.EnforceMinMax(requestedSize, width, height)
        End Function

        Protected Function EnforceMinMax(ByVal requestedSize As Size, ByVal width As Boolean, ByVal height As Boolean) As Size
            Dim result As Size = requestedSize
            Dim minSize As Size = Me.MinimumSize
            Dim maxSize As Size = Me.MaximumSize

            ' Negative limits, including the -1 default, mean no limit. The minimum is applied
            ' before the maximum.
            If width AndAlso minSize.Width >= 0 AndAlso result.Width < minSize.Width Then
                result.Width = minSize.Width
            End If

            ' The maximum applies only when it is larger than the minimum, so the minimum wins
            ' when the two conflict. Example: minimum width 50, maximum 40 and request 30 give 50;
            ' minimum 50, maximum 150 and request 200 give 150.
            If width AndAlso maxSize.Width >= 0 AndAlso maxSize.Width > minSize.Width AndAlso result.Width > maxSize.Width Then
                result.Width = maxSize.Width
            End If

            If height AndAlso minSize.Height >= 0 AndAlso result.Height < minSize.Height Then
                result.Height = minSize.Height
            End If

            If height AndAlso maxSize.Height >= 0 AndAlso maxSize.Height > minSize.Height AndAlso result.Height > maxSize.Height Then
                result.Height = maxSize.Height
            End If

            Return result
        End Function

        ''' <summary>
        ''' Runs layout again from the stored Size and DisplaySize without applying min/max limits.
        ''' </summary>
        Protected Sub SyncPaneSize()
            Me.InternalProcessPaneSize(False, Me.Size, Me.DisplaySize)
        End Sub

        ''' <summary>
        ''' Records newSize as both the display size and the contents size first, so both are
        ''' current even when layout is suspended and the method returns early. _size is written
        ''' only when ShouldUpdateSizeField is set.
        ''' </summary>
        Protected Friend Sub ProcessPaneSize(ByVal enforceMinMax As Boolean, ByVal newSize As Size)
            If Me._shouldUpdateSizeField Then
                Me._size = newSize
            End If

            Me._displaySize = newSize
            Me._contentsAreaSize = newSize

            If Me.IsLayoutSuspended Then
                Return
            End If

            ' A child with a parent is not laid out on its own. The parent is laid out again from
            ' its own current Size and DisplaySize, and newSize reaches this pane only through the
            ' fields set above.
            If Me.Parent IsNot Nothing Then
                Me.Parent.InternalProcessPaneSize(enforceMinMax, Me.Parent.Size, Me.Parent.DisplaySize)
                Return
            End If

            ' A pane without a parent is its own layout root, so newSize serves as both the
            ' requested and the displayed size.
            Me.InternalProcessPaneSize(enforceMinMax, newSize, newSize)
        End Sub

        ''' <summary>
        ''' Lays out this pane using displaySize as the shown size and newSize as the requested
        ''' size. The contents area starts from the displaySize argument, before any min/max
        ''' adjustment below, and is then reduced by ContentsMargins.
        ''' </summary>
        Protected Friend Overridable Sub InternalProcessPaneSize(ByVal enforceMinMax As Boolean, ByVal newSize As Size, ByVal displaySize As Size)
            Me._displaySize = displaySize
            Me._contentsAreaSize = displaySize

            ' While layout is suspended only the sizes are recorded. Margins are not subtracted
            ' and child panes are not adjusted, so _contentsAreaSize stays equal to displaySize
            ' until a later pass runs unsuspended.
            If Me.IsLayoutSuspended Then
                If Me._shouldUpdateSizeField Then
                    Me._size = newSize
                End If

                Return
            End If

            ' With enforceMinMax the displayed size becomes the clamped newSize, replacing the
            ' displaySize argument. _size follows it only when ShouldUpdateSizeField is set.
            If enforceMinMax Then
                Me._displaySize = Me.EnforceMinMax(newSize)

                If Me._shouldUpdateSizeField Then
                    Me._size = Me._displaySize
                End If
            ElseIf Me._shouldUpdateSizeField Then
                Me._size = newSize
            End If

            ' Example: a displaySize of 200 x 300 with margins Left 3, Right 3, Top 23 and Bottom
            ' 3 leaves a contents area of 194 x 274. Margins larger than the size give negative
            ' values, because nothing here clamps them.
            Dim contentMargins As Margins = Me.ContentsMargins
            Me._contentsAreaSize.Width -= contentMargins.Left + contentMargins.Right
            Me._contentsAreaSize.Height -= contentMargins.Bottom + contentMargins.Top

            ' Children are sized last, after _displaySize and _contentsAreaSize hold their final
            ' values for this pass.
            Me.AdjustChildPaneSize()
        End Sub

        Protected Overridable Sub AdjustChildPaneSize()
        End Sub

#End Region 'Protected

#Region "Overrides"

        Protected Overrides Sub OnRemovedFromCollection(ByVal primaryCollection As Infragistics.Shared.KeyedSubObjectsCollectionBase)
            ' Only a DockablePanesCollection is passed on to the base class as the primary
            ' collection. Parent reads that collection.
            If TypeOf primaryCollection Is DockablePanesCollection Then
                MyBase.OnRemovedFromCollection(primaryCollection)
            End If
        End Sub

        Protected Overrides Sub OnAddedToCollection(ByVal primaryCollection As Infragistics.Shared.KeyedSubObjectsCollectionBase)
            If TypeOf primaryCollection Is DockablePanesCollection Then
                MyBase.OnAddedToCollection(primaryCollection)
            End If
        End Sub

#End Region 'Overrides

#End Region 'Methods

#Region "ISerializable Members"

        Private Sub System_Runtime_Serialization_ISerializable_GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, _
                                                                            ByVal context As System.Runtime.Serialization.StreamingContext) _
                                                                            Implements ISerializable.GetObjectData
            Me.GetObjectData(info, context)
        End Sub

#End Region 'ISerializable Members

#Region "ICloneable Members"

        ''' <summary>
        ''' Creates a copy of the pane
        ''' </summary>
        ''' <returns>A clone of the DockablePaneBase.</returns>
        Private Function System_ICloneable_Clone() As Object Implements ICloneable.Clone

            ' The clone is a new pane of the same kind. InitializeFrom copies only the listed
            ' categories, not Key, ids or parent links.
            Dim paneNew As DockablePaneBase = Me.CreateNewPane()
            Dim props As PropertyCategories = PropertyCategories.General Or PropertyCategories.Settings Or PropertyCategories.GroupSettings Or PropertyCategories.DefaultPaneSettings

            paneNew.InitializeFrom(Me, props)
            Return paneNew

        End Function 'Clone

#End Region ' ICloneable Members

#Region "ITabItem"

#Region "ITabItem Interface Implementation"

        Private ReadOnly Property ITabItem_AllowMoving() As Boolean Implements ITabItem.AllowMoving
            Get
                Return False
            End Get
        End Property

        Private ReadOnly Property ITabItem_Enabled() As Boolean Implements ITabItem.Enabled
            Get
                Return True
            End Get
        End Property

        Private ReadOnly Property ITabItem_FixedWidth() As Integer Implements ITabItem.FixedWidth
            Get
                Return Me.SettingsResolved.TabWidth
            End Get
        End Property

        Private ReadOnly Property ITabItem_HotTrack() As Boolean Implements ITabItem.HotTrack
            Get
                Return True
            End Get
        End Property

        Private ReadOnly Property ITabItem_ImageSize() As Size Implements ITabItem.ImageSize
            Get
                ' Without a Manager, a tab with an image falls back to a 16 x 16 image size.
                If Me.SettingsResolved.HasTabImage Then
                    If Me.Manager IsNot Nothing Then
                        Return Me.Manager.ImageSizeTabResolved
                    Else
                        Return New Size(16, 16)
                    End If
                Else
                    Return Size.Empty
                End If
            End Get
        End Property

        Private ReadOnly Property ITabItem_Index() As Integer Implements ITabItem.Index
            Get
                ' Returns 0, not -1, when the pane has no owning tab manager. When there is one,
                ' its IndexOf result is returned as is.
                If Me.Manager IsNot Nothing Then

                    Dim tabInfo As TabManagerBase = Me.Manager.GetOwningTabInfo(Me)
                    If tabInfo IsNot Nothing Then
                        Return tabInfo.Tabs.IndexOf(Me)
                    End If
                End If
                Return 0
            End Get
        End Property

        ' Resets the tab item's Tag value.
        Friend Sub ResetTabItemTag()
            Me.tabItemTagValue = Nothing
        End Sub

        Private tabItemTagValue As Object = Nothing
        Private Property ITabItem_Tag() As Object Implements ITabItem.Tag
            Get
                Return tabItemTagValue
            End Get
            Set(ByVal value As Object)
                tabItemTagValue = value
            End Set
        End Property

        Private ReadOnly Property ITabItem_Text() As String Implements ITabItem.Text
            Get
                ' The tab shows TextTabResolved, so a TextTab of Nothing shows the caption Text.
                Return Me.TextTabResolved
            End Get
        End Property

        Private ReadOnly Property ITabItem_ToolTipText() As String Implements ITabItem.ToolTipText
            Get
                ' A ToolTipTab of Nothing falls back to ToolTipCaption. An empty ToolTipTab gives
                ' an empty tooltip.
                Return If(Me.ToolTipTab Is Nothing, Me.ToolTipCaption, Me.ToolTipTab)
            End Get
        End Property

        Private ReadOnly Property ITabItem_Visible() As Boolean Implements ITabItem.Visible
            Get
                ' An unpinned pane has a visible tab only if it is an open control pane. Pinned
                ' panes follow IsVisible.
                If True = Me.IsUnpinned Then
                    If TypeOf Me Is DockableControlPane Then
                        If False = CType(Me, DockableControlPane).Closed Then
                            Return True
                        End If
                    End If

                    Return False
                End If

                Return Me.IsVisible
            End Get
        End Property

        ''' <summary>
        ''' Provides access to the reusable <see cref="IDrawString"/> object for the control 
        ''' </summary>
        Private ReadOnly Property ITabItem_DrawString() As IDrawString Implements ITabItem.DrawString
            Get
                ' no reusable drawString (via DrawString or DrawBuffer) is used with this object
                '
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Returns the Appearance of the item according to the state
        ''' </summary>
        Private Sub ITabItem_ResolveAppearance(ByVal state As TabState, ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags) Implements ITabItem.ResolveAppearance
            Me.SettingsResolved.ResolveTabAppearance(appearance, requestedProps, state, True)
        End Sub

        ''' <summary>
        ''' Provides access to the accessible object for the control
        ''' </summary>
        Private ReadOnly Property ITabItem_AccessibilityObject() As System.Windows.Forms.AccessibleObject Implements ITabItem.AccessibilityObject
            Get
                ' no cached accessible object is maintained
                Return Nothing
            End Get
        End Property

#End Region 'ITabItem Interface Implementation

#End Region 'ITabItem

#Region "IDeserializationCallback Members"

#Region "OnDeserializationCallback"

        ''' <summary>
        ''' Handles any processing after deserialization occurs.
        ''' </summary>
        ''' <param name="sender"></param>
        Private Sub System_Runtime_Serialization_IDeserializationCallback_OnDeserialization(ByVal sender As Object) Implements System.Runtime.Serialization.IDeserializationCallback.OnDeserialization
            Me.OnDeserializationCallback()
        End Sub

        ''' <summary>
        ''' Handles any processing after deserialization occurs.
        ''' </summary>
        Protected Overridable Sub OnDeserializationCallback()
            ' Settings restored from the stream did not go through the Settings getter, so the
            ' change handler is attached here instead.
            If Not Me._settings Is Nothing Then
                AddHandler Me._settings.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            ' No layout has run yet after loading, so the display size starts as the stored size,
            ' which may still hold -1 parts.
            Me._displaySize = Me._size
        End Sub

#End Region ' OnDeserializationCallback

#End Region 'IDeserializationCallback Members

#Region "Class PaneMetrics"

        ''' <summary>
        ''' PaneMetrics Class
        ''' </summary>
        Protected Friend Class PaneMetrics

            ''' <summary>
            ''' Padding in pixels added on each side of the caption text for the Office2003 style.
            ''' </summary>
            Friend Shared ReadOnly GRAB_HANDLE_PADDING As Integer = 5

#Region "Private Members"

            Private captionSizeInfo As SizeInfo
            Private groupSizeInfo As SizeInfo

            Private pane As DockablePaneBase = Nothing

#End Region 'Private Members

#Region "Constructor"

            ''' <summary>
            ''' Metrics creates one instance per pane on demand. It subscribes to the pane's own
            ''' events and removes the handlers when the pane is disposed.
            ''' </summary>
            Public Sub New(ByVal pane As DockablePaneBase)
                If pane Is Nothing Then
                    Throw New ArgumentNullException(SR.GetString("LE_V2_Exception_17"))
                End If

                Me.pane = pane
                captionSizeInfo = New SizeInfo()
                groupSizeInfo = New SizeInfo()

                AddHandler Me.pane.SubObjectDisposed, New SubObjectDisposedEventHandler(AddressOf OnSubObjectDisposed)
                AddHandler Me.pane.SubObjectPropChanged, New SubObjectPropChangeEventHandler(AddressOf OnSubObjectPropChange)
            End Sub

#End Region 'Constructor

#Region "Properties"

#Region "CaptionSize"

            ''' <summary>
            ''' Both the caption size and the sliding group size are recomputed on each read. When
            ''' the pane is disposed or has no Manager, the last computed values are returned, which
            ''' start as Size.Empty.
            ''' </summary>
            Public ReadOnly Property CaptionSize() As Size
                Get
                    ' When the size is dirty, (Text/Image/Appearance/Font change, etc...)
                    ' We call this to properly update the text, image and total size

                    UpdateSizeInformation()

                    ' After calling the above, Total size should hold an updated value

                    Return captionSizeInfo.TotalSize

                End Get
            End Property

#End Region 'CaptionSize

#Region "SlidingGroupSize"

            Public ReadOnly Property SlidingGroupSize() As Size
                Get

                    ' When the size is dirty, (Text/Image/Appearance/Font change, etc...)
                    ' We call this to properly update the text, image and total size
                    UpdateSizeInformation()

                    ' After calling the above, Total size should hold an updated value
                    Return groupSizeInfo.TotalSize

                End Get
            End Property

#End Region 'SlidingGroupSize

#End Region 'Properties

#Region "Methods"

            Private Sub OnSubObjectDisposed(ByVal notifier As SubObjectBase)
                RemoveHandler pane.SubObjectDisposed, New SubObjectDisposedEventHandler(AddressOf OnSubObjectDisposed)
                RemoveHandler pane.SubObjectPropChanged, New SubObjectPropChangeEventHandler(AddressOf OnSubObjectPropChange)
            End Sub

            Private Sub OnSubObjectPropChange(ByVal propChange As PropChangeInfo)
                Me.captionSizeInfo.IsDirty = True
                Me.groupSizeInfo.IsDirty = True
            End Sub

            ''' <summary>
            ''' Updates the corresponding height/width for the Group button based on first-level element located in the specified ux.
            ''' If there is no element the default sizes are used.
            ''' </summary>
            Private Sub UpdateSlidingGroupSizeInfo()
                Dim settings As GroupSettingsResolved = Me.pane.ParentGroupSettingsResolved
                Dim isVertical As Boolean = Me.pane.HasVerticalSlidingGroupButton

                Dim appearance As New AppearanceData()
                Dim requestedProps As AppearancePropFlags = AppearancePropFlags.AllRender

                ' only acquire the image/text related properties
                '
                Me.pane.SettingsResolved.ResolveSlidingGroupAppearance(appearance, requestedProps, False, False, False)

                ' The Manager is not Nothing here, because UpdateSizeInformation returns early
                ' without one.
                Dim image As System.Drawing.Image = appearance.GetImage(pane.Manager.ImageList)
                Dim imageSize As Size = Infragistics.Win.ImageAndTextUIElement.CalculateImageSize(image, pane.Manager.ScaleImages, pane.Manager.ImageSizeCaptionResolved, False)
                ' An empty sliding group button still needs the height of a line of text.
                Dim text As String = If(Me.pane.Text Is Nothing OrElse Me.pane.Text.Length = 0, "Wj", Me.pane.Text)
                Dim associatedControl As System.Windows.Forms.Control = Me.GetAssociatedControl()

                ' Without a control to measure with, the previous sizes are kept.
                If associatedControl Is Nothing Then

                    Return
                End If

                Dim textSize As Size = Infragistics.Win.ImageAndTextUIElement.CalculateTextSize(text, System.Drawing.Text.HotkeyPrefix.None, isVertical, associatedControl, appearance)
                Dim imageAndTextAlignment As System.Drawing.ContentAlignment = AppearanceData.ContentAlignmentFromHVAlign(appearance.ImageHAlign, appearance.ImageVAlign)

                ' Without parent group settings, the button is measured as a 3D button.
                Dim buttonStyle As UIElementButtonStyle = If(settings Is Nothing, UIElementButtonStyle.Button3D, settings.SlidingGroupButtonStyle)
                Dim totalSize As Size = Infragistics.Win.ImageAndTextUIElement.CalculateButtonImageAndTextSize(imageSize, textSize, Size.Empty, Size.Empty, Size.Empty, isVertical, buttonStyle, UIElementButtonType.PushButton, System.Windows.Forms.Border3DSide.All, imageAndTextAlignment)

                ' now, update the calculated size information
                '
                Me.groupSizeInfo.TextSize = textSize
                Me.groupSizeInfo.ImageSize = imageSize
                Me.groupSizeInfo.TotalSize = totalSize
            End Sub

            ''' <summary>
            ''' Updates the corresponding height/width for the current caption  based on first-level element located in the specified ui (either autohidecontrol or ultradockarea)
            '''  If there is no element in the specified ux, we'll default to using our internal autohide control and its associated element.All we're really caring about is a
            ''' Graphics object so if we can't resolve the appropriate control we know that neither the appearance
            ''' nor the AssociatedControl are to be used.
            ''' </summary>
            Private Sub UpdateCaptionSizeInfo()
                Dim settings As GroupSettingsResolved = Me.pane.ParentGroupSettingsResolved
                Dim captionLocation As Location = Me.pane.CaptionLocation
                ' A caption on the left or right is measured with vertical text.
                Dim isVertical As Boolean = (captionLocation = Location.Left OrElse captionLocation = Location.Right)

                Dim appearance As New AppearanceData()
                Dim requestedProps As AppearancePropFlags = AppearancePropFlags.AllRender

                ' only acquire the image/text related properties
                '
                Me.pane.SettingsResolved.ResolveCaptionAppearance(appearance, requestedProps, False, False)

                Dim image As System.Drawing.Image = appearance.GetImage(pane.Manager.ImageList)
                ' An empty caption still needs the height of a line of text.
                Dim text As String = If(Me.pane.Text Is Nothing OrElse Me.pane.Text.Length = 0, "Wj", Me.pane.Text)
                Dim associatedControl As System.Windows.Forms.Control = Me.GetAssociatedControl()

                If associatedControl Is Nothing Then

                    Return
                End If

                Dim imageSize As Size = Infragistics.Win.ImageAndTextUIElement.CalculateImageSize(image, pane.Manager.ScaleImages, pane.Manager.ImageSizeCaptionResolved, False)

                Dim textSize As Size = Infragistics.Win.ImageAndTextUIElement.CalculateTextSize(text, System.Drawing.Text.HotkeyPrefix.None, isVertical, associatedControl, appearance)

                Dim mgr As UltraDockManager = Me.pane.Manager

                If mgr IsNot Nothing Then
                    ' Office2003 captions add GRAB_HANDLE_PADDING on both sides across the
                    ' caption. Example: text 13 high in a horizontal caption grows to 23.
                    If mgr.CaptionStyleResolved = CaptionStyle.Office2003 Then
                        If isVertical Then
                            textSize.Width += GRAB_HANDLE_PADDING * 2
                        Else
                            textSize.Height += GRAB_HANDLE_PADDING * 2
                        End If
                    End If
                End If

                If mgr IsNot Nothing AndAlso Me.pane IsNot Nothing Then
                    ' Docked panes with the VisualStudio2005 style add 4 more pixels across the
                    ' caption. DockedState throws for a pane outside any DockAreaPane.
                    If Me.pane.DockedState = DockedState.Docked AndAlso mgr.CaptionStyleResolved = CaptionStyle.VisualStudio2005 Then
                        If isVertical Then
                            textSize.Width += 4
                        Else
                            textSize.Height += 4
                        End If
                    End If
                End If
                Dim imageAndTextAlignment As ContentAlignment = AppearanceData.ContentAlignmentFromHVAlign(appearance.ImageHAlign, appearance.ImageVAlign)
                Dim totalSize As Size = ImageAndTextUIElement.CalculateImageAndTextSize(imageSize, textSize, Size.Empty, Size.Empty, Size.Empty, isVertical, Me.pane.SettingsResolved.BorderStyleCaption, System.Windows.Forms.Border3DSide.All, imageAndTextAlignment)

                If Me.pane.Manager Is Nothing Then
                    Dim sz As Size = UltraDockManager.DefaultImageSizeCaption
                    If isVertical AndAlso totalSize.Width < sz.Width Then
                        totalSize.Width = sz.Width
                    Else

                        If Not isVertical AndAlso totalSize.Height < sz.Height Then
                            totalSize.Height = sz.Height
                        End If
                    End If
                Else
                    ' The caption is at least as thick as the caption image size across its axis.
                    ' Example: a horizontal caption measured at 14 high with a 16 x 16 image size
                    ' becomes 16 high, and its width is left alone.
                    Dim sz As Size = Me.pane.Manager.ImageSizeCaptionResolved

                    If isVertical AndAlso totalSize.Width < sz.Width Then
                        totalSize.Width = sz.Width
                    Else

                        If Not isVertical AndAlso totalSize.Height < sz.Height Then
                            totalSize.Height = sz.Height
                        End If
                    End If
                End If

                ' now, update the calculated size information
                captionSizeInfo.TextSize = textSize
                captionSizeInfo.ImageSize = imageSize
                captionSizeInfo.TotalSize = totalSize
            End Sub

            ''' <summary>
            ''' Returns the <see cref="System.Windows.Forms.Control"/> instance to use as a source of font and for WordWrap information.
            ''' </summary>
            Private Function GetAssociatedControl() As System.Windows.Forms.Control
                Dim control As System.Windows.Forms.Control

                ' first try to obtain the pane's container control, if it is visible and hosted
                '
                control = Me.pane.ContainingControl

                If control IsNot Nothing Then
                    Return control
                End If

                ' then try the containing DockAreaPane's container control
                '
                If Me.pane.DockAreaPane IsNot Nothing AndAlso Me.pane.DockAreaPane.Container IsNot Nothing Then
                    Return Me.pane.DockAreaPane.Container
                End If

                ' Return the manager's autohide control.
                If Me.pane.Manager IsNot Nothing Then
                    Return Me.pane.Manager.AutoHideControl
                End If

                ' if we still cannot obtain a control to return, it means that no manager exists
                Return Nothing
            End Function

            ''' <summary>
            ''' Updates the Caption and the Group button size information.
            ''' </summary>
            Private Sub UpdateSizeInformation()
                ' May get called after the Pane has been disposed.
                If Me.pane Is Nothing OrElse pane.Disposed Then
                    Return
                End If

                ' May get called before the manager has been assigned
                If Me.pane.Manager Is Nothing Then
                    Return
                End If

                UpdateSlidingGroupSizeInfo()
                UpdateCaptionSizeInfo()
            End Sub

#End Region 'Methods

#Region "SizeInfo structure"

            ''' <summary>
            ''' Represents the structure of the caption/sliding group's size.
            ''' </summary>
            Protected Structure SizeInfo

#Region "Private Members"

                ''' <summary>
                ''' Holds the last measured text, image and total size of a caption or sliding group
                ''' button. As a Structure, it is updated in place through the PaneMetrics fields;
                ''' changing a copy would leave those fields unchanged.
                ''' </summary>
                Private _textSize As Size

                Private _imageSize As Size

                Private _totalSize As Size

                Private dirty As Boolean

#End Region ' Private Members

#Region "Properties"

#Region "TotalSize"

                Public Property TotalSize() As Size
                    Get
                        Return Me._totalSize
                    End Get
                    Set(ByVal value As Size)
                        Me._totalSize = value
                    End Set
                End Property

#End Region 'TotalSize

#Region "TextSize"

                Public Property TextSize() As Size
                    Get
                        Return Me._textSize
                    End Get
                    Set(ByVal value As Size)
                        Me._textSize = value
                    End Set
                End Property

#End Region 'TextSize

#Region "ImageSize"

                Public Property ImageSize() As Size
                    Get
                        Return Me._imageSize
                    End Get
                    Set(ByVal value As Size)
                        Me._imageSize = value
                    End Set
                End Property

#End Region 'ImageSize

#Region "IsDirty"

                Public Property IsDirty() As Boolean
                    Get
                        Return Me.dirty
                    End Get
                    Set(ByVal value As Boolean)
                        Me.dirty = value
                    End Set
                End Property

#End Region 'IsDirty

#End Region 'Properties

            End Structure ' SizeInfo

#End Region 'SizeInfo structure

        End Class ' PaneMetrics

#End Region 'PaneMetrics Class

#Region "Private Members"

        ' the manager
        '
        Private _manager As UltraDockManager = Nothing

        ' Instead of converting the internal ID to a string every time it is read, cache the string.
        Private _internalIdString As String = Nothing

        ' closed state
        '
        Private _closed As Boolean = False

        ' cached parent values
        '
        Private _parentDocked As DockableGroupPane = Nothing
        Private _parentFloating As DockableGroupPane = Nothing

        ' serialized values
        '
        Private serializedDockedParentId As Guid = Guid.Empty
        Private serializedFloatingParentId As Guid = Guid.Empty

        ' parent child state information
        '
        Private floatingParentIndex As Integer = ParentIndexDefault
        Private dockedParentIndex As Integer = ParentIndexDefault

        ' maximized/minimized state
        '
        Private _maximized As Boolean = MaximizedDefault
        Private _minimized As Boolean = MinimizedDefault

        ' settings
        '
        Private _settings As PaneSettings = Nothing
        Private _settingsResolved As PaneSettingsResolved = Nothing

        ' tooltip
        '
        Private _toolTipCaption As String = String.Empty
        Private _toolTipTab As String = Nothing

        ' caption and tab text
        '
        Private _text As String = String.Empty
        Private _textTab As String = Nothing

        Private _metrics As PaneMetrics = Nothing

        ' whether the pane has been initialized
        '
        Private _initialized As Boolean = False

        ''' <summary>
        ''' -1 in either part means no limit on that axis.
        ''' </summary>
        Private _minimumSize As Size = DockablePaneBase.DefaultSize
        Private _maximumSize As Size = DockablePaneBase.DefaultSize

        ' flag for whether this was automatically generated
        ' (a result of the user doing a drop into the location)
        Private _automaticallyGenerated As Boolean = False

        Private _isBeingRepositioned As Boolean = False

        ' To avoid confusion with the size field, these fields keep the
        ' previously docked or floating sizes.
        '
        Private _dockedSize As Size = Size.Empty
        Private _floatingSize As Size = Size.Empty

        ''' <summary>
        ''' Set and cleared by SuspendPaneLayout and ResumePaneLayout without counting.
        ''' </summary>
        Private _suspendPaneLayout As Boolean = False

        ' Flag to indicate that the size fields should be set.
        Private _shouldUpdateSizeField As Boolean = False

        Private _contentsAreaSize As Size = Size.Empty

        ''' <summary>
        ''' Any -1 part is resolved through DefaultPaneSize when read through Size.
        ''' </summary>
        Private _size As Size = DockablePaneBase.DefaultSize

        ' this repesents the size of the pane after any size
        ' fixups or pane layout or autosize logic.
        Private _displaySize As Size = DockablePaneBase.DefaultSize

#End Region 'Private Members

    End Class 'DockablePaneBase

End Namespace 'Infragistics.Win.UltraWinDock
