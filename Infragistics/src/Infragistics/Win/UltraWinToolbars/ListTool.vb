' Builds a toolbar tool that shows a list of selectable items inside a popup menu. The list can be
' preceded by MDI window commands and followed by a "more items" entry that opens a dialog showing
' everything. Settings live in a ListToolExtraSharedProps bag that all instances of the same tool
' share through the root tool; deserialized values wait in a separate bag until Initialize copies
' them across. AddListItemsToAgent records how many commands, items and more entries it put into
' the menu, and the accessibility members use those counts to turn child indices into item codes.
' Item codes are: zero and up for list items, -2 for the more entry, -3 to -8 for MDI commands,
' and -1 for no selection.
#Region " Imports "

Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports System.Security.Permissions
Imports System.Drawing.Drawing2D
Imports System.Drawing

Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win
Imports System.Drawing.Design
Imports System.ComponentModel.Design
Imports System.ComponentModel.Design.Serialization
Imports System.Reflection
Imports Infragistics.Shared
Imports System.Runtime.CompilerServices
Imports System.Globalization
Imports Infragistics.Shared.Serialization
Imports System.Security
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Windows.Forms.Design


#End Region ' Imports

Namespace Infragistics.Win.UltraWinToolbars

#Region " ListTool Class "

    ''' <summary>
    ''' Summary of ListTool.
    ''' </summary>
    <Serializable(), _
     TypeConverter(GetType(ListTool.ListToolConverter))> _
    Public Class ListTool

        Inherits ToolBase
        Implements System.Runtime.Serialization.ISerializable


        ''' <summary>
        ''' Number of MDI command entries (codes -3 to -8) added by the last AddListItemsToAgent
        ''' call. They come first in the accessible child order, so GetAccessibleIndex and
        ''' GetAccessibleChild offset list items by this count.
        ''' </summary>
        Private commandsAddedToAgent As Integer
        ''' <summary>
        ''' Number of list items added to the menu by the last AddListItemsToAgent call. It is
        ''' capped by MaxItemsToDisplay, so it can be smaller than ListToolItems.Count.
        ''' </summary>
        Private itemsAddedToAgent As Integer
        ''' <summary>
        ''' True when the last menu build appended the -2 "more items" entry. AccessibleChildCount
        ''' adds one child for it, and GetAccessibleChild returns it after the list items.
        ''' </summary>
        Private moreToolsItemAddedToAgent As Boolean
        ''' <summary>
        ''' Cached accessible object for the more entry, created on first request in
        ''' GetAccessibleChild and reused after that.
        ''' </summary>
        Private moreToolsAccessibleObject As AccessibleObject
        ''' <summary>
        ''' Cache of accessible objects for MDI commands, with six slots indexed by Math.Abs(code) -
        ''' 3. For example, code -5 (close windows) uses slot 2.
        ''' </summary>
        Private commandAccessibleObjects() As AccessibleObject
        ''' <summary>
        ''' Command codes in the order they were added to the menu, so slot i holds the code of
        ''' accessible child i. GetAccessibleIndex searches it in reverse to map a code back to a
        ''' child index.
        ''' </summary>
        Private commandsAddedIndices() As Integer

#Region " Constructor "

        ''' <summary>
        ''' Holds values read by the deserialization constructor until Initialize copies them into
        ''' the shared bag and sets this field back to Nothing.
        ''' </summary>
        Private _serializedProps As ListToolExtraSharedProps = Nothing
        ''' <summary>
        ''' Index of the list item whose appearance is being resolved, or -1 when resolving the tool
        ''' itself. Only the ResolveAppearance overload sets it, and only for the length of that
        ''' call.
        ''' </summary>
        Private itemToResolve As Integer = -1

        ''' <summary>
        ''' Initializes a new <b>ListTool</b> instance.
        ''' </summary>
        ''' <param name="key">The key of the new tool.</param>
        Public Sub New(ByVal key As String)
            ' Everything else is created lazily. The shared property bag appears on first access
            ' through ExtraSharedProps.
            MyBase.New(key)
        End Sub

        ''' <summary>
        ''' Deserialization constructor. Reserved. For internal use only.
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            ' The base constructor restores the common tool state. The loop below then picks out
            ' only this class's four entries, using the same names GetObjectData writes.
            MyBase.New(info, context)

            ' Entries with any other name match no Case and are ignored, so extra data in the
            ' stream does no harm.
            For Each entry As SerializationEntry In info
                Select Case entry.Name
                    Case "ListToolItems"
                        ' Values go into SerializedProps, not ExtraSharedProps. Initialize later
                        ' copies them into the shared bag, once the tool has been added to its
                        ' collection.
                        Me.SerializedProps._listToolItems = DirectCast(Utils.DeserializeProperty(entry, GetType(ListToolItemsCollection), Nothing), ListToolItemsCollection)
                    Case "MaxItemsToDisplay"
                        ' The current property value is passed as the fallback that
                        ' DeserializeProperty may return when the entry cannot be converted.
                        Me.SerializedProps._maxItemsToDisplay = DirectCast(Utils.DeserializeProperty(entry, GetType(Int32), Me.MaxItemsToDisplay), Int32)
                    Case "MoreItemsText"
                        Me.SerializedProps._moreItemsText = DirectCast(Utils.DeserializeProperty(entry, GetType(String), Me.MoreItemsText), String)
                    Case "DisplayCheckmark"
                        Me.SerializedProps._displayCheckmark = DirectCast(Utils.DeserializeProperty(entry, GetType(Boolean), Me.DisplayCheckmark), Boolean)

                        ' listTool.DefaultMoreItemsText is not persisted since it is read only
                        ' Default No case for unknown entries - don't assert.
                End Select
            Next entry
        End Sub

        ''' <summary>
        ''' GetObjectData
        ''' </summary>
        Private Sub ISerializable_GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, _
            ByVal context As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData

            ' Forwards to the overridable GetObjectData, so derived tools can add their own
            ' entries after this class's.
            Me.GetObjectData(info, context)
        End Sub


#End Region ' Constructor


#Region " ListTool Public Properites "

#Region " DisplayCheckmark "

        ''' <summary>
        ''' Gets or set a value that determines if a checkmark is displayed next to the selected list tool item.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">
        ''' The <b>DisplayCheckmark</b> property determines if a checkmark should appear adjacent to the selected <b>ListTool</b> item when 
        ''' the drop-down list is displayed. The selected item is specified by the <b>SelectedItemIndex</b> property.
        ''' </p>
        ''' <seealso cref="ListTool.SelectedItemIndex"/>
        ''' <seealso cref="ListTool.SelectedItem"/>
        ''' </remarks>
        <LocalizedDescription("LD_ListTool_P_DisplayCheckmark"), LocalizedCategory("LC_Appearance")> Public Property DisplayCheckmark() As Boolean
            Get
                ' Reads the bag shared by every instance of this tool, so a change made through
                ' one instance is seen by all of them.
                Return Me.ExtraSharedProps.DisplayCheckmark
            End Get
            Set(ByVal value As Boolean)
                ' The bag setter skips unchanged values. Otherwise it checks that the tool may be
                ' modified and raises the DisplayCheckmark property change.
                Me.ExtraSharedProps.DisplayCheckmark = value
            End Set
        End Property
        ''' <summary>
        ''' Only the root tool writes the shared settings, so instances do not persist copies of
        ''' them. True is the default and is not written.
        ''' </summary>
        Protected Function ShouldSerializeDisplayCheckmark() As Boolean
            Dim defaultValue As Boolean = True
            ' For example, a root tool with DisplayCheckmark False returns True and the value is
            ' persisted; a non-root instance always returns False.
            Return Me.IsRootTool AndAlso _
                    Me.DisplayCheckmark <> defaultValue
        End Function
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
          Public Sub ResetDisplayCheckmark()
            ' Goes through the property setter, so the shared bag raises a change notification if
            ' the value was False.
            Me.DisplayCheckmark = True
        End Sub

#End Region ' DisplayCheckmark

#Region " ListToolItems "

        ''' <summary>
        ''' Gets collection of items available when the ListTool tool is it's dropdown state.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">
        ''' The <b>ListToolItems</b> property is a collection of <see cref="ListToolItem"/> objects. Use the 
        ''' <see cref="ListToolItem"/> object to properly add items to the list with associated images and text.
        ''' </p>
        ''' </remarks>
        <LocalizedDescription("LD_ListTool_P_ListToolItems"), LocalizedCategory("LC_Data"), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> Public ReadOnly Property ListToolItems() As ListToolItemsCollection
            Get
                ' The bag creates the collection on first access and hooks its
                ' SubObjectPropChanged event, so item edits reach OnSubObjectPropChanged.
                Return Me.ExtraSharedProps.ListToolItems
            End Get
        End Property

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Protected Overridable Function ShouldSerializeListToolItems() As Boolean
            ' An empty collection is not persisted. Neither is the collection of a non-root
            ' instance, since it shares the root's items.
            Return Me.IsRootTool AndAlso _
                        Not Me.ListToolItems Is Nothing AndAlso _
                        Me.ListToolItems.Count > 0
        End Function
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetListToolItems()
            ' Fails when the tool may not be modified, before any items are removed.
            Me.VerifyCanBeModified()

            ' Clears the shared collection, which empties the list for every instance of this
            ' tool.
            Me.ExtraSharedProps.ListToolItems.Clear()
        End Sub

#End Region ' ListToolItems

#Region " MaxItemsToDisplay "

        ''' <summary>
        ''' Gets or sets the number of list items that are displayed in the dropdown of the list.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">
        ''' When a listTool tool is in it's popup state, a user can display all the list items contained in the 
        ''' <see cref="ListToolItems"/> list. The number of items displayed at once 
        ''' can be limited by setting the value of the <b>MaxItemsToDisplay</b> property. If more list items are requested to
        ''' be displayed than this value, an item is added to the bottom of the popup, that when selected by the user, 
        ''' will display the rest of the items in the <see cref="ListToolItems"/> list. This bottom item is called the "More items" item and will
        ''' be visible regardless of if the <see cref="ListTool.DisplayCheckmark"/> property is set to True.
        ''' </p>
        ''' <p class="body">
        ''' When a user clicks the more items item, a dialog box appears that displays all the items 
        ''' contained in the <see cref="ListToolItems"/> list. This dialog box contains the items as well as buttons for 
        ''' confirming ("OK') or canceling ("Cancel") the dialog. The dialog box can be sized by the user as needed and when 
        ''' the size of the dialog box is changed the user will then be able to see more (or less) items in the list. Note 
        ''' that the size of the dialog box is automatically calculated based on the size of the screen to prevent the dialog 
        ''' from being placed offscreen.
        ''' </p>
        ''' <p class="body">
        ''' <b>Note:</b> The default setting for <b>MaxItemsToDisplay</b> is zero (0). This means that all the drop-down items 
        ''' will be displayed at once and the "More items" item will not displayed unless this value is changed.
        ''' </p>
        ''' <seealso cref="ListTool.ListToolItems"/>
        ''' <seealso cref="ListToolItem.Active"/>
        ''' </remarks>
        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_ListTool_P_MaxItemsToDisplay")> Public Property MaxItemsToDisplay() As Int32
            Get
                ' Zero means no limit. AddListItemsToAgent then adds every item and no more entry.
                Return Me.ExtraSharedProps.MaxItemsToDisplay
            End Get
            Set(ByVal Value As Int32)
                ' The bag setter only acts on a changed value, checking modifiability and raising
                ' the MaxItemsToDisplay notification.
                Me.ExtraSharedProps.MaxItemsToDisplay = Value
            End Set
        End Property
        ''' <summary>
        ''' Zero is the default and is not written; only the root tool persists the shared value.
        ''' </summary>
        Protected Function ShouldSerializeMaxItemsToDisplay() As Boolean
            Return Me.IsRootTool AndAlso _
                    Me.MaxItemsToDisplay <> 0
        End Function
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetMaxItemsToDisplay()
            ' Zero restores the "show all items" behaviour described for AddListItemsToAgent.
            Me.MaxItemsToDisplay = 0
        End Sub

#End Region ' MaxItemsToDisplay

#Region " MoreItemsText "

        ''' <summary>
        ''' Gets or sets the text associated with the "More items" item at the bottom of all current drop-down items.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">
        ''' When a user sees the "More items" item at the bottom of all the currently displayed drop-down items, the text 
        ''' that appears on that item is determined by the value of the <b>MoreItemsText</b> property. 
        ''' This text can be changed to anything desired by adjusting the value of this string.
        ''' </p>
        ''' </remarks>
        ''' <seealso cref="ListTool.ListToolItems"/>
        ''' <seealso cref="ListTool.MaxItemsToDisplay"/>
        <LocalizedCategory("LC_Data"), LocalizedDescription("LD_ListTool_P_MoreItemsText")> Public Property MoreItemsText() As String
            Get
                ' The bag starts with DefaultMoreItemsText, so this returns the localized prompt
                ' until it is set.
                Return Me.ExtraSharedProps.MoreItemsText
            End Get
            Set(ByVal Value As String)
                ' A different string triggers modifiability checks and a MoreItemsText change
                ' notification inside the bag.
                Me.ExtraSharedProps.MoreItemsText = Value
            End Set
        End Property
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Protected Function ShouldSerializeMoreItemsText() As Boolean
            ' Compares against the overridable DefaultMoreItemsText, so a derived tool with a
            ' different default persists only text that differs from its own default.
            Return Me.IsRootTool AndAlso _
                    Me.MoreItemsText <> Me.DefaultMoreItemsText
        End Function
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetMoreItemsText()
            ' Restores the default through the setter, so a change notification is raised only if
            ' the text actually differed.
            Me.MoreItemsText = Me.DefaultMoreItemsText
        End Sub

#End Region ' MoreItemsText

#Region " SelectedItem "

        ''' <summary>
        ''' Gets the selected <see cref="ListToolItem"/> object in the <see cref="ListToolItems"/> collection.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">
        ''' The <b>SelectedItem</b> property returns the currently selected <see cref="ListToolItem"/> object in 
        ''' the <see cref="ListToolItems"/> collection  based on the value of the <see cref="SelectedItemIndex"/> property.
        ''' </p>
        ''' </remarks>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property SelectedItem() As ListToolItem
            Get
                ' The bag getter already clamps the stored index to Count - 1. So the else branch
                ' runs when the index is negative, such as -1 with no selection or with an empty
                ' list.
                If Me.SelectedItemIndex > -1 AndAlso _
                        Me.SelectedItemIndex < Me.ListToolItems.Count Then

                    Return Me.ListToolItems.Item(Me.SelectedItemIndex)
                Else
                    ' Writes -1 back through the public setter. That stores -1 and raises no
                    ' ToolClick, because the event needs an index of zero or more.
                    Me.SelectedItemIndex = -1

                    Return Nothing
                End If
            End Get
        End Property

#End Region ' SelectedItem

#Region " SelectedItemIndex "

        ''' <summary>
        ''' Gets or sets the cuurently selected item's index key in the <b>CommandTool</b> command's list.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">
        ''' The <b>SelectedItemIndex</b> property determines which <see cref="ListToolItem"/> object is selected in the 
        ''' <see cref="ListToolItems"/> collection. To change the selected item, simply change the value of this property. A value of 
        ''' greater than zero can be used as an index into the <see cref="ListToolItems"/> collection to determine which 
        ''' <see cref="ListToolItem"/> object is selected.
        ''' </p>
        ''' </remarks>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public Overridable Property SelectedItemIndex() As Int32
            Get
                ' The bag getter lowers a stale index to Count - 1. For example, index 4 after the
                ' list shrinks to 3 items reads as 2.
                Return Me.ExtraSharedProps.SelectedItemIndex
            End Get
            Set(ByVal Value As Int32)

                ' With checkmarks shown, assigning the already selected index works as a toggle
                ' and clears the selection. For example, setting 2 while 2 is selected stores -1.
                If Me.DisplayCheckmark = True Then
                    If Me.ExtraSharedProps.SelectedItemIndex = Value Then
                        Me.ExtraSharedProps.SelectedItemIndex = -1
                    Else
                        Me.ExtraSharedProps.SelectedItemIndex = Value
                    End If
                Else
                    ' Without checkmarks, the value is stored as given; the bag throws
                    ' ArgumentOutOfRangeException for indices past the last item.
                    Me.ExtraSharedProps.SelectedItemIndex = Value
                End If

                ' ToolClick is raised only once the manager reports itself initialized, so setting
                ' the index while loading fires no events.
                If Not Me.ToolbarsManager Is Nothing AndAlso Me.ToolbarsManager.Initialized Then

                    ' The event carries the item at the passed Value, even when the checkmark
                    ' toggle above has just cleared the stored selection.
                    If Value > -1 AndAlso Value < ListToolItems.Count Then

                        Dim e As ToolClickEventArgs = New ToolClickEventArgs(Me, Me.ListToolItems(Value))
                        Me.ToolbarsManager.FireEvent(ToolbarEventIds.ToolClick, e)
                    End If

                End If

            End Set
        End Property

#End Region ' SelectedItemIndex


#Region "Internal/Private/Overriden Properties and Methods"

        ''' <summary>
        ''' Localized default for the more-entry caption. It seeds the shared bag's text and decides
        ''' whether MoreItemsText gets persisted.
        ''' </summary>
        Protected Friend Overridable ReadOnly Property DefaultMoreItemsText() As String
            Get
                Return SR.GetString("MoreItemsPrompt")
            End Get
        End Property

        ''' <summary>
        ''' Always False here; derived tools may override it to report a read-only item collection.
        ''' </summary>
        Protected Friend Overridable ReadOnly Property IsListItemsCollectionReadOnly() As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Created on first use by the deserialization constructor and owned by this instance.
        ''' Initialize drains it and sets it back to Nothing.
        ''' </summary>
        Private ReadOnly Property SerializedProps() As ListToolExtraSharedProps
            Get
                If Me._serializedProps Is Nothing Then
                    Me._serializedProps = New ListToolExtraSharedProps(Me)
                End If

                Return Me._serializedProps
            End Get
        End Property

        ''' <summary>
        ''' After the base reset, clears the items and restores the maximum count and the more text,
        ''' each through its own Reset method.
        ''' </summary>
        Public Overrides Sub Reset()
            MyBase.Reset()

            Me.ResetListToolItems()
            Me.ResetMaxItemsToDisplay()
            Me.ResetMoreItemsText()

        End Sub

        ''' <summary>
        ''' Resolves the appearance of one list item. itemToResolve is set for this call only, and
        ''' ResolveAppearancePhase reads it to merge that item's appearance and apply ellipsis
        ''' trimming. It goes back to -1 afterwards, so resolving the tool itself is not affected.
        ''' </summary>
        Public Overloads Sub ResolveAppearance(ByVal listItemIndex As Integer, ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags, ByVal drawAsActive As Boolean, ByVal drawAsPressed As Boolean)
            Me.itemToResolve = listItemIndex
            Me.ResolveAppearance(appearance, requestedProps, drawAsActive, drawAsPressed)
            Me.itemToResolve = -1
        End Sub

        ''' <summary>
        ''' Called when the tool is added to a menu agent.
        ''' </summary>
        ''' <param name="menuAgent"></param>
        Friend Overloads Sub AddListItemsToAgent(ByVal menuAgent As MenuAgentBase, ByVal toolInMenu As ToolBase, ByVal isTabbedMdi As Boolean)

            ' A missing agent leaves the counters from the previous build untouched.
            If menuAgent Is Nothing Then
                Return
            End If

            Dim menuItem As MenuItemBase = Nothing
            ' The three counters are reset before each build. Accessibility members read them to
            ' map child indices, so they must describe only the entries added in this call.
            Me.moreToolsItemAddedToAgent = False
            Me.commandsAddedToAgent = 0
            Me.itemsAddedToAgent = 0

            Dim mdiTool As MdiWindowListTool

            ' Only MDI window list tools add command entries. RefreshWindowList runs first so the
            ' window items are current before they are counted.
            If TypeOf Me Is MdiWindowListTool Then
                mdiTool = TryCast(Me, MdiWindowListTool)
                mdiTool.RefreshWindowList()

                ' In tabbed MDI, only the close-windows command (-5) can appear; arrange, cascade,
                ' tile and minimize are skipped.
                If Not isTabbedMdi Then
                    If mdiTool.DisplayArrangeIconsCommand = MdiWindowListCommandDisplayStyle.DisplayOnMenu OrElse _
                        mdiTool.DisplayArrangeIconsCommand = MdiWindowListCommandDisplayStyle.DisplayOnMenuAndDialog Then

                        ' Each helper call appends the menu entry and records its code. The order
                        ' of these checks (-3, -4, -5, -6, -7, -8) is therefore the accessible
                        ' child order of the commands.
                        Me.AddCommandToAgentHelper(menuAgent, toolInMenu, -3)

                    End If
                End If

                If Not isTabbedMdi Then
                    If mdiTool.DisplayCascadeCommand = MdiWindowListCommandDisplayStyle.DisplayOnMenu OrElse _
                        mdiTool.DisplayCascadeCommand = MdiWindowListCommandDisplayStyle.DisplayOnMenuAndDialog Then

                        Me.AddCommandToAgentHelper(menuAgent, toolInMenu, -4)
                    End If
                End If

                ' Close windows is the one command not gated on isTabbedMdi, so it can appear in
                ' both MDI modes.
                If mdiTool.DisplayCloseWindowsCommand = MdiWindowListCommandDisplayStyle.DisplayOnMenu OrElse _
                    mdiTool.DisplayCloseWindowsCommand = MdiWindowListCommandDisplayStyle.DisplayOnMenuAndDialog Then

                    Me.AddCommandToAgentHelper(menuAgent, toolInMenu, -5)
                End If

                If Not isTabbedMdi Then
                    If mdiTool.DisplayTileHorizontalCommand = MdiWindowListCommandDisplayStyle.DisplayOnMenu OrElse _
                        mdiTool.DisplayTileHorizontalCommand = MdiWindowListCommandDisplayStyle.DisplayOnMenuAndDialog Then

                        Me.AddCommandToAgentHelper(menuAgent, toolInMenu, -6)
                    End If

                End If

                If Not isTabbedMdi Then
                    If mdiTool.DisplayTileVerticalCommand = MdiWindowListCommandDisplayStyle.DisplayOnMenu OrElse _
                        mdiTool.DisplayTileVerticalCommand = MdiWindowListCommandDisplayStyle.DisplayOnMenuAndDialog Then

                        Me.AddCommandToAgentHelper(menuAgent, toolInMenu, -7)
                    End If
                End If

                If Not isTabbedMdi Then
                    If mdiTool.DisplayMinimizeCommand = MdiWindowListCommandDisplayStyle.DisplayOnMenu OrElse _
                        mdiTool.DisplayMinimizeCommand = MdiWindowListCommandDisplayStyle.DisplayOnMenuAndDialog Then

                        Me.AddCommandToAgentHelper(menuAgent, toolInMenu, -8)
                    End If
                End If
            End If

            ' If the MaxItemsToDisplay is zero just show all items.
            '
            Dim i As Integer
            ' Cap on list entries. Zero for MaxItemsToDisplay means every item.
            Dim maxItems As Integer

            ' For example, MaxItemsToDisplay 0 with 7 items gives 7, while MaxItemsToDisplay 5
            ' gives 5.
            maxItems = If(Me.MaxItemsToDisplay = 0, Me.ListToolItems.Count, Me.MaxItemsToDisplay)

            ' Math.Min stops the loop at the item count when the cap is larger. For example, a cap
            ' of 10 with 7 items adds indices 0 to 6.
            For i = 0 To Math.Min(maxItems, Me.ListToolItems.Count) - 1
                ' Each menu entry carries the item's index as its code. DoDefaultActionForItem and
                ' GetItemText later use that code.
                menuItem = New ListToolMenuItem(toolInMenu, i)
                menuAgent.MenuItems.Add(menuItem)
                Me.itemsAddedToAgent += 1
            Next i

            ' The more entry is added only when items were left out. For example, 7 items with a
            ' cap of 5 adds entry -2; a cap of 10 adds nothing.
            If Me.ListToolItems.Count > maxItems Then
                menuItem = New ListToolMenuItem(toolInMenu, -2)
                menuAgent.MenuItems.Add(menuItem)
                Me.moreToolsItemAddedToAgent = True
            End If
        End Sub

        ''' <summary>
        ''' Appends one MDI command entry and records its code in commandsAddedIndices at the next
        ''' position, so accessible child i maps back to the command added i-th.
        ''' </summary>
        Private Sub AddCommandToAgentHelper(ByVal menuAgent As MenuAgentBase, ByVal toolInMenu As ToolBase, ByVal commandIndex As Integer)

            Dim menuItem As MenuItemBase = New ListToolMenuItem(toolInMenu, commandIndex)
            ' Only the first command of a build starts a new menu group; later commands join it.
            DirectCast(menuItem, ListToolMenuItem).ForceFirstInGroup = Me.commandsAddedToAgent = 0
            menuAgent.MenuItems.Add(menuItem)

            If Me.commandsAddedIndices Is Nothing Then
                ' Six slots, one per command code from -3 to -8, which is the most commands a
                ' single build can add.
                Me.commandsAddedIndices = New Integer(5) {}
            ElseIf Me.commandsAddedToAgent = 0 Then
                ' At the start of each later build, old codes are zeroed so codes from a previous
                ' menu cannot be matched by GetAccessibleIndex.
                Dim i As Integer
                For i = 0 To 6 - 1
                    Me.commandsAddedIndices(i) = 0
                Next i
            End If

            Me.commandsAddedIndices(Me.commandsAddedToAgent) = commandIndex
            Me.commandsAddedToAgent += 1

        End Sub

        ''' <summary>
        ''' Carries out the action for an item code: selects a list item, opens the more dialog, or
        ''' runs an MDI command. Menu entries and accessible objects both call it.
        ''' </summary>
        Friend Overridable Sub DoDefaultActionForItem(ByVal itemIndex As Int32)
            If itemIndex >= 0 Then
                If itemIndex < Me.ListToolItems.Count Then
                    ' Goes through the public setter, so checkmark toggling and the ToolClick
                    ' event apply here too.
                    Me.SelectedItemIndex = itemIndex
                End If

            ElseIf itemIndex = -2 Then
                ' BeforeDisplayMoreItemsDialog can be cancelled, in which case no dialog is shown.
                Dim args As New CancelableToolEventArgs(Me)
                Me.ToolbarsManager.FireEvent(ToolbarEventIds.BeforeDisplayMoreItemsDialog, args)
                If Not args.Cancel Then

                    ' MDI window lists get a MoreWindowsDialog; every other list tool gets a
                    ' MoreItemsDialog built from this tool.
                    If Not Me.UnderlyingTool Is Nothing AndAlso Not (TryCast(Me.UnderlyingTool, MdiWindowListTool)) Is Nothing Then
                        Dim dlg As New MoreWindowsDialog(Me.ToolbarsManagerInControl, TryCast(Me.UnderlyingTool, MdiWindowListTool))
                        dlg.StartPosition = FormStartPosition.CenterParent
                        dlg.ShowDialog(Me.ToolbarsManagerInControl.FindContainer())

                        ' If the user picked a window, its index is run through this method again.
                        ' That selects it like a menu choice, with the same toggling and ToolClick
                        ' behaviour.
                        If dlg.IndexToActivate <> -1 Then
                            Me.DoDefaultActionForItem(dlg.IndexToActivate)
                        End If

                        ' Both dialogs are disposed right after their modal ShowDialog returns.
                        dlg.Dispose()
                    Else
                        Dim dlg As New MoreItemsDialog(Me.ToolbarsManagerInControl, Me)
                        dlg.StartPosition = FormStartPosition.CenterParent
                        dlg.ShowDialog(Me.ToolbarsManagerInControl.FindContainer())
                        dlg.Dispose()
                    End If
                End If

                Return
            Else
                ' Codes below -2 are MDI commands and run only when the underlying tool is an
                ' MdiWindowListTool. A code of -1 matches no case and does nothing.
                Dim mdiTool As MdiWindowListTool = TryCast(Me.UnderlyingTool, MdiWindowListTool)
                If Not mdiTool Is Nothing Then
                    Select Case itemIndex
                        Case -3
                            mdiTool.ArrangeIcons()

                        Case -4
                            mdiTool.CascadeWindows()

                        Case -5
                            mdiTool.CloseAllWindows()

                        Case -6
                            mdiTool.TileWindowsHorizontally()

                        Case -7
                            mdiTool.TileWindowsVertically()

                        Case -8
                            mdiTool.MinimizeAllWindows()

                    End Select
                End If
            End If

        End Sub

        ''' <summary>
        ''' Maps an item code to its accessible child index, with commands first, then items, then
        ''' the more entry. For example, with 2 commands and 5 items, item 3 maps to 5 and the more
        ''' entry maps to 7.
        ''' </summary>
        Friend Function GetAccessibleIndex(ByVal listItemIndex As Integer) As Integer
            If listItemIndex >= 0 Then
                Return listItemIndex + Me.commandsAddedToAgent
            End If

            If listItemIndex = -2 Then
                Return Me.commandsAddedToAgent + Me.itemsAddedToAgent
            End If

            ' Command codes are looked up by position in commandsAddedIndices. A code that was
            ' never added returns 0.
            If Me.commandsAddedIndices Is Nothing Then
                Return 0
            End If

            Dim i As Integer

            For i = 0 To Me.commandsAddedIndices.Length - 1
                If Me.commandsAddedIndices(i) = listItemIndex Then
                    Return i
                End If
            Next i

            Return 0
        End Function

        ''' <summary>
        ''' Text for an item code: item text for indices within the list, localized captions for MDI
        ''' commands, and MoreItemsText for -2. Out-of-range and unknown codes give an empty string.
        ''' </summary>
        Friend Function GetItemText(ByVal itemIndex As Integer) As String
            If itemIndex >= 0 Then
                If itemIndex < Me.ListToolItems.Count Then
                    Return Me.ListToolItems(itemIndex).Text
                Else
                    Return String.Empty
                End If

            Else
                Select Case itemIndex

                Case -3
                    Return SR.GetString("MdiCommandArrangeIcons")

                Case -4
                    Return SR.GetString("MdiCommandCascade")

                Case -5
                    Return SR.GetString("MdiCommandCloseWindows")

                Case -6
                    Return SR.GetString("MdiCommandTileHorizontal")

                Case -7
                    Return SR.GetString("MdiCommandTileVertical")

                Case -8
                    Return SR.GetString("MdiCommandMinimizeWindows")

                Case -2
                    Return Me.MoreItemsText

                Case Else
                    Return String.Empty
                End Select
            End If
        End Function

        ''' <summary>
        ''' Counts only what the last menu build added, so the child count follows MaxItemsToDisplay
        ''' and the command settings, not the full item count.
        ''' </summary>
        Protected Overrides ReadOnly Property AccessibleChildCount() As Integer
            Get

                Dim total As Integer = Me.commandsAddedToAgent + Me.itemsAddedToAgent
                If Me.moreToolsItemAddedToAgent Then
                    total += 1
                End If

                Return total
            End Get
        End Property

        ''' <summary>
        ''' Screen rectangle covering the tool's element plus every sibling element whose context
        ''' tool has this tool as its underlying tool, so all of its menu entries are included.
        ''' </summary>
        Public Overrides ReadOnly Property Bounds() As Rectangle
            Get

                Dim element As UIElement = Me.UIElement

                If element Is Nothing Then
                    Return Rectangle.Empty
                End If

                Dim rect As Rectangle = element.Rect

                ' Parent is used without a check, so the element is expected to have a parent once
                ' it exists.
                For Each sibling As UIElement In element.Parent.ChildElements
                    If Not sibling Is element Then
                        Dim tool As ToolBase = TryCast(sibling.GetContext(GetType(ToolBase), False), ToolBase)
                        If Not tool Is Nothing AndAlso Not tool.UnderlyingTool Is Nothing AndAlso tool.UnderlyingTool Is Me Then
                            rect = Rectangle.Union(rect, sibling.Rect)
                        End If
                    End If
                Next sibling

                ' An empty union is returned as is, without screen conversion.
                If rect.IsEmpty Then
                    Return rect
                End If

                ' RectangleToScreen can throw, for example when the control's handle is not
                ' available; the Catch then reports Rectangle.Empty.
                Try
                    Return element.Control.RectangleToScreen(rect)
                Catch
                    Return Rectangle.Empty
                End Try
            End Get
        End Property

        ''' <summary>
        ''' The clone gets the same key, and InitializeFrom copies the settings and items across.
        ''' </summary>
        Protected Friend Overrides Function Clone(ByVal cloneNewInstance As Boolean) As ToolBase
            Dim clonedTool As New ListTool(Me.Key)
            clonedTool.InitializeFrom(Me, cloneNewInstance)

            Return clonedTool
        End Function

        Protected Overrides ReadOnly Property DefaultAccessibleRole() As System.Windows.Forms.AccessibleRole
            Get
                Return AccessibleRole.List
            End Get
        End Property

        Protected Overrides ReadOnly Property DefaultAction() As String
            Get
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Accessible children come in three consecutive ranges: commands, then list items, then
        ''' the more entry. For example, with 2 commands, 4 items and a more entry, indices 0-1 are
        ''' commands, 2-5 are items 0-3, and 6 is the more entry.
        ''' </summary>
        Protected Overrides Function GetAccessibleChild(ByVal index As Integer) As AccessibleObject
            If index < 0 Then
                Return Nothing
            End If

            If index < Me.commandsAddedToAgent Then
                Dim commandIndex As Integer = 0

                ' Without a recorded command list, the code stays 0, fails the < -2 test, and
                ' Nothing is returned.
                If Not Me.commandsAddedIndices Is Nothing Then
                    commandIndex = Me.commandsAddedIndices(index)
                End If

                If commandIndex < -2 Then
                    Dim objIndex As Integer

                    If Me.commandAccessibleObjects Is Nothing Then
                        Me.commandAccessibleObjects = New AccessibleObject(5) {}
                    End If

                    ' Command codes -3 to -8 map to cache slots 0 to 5, so each command gets one
                    ' accessible object that is reused.
                    objIndex = Math.Abs(commandIndex) - 3

                    If Me.commandAccessibleObjects(objIndex) Is Nothing Then
                        Me.commandAccessibleObjects(objIndex) = New ListToolItemAccessibleObject(Me, commandIndex).AccessibleObject
                    End If

                    Return Me.commandAccessibleObjects(objIndex)
                End If
                Return Nothing
            End If

            ' Rebases the index so zero refers to the first list item shown in the menu.
            index -= Me.commandsAddedToAgent

            ' Both limits apply: the item must have been added to the menu and must still exist in
            ' the collection.
            If index < Me.itemsAddedToAgent AndAlso _
                index < Me.ListToolItems.Count Then
                Return Me.ListToolItems(index).GetAccessibilityObject(Me)
            End If

            ' Any index past the items returns the more entry when it is shown, so every index
            ' from the item count on maps to that same object.
            If Me.moreToolsItemAddedToAgent Then
                If Me.moreToolsAccessibleObject Is Nothing Then
                    Me.moreToolsAccessibleObject = New ListToolItemAccessibleObject(Me, -2).AccessibleObject
                End If

                Return Me.moreToolsAccessibleObject
            End If

            Return Nothing
        End Function

        Protected Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, _
                                                ByVal context As System.Runtime.Serialization.StreamingContext)


            ' Base state is written first. The four keys below match the names the deserialization
            ' constructor looks for.
            MyBase.GetObjectData(info, context)

            ' Each property is written only when its ShouldSerialize test passes, so defaults and
            ' non-root instances produce no entries.
            If Me.ShouldSerializeListToolItems Then
                Utils.SerializeProperty(info, "ListToolItems", Me.ListToolItems)
            End If

            If Me.ShouldSerializeMaxItemsToDisplay Then
                Utils.SerializeProperty(info, "MaxItemsToDisplay", Me.MaxItemsToDisplay)
            End If

            If Me.ShouldSerializeMoreItemsText Then
                Utils.SerializeProperty(info, "MoreItemsText", Me.MoreItemsText)
            End If

            If Me.ShouldSerializeDisplayCheckmark Then
                Utils.SerializeProperty(info, "DisplayCheckmark", Me.DisplayCheckmark)
            End If
        End Sub

        ''' <summary>
        ''' No toolbar element type, in line with IsVisibleOnToolbars being False: the tool is shown
        ''' through menu entries.
        ''' </summary>
        Protected Friend Overrides Function GetToolbarUIElementType() As Type
            Return Nothing
        End Function

        ''' <summary>
        ''' Base initialization comes first, because the shared bag reached through ExtraSharedProps
        ''' depends on the tool's SharedProps.
        ''' </summary>
        Protected Friend Overrides Sub Initialize(ByVal parentCollection As ToolsCollectionBase)
            MyBase.Initialize(parentCollection)

            ' Only a deserialized tool has pending values. The fields are written directly, so no
            ' change notifications or modifiability checks occur.
            If Not Me._serializedProps Is Nothing Then

                Me.ExtraSharedProps._maxItemsToDisplay = Me._serializedProps._maxItemsToDisplay

                Me.ExtraSharedProps._moreItemsText = Me._serializedProps._moreItemsText

                If Not Me._serializedProps._listToolItems Is Nothing Then
                    ' The deserialized collection replaces the shared one. It is bound to this
                    ' tool and hooked for sub-object changes the same way a lazily created
                    ' collection is.
                    Me.ExtraSharedProps._listToolItems = Me._serializedProps._listToolItems

                    Me.ExtraSharedProps._listToolItems.Initialize(Me)

                    AddHandler Me.ExtraSharedProps._listToolItems.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                Me.ExtraSharedProps._displayCheckmark = Me._serializedProps._displayCheckmark

                ' Clearing the pending bag keeps a later Initialize from copying stale values
                ' again.
                Me._serializedProps = Nothing
            End If
        End Sub

        ''' <summary>
        ''' When cloneNewInstance is False and the source is a ListTool, copies the shared scalars
        ''' straight into the backing fields and appends a clone of each source item, so the copy
        ''' never shares item objects with the source.
        ''' </summary>
        Protected Friend Overrides Sub InitializeFrom(ByVal sourceTool As ToolBase, ByVal cloneNewInstance As Boolean)
            MyBase.InitializeFrom(sourceTool, cloneNewInstance)

            Dim source As ListTool = TryCast(sourceTool, ListTool)

            If Not cloneNewInstance AndAlso Not source Is Nothing Then

                Me.ExtraSharedProps._maxItemsToDisplay = source.ExtraSharedProps.MaxItemsToDisplay
                Me.ExtraSharedProps._moreItemsText = source.ExtraSharedProps.MoreItemsText

                Me.ExtraSharedProps._displayCheckmark = source.ExtraSharedProps.DisplayCheckmark

                For i As Integer = 0 To source.ExtraSharedProps.ListToolItems.Count - 1

                    Me.ExtraSharedProps.ListToolItems.Add(source.ExtraSharedProps.ListToolItems.Item(i).Clone())
                Next i
            End If
        End Sub

        ''' <summary>
        ''' List tools are never drawn directly on toolbars.
        ''' </summary>
        Protected Friend Overrides ReadOnly Property IsVisibleOnToolbars() As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Changes coming from the item collection make each menu that contains an instance of this
        ''' tool reset its drop-down version, so the menu is rebuilt. The change is then passed on
        ''' as a ListToolItems property change.
        ''' </summary>
        Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As PropChangeInfo)
            If propChange.Source Is Me.ExtraSharedProps._listToolItems Then

                If Not Me.SharedProps Is Nothing Then

                    Dim toolInstance As ToolBase

                    For Each toolInstance In Me.SharedProps.ToolInstances

                        If toolInstance.OwnerIsMenuInternal Then
                            toolInstance.OwningMenuInternal.ResetDropDownVersion()
                        End If
                    Next toolInstance
                End If

                Me.NotifyPropChange(PropertyIds.ListToolItems, propChange)
                ' Returning here keeps item-collection changes out of the base handler; every
                ' other source goes to the base.
                Return
            End If

            MyBase.OnSubObjectPropChanged(propChange)
        End Sub

        ''' <summary>
        ''' Adds two things on top of the base resolution in the Tool phase: active highlight
        ''' colours and the appearance of the item named by itemToResolve. After the base call, it
        ''' gives list items ellipsis-path trimming when no trimming was set.
        ''' </summary>
        Protected Overrides Sub ResolveAppearancePhase(ByVal phase As AppearanceResolutionPhase, ByVal manager As UltraToolbarsManager, ByVal menuSettings As MenuSettings, ByVal toolbarSettings As ToolbarSettings, ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags, ByVal editArea As Boolean, ByVal drawAsActive As Boolean, ByVal drawAsPressed As Boolean, ByVal largeImages As Boolean)
            If phase = AppearanceResolutionPhase.Tool Then

                If drawAsActive Then

                    ' Since ToolbarsManager manages drawing the background of the menu area
                    ' the background is only resolved here when drawing active
                    '
                    If manager.IsXpOr2003OrVS2005Style Then

                        ' Each property is filled only when requested, and its flag is then
                        ' cleared from requestedProps. The TextTrimming step below checks the
                        ' flags this way too.
                        If (requestedProps And AppearancePropFlags.BackColor) <> 0 Then

                            ' Office XP uses the XP mouse-over colour; the other XP, 2003 and
                            ' VS2005 styles take the highlight colour from the manager's MSColors.
                            If manager.Style = ToolbarStyle.OfficeXP Then
                                appearance.BackColor = Infragistics.Shared.XPItemColor.HighlightMouseOver
                            Else
                                appearance.BackColor = Me.ToolbarsManager.MSColors.HighlightPopupMenuItem
                            End If

                            requestedProps = requestedProps And Not AppearancePropFlags.BackColor
                        End If

                        If (requestedProps And AppearancePropFlags.BackGradientStyle) <> 0 Then
                            appearance.BackGradientStyle = GradientStyle.None
                            requestedProps = requestedProps And Not AppearancePropFlags.BackGradientStyle
                        End If

                        If (requestedProps And AppearancePropFlags.BorderColor) <> 0 Then
                            appearance.BorderColor = Infragistics.Shared.XPItemColor.HighlightBorder
                            requestedProps = requestedProps And Not AppearancePropFlags.BorderColor
                        End If

                    Else

                        ' In the remaining styles, highlighting uses the system highlight colours
                        ' and is applied only when menu settings are supplied.
                        If Not menuSettings Is Nothing Then
                            If (requestedProps And AppearancePropFlags.BackColor) <> 0 Then
                                appearance.BackColor = SystemColors.Highlight
                                requestedProps = requestedProps And Not AppearancePropFlags.BackColor
                            End If

                            If (requestedProps And AppearancePropFlags.ForeColor) <> 0 Then
                                appearance.ForeColor = SystemColors.HighlightText
                                requestedProps = requestedProps And Not AppearancePropFlags.ForeColor
                            End If

                            If (requestedProps And AppearancePropFlags.BackGradientStyle) <> 0 Then
                                appearance.BackGradientStyle = GradientStyle.None
                                requestedProps = requestedProps And Not AppearancePropFlags.BackGradientStyle
                            End If
                        End If
                    End If
                End If

                ' Resolve the appearance of a specific item if that action is
                ' being performed
                '
                If Me.itemToResolve >= 0 AndAlso Me.itemToResolve < Me.ListToolItems.Count Then
                    ' The item's own appearance is merged before the base phase, so it fills
                    ' whatever properties are still requested before the tool's defaults do.
                    Dim item As ListToolItem = Me.ListToolItems.Item(Me.itemToResolve)

                    If Not item Is Nothing AndAlso item.HasAppearance Then
                        item.Appearance.MergeData(appearance, requestedProps)
                    End If
                End If
            End If

            MyBase.ResolveAppearancePhase(phase, manager, menuSettings, toolbarSettings, appearance, requestedProps, editArea, drawAsActive, drawAsPressed, largeImages)

            ' List items default to EllipsisPath text trimming
            '
            If phase = AppearanceResolutionPhase.Tool AndAlso _
                Me.itemToResolve >= 0 AndAlso Me.itemToResolve < Me.ListToolItems.Count Then

                ' Applies ellipsis-path trimming only when no earlier step set trimming and it is
                ' still requested, then clears the flag.
                If Not appearance.HasPropertyBeenSet(AppearancePropFlags.TextTrimming) AndAlso (requestedProps And AppearancePropFlags.TextTrimming) <> 0 Then
                    appearance.TextTrimming = TextTrimming.EllipsisPath
                    requestedProps = requestedProps And Not AppearancePropFlags.TextTrimming
                End If
            End If
        End Sub

        ''' <summary>
        ''' Width properties are always persisted for list tools.
        ''' </summary>
        Protected Friend Overrides ReadOnly Property ShouldSerializeWidthProperties() As Boolean
            Get
                Return True
            End Get
        End Property

#End Region ' Internal/Private/Overriden Properties and Methods

#End Region ' ListTool Public Properites

#Region " Non-persisted properites "

#Region " Private ExtraSharedProps Property "

        ''' <summary>
        ''' Reserves one more slot than the base class uses. The slot at index
        ''' MyBase.ExtraSharedPropsCount then belongs to this class's bag.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Protected Overrides ReadOnly Property ExtraSharedPropsCount() As Integer
            Get
                Return MyBase.ExtraSharedPropsCount + 1
            End Get
        End Property

        ''' <summary>
        ''' Lazily creates this class's bag in the slot just past the base class's slots. The bag is
        ''' owned by the root tool when there is one, so every instance writes to the same shared
        ''' settings.
        ''' </summary>
        Private ReadOnly Property ExtraSharedProps() As ListToolExtraSharedProps
            Get
                ' MyBase.ExtraSharedPropsCount names the first slot beyond the base's, and both
                ' the read and the write use that same index.
                If MyBase.GetExtraSharedProps(MyBase.ExtraSharedPropsCount) Is Nothing Then

                    Dim tmpSharedProps As ListToolExtraSharedProps

                    If Not Me.SharedProps.RootTool Is Nothing Then

                        ' Create a new shared property bag
                        '
                        tmpSharedProps = New ListToolExtraSharedProps(TryCast(Me.SharedProps.RootTool, ListTool))
                    Else

                        ' Without a root tool, this instance owns the bag itself.
                        tmpSharedProps = New ListToolExtraSharedProps(Me)
                    End If

                    ' Set it
                    '
                    MyBase.SetExtraSharedProps(tmpSharedProps, MyBase.ExtraSharedPropsCount)
                End If

                Return DirectCast(MyBase.GetExtraSharedProps(MyBase.ExtraSharedPropsCount), ListToolExtraSharedProps)
            End Get
        End Property

#End Region ' Private ExtraSharedProps Property

#End Region ' Non-persisted properties

#Region "GetAccessibilityObject Method"

        ' class in which object is to be exposed for the Accessibility services
        '
        Public Class ListToolItemAccessibleObject
            Inherits AccessibleObjectWrapper

            ''' <summary>
            ''' The list tool whose item this object describes; names, actions, bounds and
            ''' navigation are all resolved through it.
            ''' </summary>
            Private _tool As ListTool
            ''' <summary>
            ''' The item code described: zero and up for list items, -2 for the more entry, -3 to -8
            ''' for MDI commands.
            ''' </summary>
            Private _itemIndex As Integer


            Public Sub New(ByVal tool As ListTool, _
                            ByVal itemIndex As Integer)
                Me._tool = tool
                Me._itemIndex = itemIndex
            End Sub


            ''' <summary>
            ''' Looks among the tool element's siblings for the popup entry of the same logical tool
            ''' that carries this code, and converts its rectangle to screen coordinates. If no
            ''' entry is found, the tool element's own rectangle is used.
            ''' </summary>
            Public Overrides ReadOnly Property Bounds() As System.Drawing.Rectangle
                Get
                    Dim element As UIElement = Me._tool.UIElement

                    If element Is Nothing Then
                        Return Rectangle.Empty
                    End If

                    Dim rect As Rectangle = element.Rect

                    For Each sibling As UIElement In element.Parent.ChildElements
                        Dim menuItemElement As PopupMenuItemUIElement
                        Dim menuItem As ListToolMenuItem
                        menuItemElement = TryCast(sibling, PopupMenuItemUIElement)
                        If Not menuItemElement Is Nothing AndAlso _
                            Not menuItemElement.MenuItem Is Nothing AndAlso _
                            TypeOf menuItemElement.MenuItem Is ListToolMenuItem AndAlso _
                            Me._tool.IsSameLogicalTool(menuItemElement.MenuItem.Tool.UnderlyingTool) Then
                            menuItem = TryCast(menuItemElement.MenuItem, ListToolMenuItem)
                            If menuItem.ListToolItemIndex = Me._itemIndex Then
                                rect = menuItemElement.Rect
                                Exit For
                            End If
                        End If
                    Next sibling


                    If rect.IsEmpty Then
                        Return rect
                    End If

                    ' The screen conversion can throw, for example without a control handle; the
                    ' Catch returns Rectangle.Empty.
                    Try
                        Return element.Control.RectangleToScreen(rect)
                    Catch
                        Return Rectangle.Empty
                    End Try
                End Get
            End Property

            Public Overrides ReadOnly Property DefaultAction() As String
                Get
                    Return SR.GetString("DefaultAction_Item_On_Menu")
                End Get
            End Property

            Public Overrides ReadOnly Property Description() As String
                Get
                    Return Nothing
                End Get
            End Property

            Public Overrides Sub DoDefaultAction()
                ' Carries out the same action as clicking the menu entry with this code, including
                ' the more dialog and the MDI commands.
                Me._tool.DoDefaultActionForItem(Me._itemIndex)
            End Sub

            Public Overrides Function GetChild(ByVal index As Integer) As AccessibleObject
                ' items don't have children - list tool's accessible object handles item children
                Return Nothing
            End Function

            Public Overrides Function GetChildCount() As Integer
                ' items don't have children - list tool's accessible object handles item children
                Return 0
            End Function

            Public Overrides Function GetFocused() As AccessibleObject
                ' use list tool's focused state - we CANNOT set focus to a list item
                ' (if we do then the popup itself loses focus (causing it to be closed) 
                ' and we remove focus (tooltip anomaly))
                Dim itemInFocus As AccessibleObject = Me.Parent.GetFocused()
                ' Reports itself as focused only when the list tool's accessible object reports
                ' this very object as focused.
                If itemInFocus Is Me.AccessibleObject Then
                    Return Me.AccessibleObject
                End If

                Return Nothing
            End Function

            Protected Overrides Function GetMarshallingControl() As Control
                ' The manager's dock-within container control is the control used for marshalling.
                Return Me._tool.ToolbarsManagerInControl.DockWithinContainer
            End Function

            Public Overrides Function GetSelected() As AccessibleObject
                ' use list tool's selected state - we CANNOT set focus to a list item
                ' (if we do then the popup itself loses focus (causing it to be closed) 
                ' and we remove focus (tooltip anomaly))
                Return GetFocused()
            End Function

            Public Overrides Function HitTest(ByVal x As Integer, ByVal y As Integer) As AccessibleObject
                Return MyBase.HitTest(x, y)
            End Function

            Public Overrides ReadOnly Property KeyboardShortcut() As String
                Get
                    ' if the label has a mnemonic, then return it
                    ' use GetFirstMnemonicChar so that we can handle any exceptions
                    ' (if we throw exception then accProperty_KeyboardShortcut will return failure HR)
                    Dim mnemonic As Char = Utilities.GetFirstMnemonicChar(Me._tool.GetItemText(Me._itemIndex))
                    ' Chr(0) is the "no mnemonic" result, so items without an underlined character
                    ' report no shortcut.
                    If mnemonic = Chr(0) Then
                        Return Nothing
                    End If
                    ' in MSAA parlance, the keyboard shortcut for Menu/Lists/Buttons MUST have an underline
                    Return Char.ToString(mnemonic)
                End Get
            End Property

            Public Overrides Property Name() As String
                Get
                    ' A name assigned through the setter wins. Otherwise the name comes from the
                    ' item text with mnemonic markers removed.
                    Dim baseName As String = MyBase.Name
                    If baseName Is Nothing OrElse baseName.Length <= 0 Then
                        ' we need to strip mnemonics because MSAA spec says that get name should
                        ' ...strip special characters
                        Return Utilities.StripMnemonics(Me._tool.GetItemText(Me._itemIndex))
                    End If

                    Return baseName
                End Get
                Set(ByVal value As String)
                    MyBase.Name = value
                End Set
            End Property

            ''' <summary>
            ''' Only linear navigation is supported: Down and Next both become Next, Up and Previous
            ''' both become Previous, and any other direction returns Nothing.
            ''' </summary>
            Public Overrides Function Navigate(ByVal navdir As AccessibleNavigation) As AccessibleObject
                Select Case navdir
                    Case AccessibleNavigation.Down, AccessibleNavigation.Next
                        navdir = AccessibleNavigation.Next

                    Case AccessibleNavigation.Previous, AccessibleNavigation.Up
                        navdir = AccessibleNavigation.Previous

                    Case Else
                        Return Nothing
                End Select

                Dim toolUIElement As UIElement = Me._tool.UIElement

                If toolUIElement Is Nothing Then
                    Return Nothing
                End If

                Dim toolRect As Rectangle = toolUIElement.Rect
                Dim sawItem As Boolean = False
                Dim previousItem As ListToolMenuItem = Nothing
                Dim itemToFocus As ListToolMenuItem = Nothing

                ' Walks the popup's sibling elements in order, looking only at entries belonging
                ' to the same logical list tool. Next returns the first such entry after this one;
                ' Previous returns the last one before it.
                For Each sibling As UIElement In toolUIElement.Parent.ChildElements
                    Dim menuItemElement As PopupMenuItemUIElement
                    Dim menuItem As ListToolMenuItem
                    menuItemElement = TryCast(sibling, PopupMenuItemUIElement)
                    If Not menuItemElement Is Nothing AndAlso _
                        Not menuItemElement.MenuItem Is Nothing AndAlso _
                        TypeOf menuItemElement.MenuItem Is ListToolMenuItem AndAlso _
                        Me._tool.IsSameLogicalTool(menuItemElement.MenuItem.Tool.UnderlyingTool) Then
                        menuItem = DirectCast(menuItemElement.MenuItem, ListToolMenuItem)

                        ' For Previous, the loop ends at this item's own entry, so previousItem
                        ' holds the nearest earlier entry, or Nothing when this entry is first.
                        If menuItem.ListToolItemIndex = Me._itemIndex Then
                            If navdir = AccessibleNavigation.Previous Then
                                ' found the item preceding this one
                                itemToFocus = previousItem
                                Exit For
                            Else
                                sawItem = True
                            End If

                        Else
                            If sawItem AndAlso navdir = AccessibleNavigation.Next Then
                                ' found item following this one
                                itemToFocus = menuItem
                                Exit For
                            Else
                                ' couldn't find item following this one - store this as preceding in case
                                ' the next item's the one we're looking for
                                previousItem = menuItem
                            End If
                        End If

                    End If
                Next sibling

                ' The neighbour's code is turned into a child index and then into its accessible
                ' object. For example, with 2 commands, item 0's Next neighbour item 1 maps to
                ' child 3.
                If Not itemToFocus Is Nothing Then
                    ' return accessible object for the passed in item index
                    Dim childIndex As Integer = Me._tool.GetAccessibleIndex(itemToFocus.ListToolItemIndex)
                    ' GetAccessibleIndex never returns a negative value, so this test passes
                    ' whenever a neighbour was found.
                    If childIndex >= 0 Then
                        Return Me._tool.GetAccessibleChild(childIndex)
                    End If
                End If

                Return Nothing
            End Function

            Public Overrides ReadOnly Property Parent() As AccessibleObject
                Get
                    Return Me._tool.AccessibilityObject
                End Get
            End Property

            Public Overrides ReadOnly Property Role() As AccessibleRole
                Get
                    Return AccessibleRole.ListItem
                End Get
            End Property

            ''' <summary>
            ''' Selection works only while the owning popup menu is open with an agent; otherwise
            ''' the call does nothing.
            ''' </summary>
            Public Overrides Sub [Select](ByVal flags As AccessibleSelection)
                ' if it's not in a menu then do nothing
                If Not Me._tool.OwnerIsMenuInternal Then
                    Return
                End If

                Dim menuTool As PopupMenuTool = Me._tool.OwningMenuInternal
                ' if it's not open then do nothing
                If Not menuTool.IsMenuAgentCreated OrElse _
                    Not menuTool.IsOpen Then
                    ' NOTE: this may not be an issue right now but when user initiates 
                    ' menu via keyboard we set the selection to this object
                    ' we'll see if that causes any problems (maybe we'll have to explicitly open the menu before setting selection...
                    Return
                End If

                Dim activeItem As ListToolMenuItem = TryCast(menuTool.MenuAgent.ActiveMenuItem, ListToolMenuItem)

                ' Focus, take, extend and add selection all just activate this entry. Open
                ' submenus are closed first, and disabled entries are left as they are.
                If ((flags And AccessibleSelection.TakeFocus) <> 0) OrElse _
                   ((flags And AccessibleSelection.TakeSelection) <> 0) OrElse _
                   ((flags And AccessibleSelection.ExtendSelection) <> 0) OrElse _
                   ((flags And AccessibleSelection.AddSelection) <> 0) Then
                    ' if already active then do nothing
                    If Not activeItem Is Nothing AndAlso _
                        activeItem.ListToolItemIndex = Me._itemIndex Then
                        Return
                    End If

                    ' find the specific item and activate it
                    Dim menuToolItem As ListToolMenuItem
                    ' Searches the agent's current entries for the one with this code, because the
                    ' accessible object holds only a code, not the menu entry.
                    For Each menu As MenuItemBase In menuTool.MenuAgent.MenuItems
                        menuToolItem = TryCast(menu, ListToolMenuItem)
                        If Not menuToolItem Is Nothing AndAlso _
                            menuToolItem.ListToolItemIndex = Me._itemIndex Then

                            If menuToolItem.Enabled Then
                                menuTool.MenuAgent.CloseOpenSubmenuTools(Nothing, False)
                                menuToolItem.Activate()
                            End If
                            Return
                        End If
                    Next menu

                ElseIf ((flags And AccessibleSelection.RemoveSelection) <> 0) Then

                    ' RemoveSelection deactivates the entry only if it is the active one.
                    If Not activeItem Is Nothing AndAlso _
                        activeItem.ListToolItemIndex = Me._itemIndex Then
                        menuTool.MenuAgent.CloseOpenSubmenuTools(Nothing, False)
                        activeItem.Deactivate()
                    End If

                    Return
                End If
            End Sub

            Public Overrides ReadOnly Property State() As AccessibleStates
                Get
                    ' Every entry is selectable. The entry whose code equals the tool's
                    ' SelectedItemIndex is also reported as checked and selected.
                    Dim states As AccessibleStates = AccessibleStates.Selectable

                    If Me._tool.SelectedItemIndex = Me._itemIndex Then
                        states = states Or AccessibleStates.Checked Or _
                            AccessibleStates.Selected
                    End If

                    Return states
                End Get
            End Property

            ''' <summary>
            ''' Exposes the owning list tool to code in the same assembly.
            ''' </summary>
            Friend ReadOnly Property Tool() As ListTool
                Get
                    Return Me._tool
                End Get
            End Property

            ''' <summary>
            ''' Exposes the item code to code in the same assembly.
            ''' </summary>
            Friend ReadOnly Property ItemIndex() As Integer
                Get
                    Return Me._itemIndex
                End Get
            End Property
        End Class
#End Region 'GetAccessibilityObject Method

#Region " ListToolConverter class "
        ''' <summary>
        ''' Lets the designer describe a ListTool as a call to its one-argument String constructor
        ''' with the tool's key.
        ''' </summary>
        Public Class ListToolConverter
            Inherits ExpandableObjectConverter

            Public Overrides Function CanConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal destinationType As System.Type) As Boolean
                ' InstanceDescriptor is added to the base converter's targets so code
                ' serialization can rebuild the tool from its constructor.
                If destinationType Is GetType(InstanceDescriptor) Then
                    Return True
                End If

                Return MyBase.CanConvertTo(context, destinationType)
            End Function

            Public Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object
                If destinationType Is GetType(InstanceDescriptor) Then
                    Dim ctor As Reflection.ConstructorInfo = GetType(ListTool).GetConstructor(New Type() {GetType(String)})
                    Dim tool As ListTool = DirectCast(value, ListTool)

                    ' isComplete is False, so the designer still writes the remaining properties
                    ' after the constructor call.
                    Return New InstanceDescriptor(ctor, New Object() {tool.Key}, False)
                End If

                Return MyBase.ConvertTo(context, culture, value, destinationType)
            End Function
        End Class
#End Region ' ListToolConverter class

#Region " ListToolExtraSharedProps Class "

        ''' <summary>
        ''' Settings shared by every instance of one list tool, created by ExtraSharedProps and
        ''' owned by the root tool. Each setter ignores unchanged values; otherwise it checks that
        ''' the owner may be modified, stores the value and notifies through the owning tool.
        ''' </summary>
        Private Class ListToolExtraSharedProps
            Inherits Infragistics.Shared.SubObjectBase


#Region " Private Vars "

            ''' <summary>
            ''' Tool used for modifiability checks, change notifications and the default more text;
            ''' it is the root tool when one exists.
            ''' </summary>
            Private owningTool As ListTool = Nothing
            ''' <summary>
            ''' Item collection, created on first access. Initialize may replace it with a
            ''' deserialized one.
            ''' </summary>
            Friend _listToolItems As ListToolItemsCollection = Nothing

            ''' <summary>
            ''' Selected index; -1 means no selection. It is not persisted and starts at -1.
            ''' </summary>
            Private _selectedItemIndex As Int32 = -1
            Friend _moreItemsText As String
            ''' <summary>
            ''' Zero means every item is shown, matching the handling in AddListItemsToAgent.
            ''' </summary>
            Friend _maxItemsToDisplay As Int32 = 0
            Friend _displayCheckmark As Boolean = True

#End Region ' Private Vars

#Region " Constructor "

            Friend Sub New(ByVal owningTool As ListTool)
                Me.owningTool = owningTool
                ' Seeds the text from the owner's overridable default, so a derived tool can start
                ' with its own prompt.
                Me._moreItemsText = Me.owningTool.DefaultMoreItemsText
            End Sub

#End Region ' Constructor

#Region " Propertie Implementations "

#Region " DisplayCheckmark "

            Friend Property DisplayCheckmark() As Boolean
                Get
                    Return Me._displayCheckmark
                End Get
                Set(ByVal Value As Boolean)
                    If Value <> Me._displayCheckmark Then
                        ' Fails before the stored value changes when the owning tool may not be
                        ' modified.
                        owningTool.VerifyCanBeModified()

                        Me._displayCheckmark = Value

                        Me.owningTool.CallNotifyPropChange(PropertyIds.DisplayCheckmark)
                    End If
                End Set
            End Property

#End Region ' DisplayCheckmark

#Region " ListToolItems "

            Friend ReadOnly Property ListToolItems() As ListToolItemsCollection
                Get
                    If Me._listToolItems Is Nothing Then
                        Me._listToolItems = New ListToolItemsCollection(owningTool)
                        ' The collection's change events are sent to the owning tool, where
                        ' OnSubObjectPropChanged resets menu drop-downs and raises ListToolItems
                        ' changes.
                        AddHandler Me._listToolItems.SubObjectPropChanged, owningTool.GetSubObjectPropChangeHandler()
                    End If
                    Return Me._listToolItems
                End Get
            End Property

#End Region ' ListToolItems

#Region " MaxItemsToDisplay "

            Friend Property MaxItemsToDisplay() As Int32
                Get
                    Return Me._maxItemsToDisplay
                End Get
                Set(ByVal Value As Int32)
                    If Value <> Me._maxItemsToDisplay Then
                        owningTool.VerifyCanBeModified()

                        Me._maxItemsToDisplay = Value

                        Me.owningTool.CallNotifyPropChange(PropertyIds.MaxItemsToDisplay)
                    End If
                End Set
            End Property

#End Region ' MaxItemsToDisplay

#Region " MoreItemsText "

            Public Property MoreItemsText() As String
                Get
                    Return Me._moreItemsText
                End Get
                Set(ByVal Value As String)
                    ' String comparison with <> skips the update when the text is unchanged.
                    If Me._moreItemsText <> Value Then
                        owningTool.VerifyCanBeModified()

                        Me._moreItemsText = Value

                        Me.owningTool.CallNotifyPropChange(PropertyIds.MoreItemsText)
                    End If
                End Set
            End Property

#End Region ' MoreItemsText

#Region " SelectedItemIndex "

            Friend Property SelectedItemIndex() As Int32
                Get
                    ' We need to make sure this value is never greater than
                    ' the number of items.
                    If Me._selectedItemIndex > Me.ListToolItems.Count - 1 Then
                        ' The clamp is stored, not just returned. With an empty list, Count - 1 is
                        ' -1, which also clears the selection.
                        Me._selectedItemIndex = Me.ListToolItems.Count - 1
                    End If
                    Return Me._selectedItemIndex
                End Get
                Set(ByVal Value As Int32)

                    If Value <> Me._selectedItemIndex Then

                        ' The modifiability check runs only for a changed value, before the range
                        ' check.
                        owningTool.VerifyCanBeModified()

                        If Value < 0 Then
                            Me._selectedItemIndex = -1
                        End If

                        ' An index past the last item throws ArgumentOutOfRangeException, and the
                        ' stored value is left unchanged.
                        If Value > Me.ListToolItems.Count - 1 Then
                            Throw New System.ArgumentOutOfRangeException(SR.GetString("LE_V2_Exception_11"))
                        Else
                            Me._selectedItemIndex = Value
                        End If

                    End If

                End Set
            End Property

#End Region ' SelectedItemIndex

#End Region ' Propertie Implementations

        End Class

#End Region ' ListToolExtraSharedProps Class

    End Class

#End Region ' ListTool class

End Namespace
