' Holds the keyboard mappings for the explorer bar control as a collection of
' UltraExplorerBarKeyActionMapping entries. Each entry ties a key and modifier-key conditions to
' an UltraExplorerBarAction that applies only when the control's UltraExplorerBarStates fit the
' entry's state masks. LoadDefaultMappings fills the collection from a fixed table, while the
' indexer, the enumerator, CopyTo and IsActionAllowed use storage kept by KeyActionMappingsBase.
' Each of those four accessors calls VerifyMappingsAreLoaded before it touches the list, so that
' base-class check always runs ahead of the access. IsActionAllowed walks the entries by index and
' stops at the first one for the requested action whose state masks fit the given state. A
' separate per-action table of two Long values is built in CreateActionStateMappingsCollection and
' handed to the base class.
#Region "Imports"

Imports System.Windows.Forms
Imports Infragistics.Shared

#End Region ' Imports

Namespace Infragistics.Win.UltraWinExplorerBar

    ''' <summary>
    ''' Defines a collection 'UltraExplorerBarKeyActionMapping' items.
    ''' </summary>
    Public Class UltraExplorerBarKeyActionMappingsCollection
        Inherits KeyActionMappingsBase

        ''' <summary>
        ''' Nothing in this constructor adds mappings. The default table only enters the collection
        ''' through LoadDefaultMappings, and other entries only through a caller's own Add calls.
        ''' </summary>
        Public Sub New()
            ' The value 75 is passed unchanged to the KeyActionMappingsBase constructor, and its
            ' effect is decided there rather than in this class.
            MyBase.New(75)
        End Sub

        ''' <summary>
        ''' Sets up the default key action mappings.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">When creating customized key mappings it usually doesn't hurt to call 
        ''' this method first to load the default mappings and then add customized mappings or remove
        ''' unwanted mappings. Refer to the documentation for more information.</p>
        ''' </remarks>
        Public Overrides Sub LoadDefaultMappings()

            ' Each literal entry is built from six arguments: the key, the action, two
            ' UltraExplorerBarStates masks and two SpecialKeys masks. Every entry except the two
            ' F2 entries and the Enter and Escape entries that exit edit mode carries InEditMode
            ' in its first state mask; those two exit entries carry it in the second. Keys repeat
            ' with different masks. For example, Up in the Visual Studio 2005 toolbox state has
            ' two entries that differ only in their action and in whether Ctrl sits in the first
            ' or the second special-key mask, so the modifier is what separates them.
            For Each kamap As UltraExplorerBarKeyActionMapping In New UltraExplorerBarKeyActionMapping() { _
                New UltraExplorerBarKeyActionMapping(Keys.Up, UltraExplorerBarAction.ActivatePreviousGroupOrItem, UltraExplorerBarStates.InEditMode Or UltraExplorerBarStates.VisualStudio2005ToolboxMode, UltraExplorerBarStates.ActiveGroupOrItemExists, 0, 0), _
                New UltraExplorerBarKeyActionMapping(Keys.Up, UltraExplorerBarAction.ActivateAndCheckPreviousGroupOrItem, UltraExplorerBarStates.InEditMode, UltraExplorerBarStates.ActiveGroupOrItemExists Or UltraExplorerBarStates.VisualStudio2005ToolboxMode, SpecialKeys.Ctrl, 0), _
                New UltraExplorerBarKeyActionMapping(Keys.Up, UltraExplorerBarAction.ActivateAndCheckLastItemInPreviousGroup, UltraExplorerBarStates.InEditMode, UltraExplorerBarStates.ActiveGroupOrItemExists Or UltraExplorerBarStates.VisualStudio2005ToolboxMode, 0, SpecialKeys.Ctrl), _
                New UltraExplorerBarKeyActionMapping(Keys.Up, UltraExplorerBarAction.ActivatePreviousGroup, UltraExplorerBarStates.InEditMode, UltraExplorerBarStates.OutlookNavigationPaneMode Or UltraExplorerBarStates.QuickCustomizeButtonActive, 0, 0), _
                New UltraExplorerBarKeyActionMapping(Keys.Down, UltraExplorerBarAction.ActivateNextGroupOrItem, UltraExplorerBarStates.InEditMode Or UltraExplorerBarStates.VisualStudio2005ToolboxMode, UltraExplorerBarStates.ActiveGroupOrItemExists, 0, 0), _
                New UltraExplorerBarKeyActionMapping(Keys.Down, UltraExplorerBarAction.ActivateAndCheckNextGroupOrItem, UltraExplorerBarStates.InEditMode, UltraExplorerBarStates.ActiveGroupOrItemExists Or UltraExplorerBarStates.VisualStudio2005ToolboxMode, SpecialKeys.Ctrl, 0), _
                New UltraExplorerBarKeyActionMapping(Keys.Down, UltraExplorerBarAction.ActivateAndCheckFirstItemInNextGroup, UltraExplorerBarStates.InEditMode, UltraExplorerBarStates.ActiveGroupOrItemExists Or UltraExplorerBarStates.VisualStudio2005ToolboxMode, 0, SpecialKeys.Ctrl), _
                New UltraExplorerBarKeyActionMapping(Keys.Down, UltraExplorerBarAction.ActivateQuickCustomizeButton, UltraExplorerBarStates.InEditMode, UltraExplorerBarStates.ActiveGroupExists Or UltraExplorerBarStates.OutlookNavigationPaneMode Or UltraExplorerBarStates.ActiveGroupIsLastActivateableGroup, 0, 0), _
                New UltraExplorerBarKeyActionMapping(Keys.Down, UltraExplorerBarAction.DoNothing, UltraExplorerBarStates.InEditMode, UltraExplorerBarStates.OutlookNavigationPaneMode Or UltraExplorerBarStates.QuickCustomizeButtonActive, 0, 0), _
                New UltraExplorerBarKeyActionMapping(Keys.PageUp, UltraExplorerBarAction.ScrollPageUp, UltraExplorerBarStates.InEditMode, UltraExplorerBarStates.ActiveItemExists Or UltraExplorerBarStates.ListbarMode Or UltraExplorerBarStates.ActiveItemIsFirstCurrentlyVisibleItemInGroup, 0, 0), _
                New UltraExplorerBarKeyActionMapping(Keys.PageUp, UltraExplorerBarAction.ScrollPageUp, UltraExplorerBarStates.InEditMode, UltraExplorerBarStates.ActiveGroupOrItemExists Or UltraExplorerBarStates.ExplorerBarMode Or UltraExplorerBarStates.ActiveGroupOrItemIsFirstCurrentlyVisibleGroupOrItem, 0, 0), _
                New UltraExplorerBarKeyActionMapping(Keys.PageUp, UltraExplorerBarAction.ScrollPageUpThenActivateAndCheckFirstVisibleGroupOrItem, UltraExplorerBarStates.InEditMode, UltraExplorerBarStates.ActiveGroupOrItemExists Or UltraExplorerBarStates.ActiveGroupOrItemIsFirstCurrentlyVisibleGroupOrItem Or UltraExplorerBarStates.VisualStudio2005ToolboxMode, 0, 0), _
                New UltraExplorerBarKeyActionMapping(Keys.PageUp, UltraExplorerBarAction.ActivateAndCheckFirstCurrentlyVisibleGroupOrItem, UltraExplorerBarStates.InEditMode Or UltraExplorerBarStates.ActiveGroupOrItemIsFirstCurrentlyVisibleGroupOrItem, UltraExplorerBarStates.ActiveGroupOrItemExists Or UltraExplorerBarStates.VisualStudio2005ToolboxMode, 0, 0), _
                New UltraExplorerBarKeyActionMapping(Keys.PageUp, UltraExplorerBarAction.ActivateFirstCurrentlyVisibleItem, UltraExplorerBarStates.InEditMode Or UltraExplorerBarStates.ActiveItemIsFirstCurrentlyVisibleItemInGroup, UltraExplorerBarStates.ActiveItemExists Or UltraExplorerBarStates.ListbarMode, 0, 0), _
                New UltraExplorerBarKeyActionMapping(Keys.PageUp, UltraExplorerBarAction.ActivateFirstCurrentlyVisibleGroupOrItem, UltraExplorerBarStates.InEditMode Or UltraExplorerBarStates.ActiveGroupOrItemIsFirstCurrentlyVisibleGroupOrItem, UltraExplorerBarStates.ActiveGroupOrItemExists Or UltraExplorerBarStates.ExplorerBarMode, 0, 0), _
                New UltraExplorerBarKeyActionMapping(Keys.PageDown, UltraExplorerBarAction.ScrollPageDown, UltraExplorerBarStates.InEditMode, UltraExplorerBarStates.ActiveItemExists Or UltraExplorerBarStates.ListbarMode Or UltraExplorerBarStates.ActiveItemIsLastCurrentlyVisibleItemInGroup, 0, 0), _
                New UltraExplorerBarKeyActionMapping(Keys.PageDown, UltraExplorerBarAction.ScrollPageDown, UltraExplorerBarStates.InEditMode, UltraExplorerBarStates.ActiveGroupOrItemExists Or UltraExplorerBarStates.ExplorerBarMode Or UltraExplorerBarStates.ActiveGroupOrItemIsLastCurrentlyVisibleGroupOrItem, 0, 0), _
                New UltraExplorerBarKeyActionMapping(Keys.PageDown, UltraExplorerBarAction.ScrollPageDownThenActivateAndCheckLastVisibleGroupOrItem, UltraExplorerBarStates.InEditMode, UltraExplorerBarStates.ActiveGroupOrItemExists Or UltraExplorerBarStates.ActiveGroupOrItemIsLastCurrentlyVisibleGroupOrItem Or UltraExplorerBarStates.VisualStudio2005ToolboxMode, 0, 0), _
                New UltraExplorerBarKeyActionMapping(Keys.PageDown, UltraExplorerBarAction.ActivateLastCurrentlyVisibleItem, UltraExplorerBarStates.InEditMode Or UltraExplorerBarStates.VisualStudio2005ToolboxMode, UltraExplorerBarStates.ActiveItemExists, 0, 0), _
                New UltraExplorerBarKeyActionMapping(Keys.PageDown, UltraExplorerBarAction.ActivateLastCurrentlyVisibleGroupOrItem, UltraExplorerBarStates.InEditMode Or UltraExplorerBarStates.ActiveGroupOrItemIsLastCurrentlyVisibleGroupOrItem, UltraExplorerBarStates.ActiveGroupOrItemExists Or UltraExplorerBarStates.ExplorerBarMode, 0, 0), _
                New UltraExplorerBarKeyActionMapping(Keys.PageDown, UltraExplorerBarAction.ActivateAndCheckLastCurrentlyVisibleGroupOrItem, UltraExplorerBarStates.InEditMode Or UltraExplorerBarStates.ActiveGroupOrItemIsLastCurrentlyVisibleGroupOrItem, UltraExplorerBarStates.ActiveGroupOrItemExists Or UltraExplorerBarStates.VisualStudio2005ToolboxMode, 0, 0), _
                New UltraExplorerBarKeyActionMapping(Keys.Enter, UltraExplorerBarAction.ClickActiveGroup, UltraExplorerBarStates.InEditMode Or UltraExplorerBarStates.ActiveGroupIsSelected, UltraExplorerBarStates.ActiveGroupExists Or UltraExplorerBarStates.ListbarMode, 0, 0), _
                New UltraExplorerBarKeyActionMapping(Keys.Enter, UltraExplorerBarAction.ClickActiveGroup, UltraExplorerBarStates.InEditMode Or UltraExplorerBarStates.ActiveGroupIsSelected, UltraExplorerBarStates.ActiveGroupExists Or UltraExplorerBarStates.OutlookNavigationPaneMode, 0, 0), _
                New UltraExplorerBarKeyActionMapping(Keys.Enter, UltraExplorerBarAction.ClickActiveGroup, UltraExplorerBarStates.InEditMode, UltraExplorerBarStates.ActiveGroupExists Or UltraExplorerBarStates.ExplorerBarMode, 0, 0), _
                New UltraExplorerBarKeyActionMapping(Keys.Enter, UltraExplorerBarAction.ClickActiveGroup, UltraExplorerBarStates.InEditMode, UltraExplorerBarStates.ActiveGroupExists Or UltraExplorerBarStates.VisualStudio2005ToolboxMode, 0, 0), _
                New UltraExplorerBarKeyActionMapping(Keys.Enter, UltraExplorerBarAction.ClickActiveItem, UltraExplorerBarStates.InEditMode, UltraExplorerBarStates.ActiveItemExists, 0, 0), _
                New UltraExplorerBarKeyActionMapping(Keys.Space, UltraExplorerBarAction.ClickActiveItem, UltraExplorerBarStates.InEditMode, UltraExplorerBarStates.ActiveItemExists, 0, 0), _
                New UltraExplorerBarKeyActionMapping(Keys.Enter, UltraExplorerBarAction.ExitEditMode, 0, UltraExplorerBarStates.InEditMode, 0, 0), _
                New UltraExplorerBarKeyActionMapping(Keys.Enter, UltraExplorerBarAction.DisplayQuickCustomizeMenu, UltraExplorerBarStates.InEditMode, UltraExplorerBarStates.OutlookNavigationPaneMode Or UltraExplorerBarStates.QuickCustomizeButtonActive, 0, 0), _
                New UltraExplorerBarKeyActionMapping(Keys.Space, UltraExplorerBarAction.ClickActiveGroup, UltraExplorerBarStates.InEditMode Or UltraExplorerBarStates.ActiveGroupIsSelected, UltraExplorerBarStates.ActiveGroupExists Or UltraExplorerBarStates.ListbarMode, 0, 0), _
                New UltraExplorerBarKeyActionMapping(Keys.Space, UltraExplorerBarAction.ClickActiveGroup, UltraExplorerBarStates.InEditMode Or UltraExplorerBarStates.ActiveGroupIsSelected, UltraExplorerBarStates.ActiveGroupExists Or UltraExplorerBarStates.OutlookNavigationPaneMode, 0, 0), _
                New UltraExplorerBarKeyActionMapping(Keys.Space, UltraExplorerBarAction.ClickActiveGroup, UltraExplorerBarStates.InEditMode, UltraExplorerBarStates.ActiveGroupExists Or UltraExplorerBarStates.ExplorerBarMode, 0, 0), _
                New UltraExplorerBarKeyActionMapping(Keys.Space, UltraExplorerBarAction.DisplayQuickCustomizeMenu, UltraExplorerBarStates.InEditMode, UltraExplorerBarStates.OutlookNavigationPaneMode Or UltraExplorerBarStates.QuickCustomizeButtonActive, 0, 0), _
                New UltraExplorerBarKeyActionMapping(Keys.Escape, UltraExplorerBarAction.ExitEditMode, 0, UltraExplorerBarStates.InEditMode, 0, 0), _
                New UltraExplorerBarKeyActionMapping(Keys.Home, UltraExplorerBarAction.ActivateFirstGroup, UltraExplorerBarStates.InEditMode Or UltraExplorerBarStates.VisualStudio2005ToolboxMode, UltraExplorerBarStates.ActiveGroupExists, 0, 0), _
                New UltraExplorerBarKeyActionMapping(Keys.Home, UltraExplorerBarAction.ActivateFirstGroup, UltraExplorerBarStates.InEditMode Or UltraExplorerBarStates.VisualStudio2005ToolboxMode, 0, 0, SpecialKeys.Shift), _
                New UltraExplorerBarKeyActionMapping(Keys.Home, UltraExplorerBarAction.ActivateFirstItemInSameGroup, UltraExplorerBarStates.ActiveItemIsFirstItemInGroup Or UltraExplorerBarStates.InEditMode Or UltraExplorerBarStates.VisualStudio2005ToolboxMode, UltraExplorerBarStates.ActiveItemExists, 0, 0), _
                New UltraExplorerBarKeyActionMapping(Keys.Home, UltraExplorerBarAction.ActivateAndCheckFirstItemInSameGroup, UltraExplorerBarStates.ActiveItemIsFirstItemInGroup Or UltraExplorerBarStates.InEditMode, UltraExplorerBarStates.ActiveGroupOrItemExists Or UltraExplorerBarStates.VisualStudio2005ToolboxMode, SpecialKeys.Ctrl, 0), _
                New UltraExplorerBarKeyActionMapping(Keys.Home, UltraExplorerBarAction.ActivateAndCheckFirstGroup, UltraExplorerBarStates.InEditMode, UltraExplorerBarStates.ActiveGroupOrItemExists Or UltraExplorerBarStates.VisualStudio2005ToolboxMode, 0, SpecialKeys.Ctrl), _
                New UltraExplorerBarKeyActionMapping(Keys.Home, UltraExplorerBarAction.ActivateGroupContainingActiveItem, UltraExplorerBarStates.InEditMode Or UltraExplorerBarStates.VisualStudio2005ToolboxMode, UltraExplorerBarStates.ActiveItemExists Or UltraExplorerBarStates.ActiveItemIsFirstItemInGroup, 0, 0), _
                New UltraExplorerBarKeyActionMapping(Keys.Tab, UltraExplorerBarAction.ActivateFirstGroupOrItem, UltraExplorerBarStates.ActiveGroupOrItemExists Or UltraExplorerBarStates.InEditMode Or UltraExplorerBarStates.VisualStudio2005ToolboxMode, UltraExplorerBarStates.ActivateableGroupOrItemExists, SpecialKeys.Shift, 0), _
                New UltraExplorerBarKeyActionMapping(Keys.Tab, UltraExplorerBarAction.TabNextFromActiveGroupOrItem, UltraExplorerBarStates.InEditMode Or UltraExplorerBarStates.VisualStudio2005ToolboxMode, UltraExplorerBarStates.CanTabNextFromActiveGroupOrItem, SpecialKeys.Shift, 0), _
                New UltraExplorerBarKeyActionMapping(Keys.Tab, UltraExplorerBarAction.TabPreviousFromActiveGroupOrItem, UltraExplorerBarStates.InEditMode Or UltraExplorerBarStates.VisualStudio2005ToolboxMode, UltraExplorerBarStates.CanTabPreviousFromActiveGroupOrItem, 0, SpecialKeys.Shift), _
                New UltraExplorerBarKeyActionMapping(Keys.Tab, UltraExplorerBarAction.ActivateLastGroupOrItem, UltraExplorerBarStates.ActiveGroupOrItemExists Or UltraExplorerBarStates.InEditMode Or UltraExplorerBarStates.VisualStudio2005ToolboxMode, UltraExplorerBarStates.ActivateableGroupOrItemExists, 0, SpecialKeys.Shift), _
                New UltraExplorerBarKeyActionMapping(Keys.Tab, UltraExplorerBarAction.ActivateAndCheckNextGroupOrItem, UltraExplorerBarStates.ActiveItemIsLastItemInGroup Or UltraExplorerBarStates.InEditMode, UltraExplorerBarStates.ActiveItemExists Or UltraExplorerBarStates.VisualStudio2005ToolboxMode, SpecialKeys.Shift, 0), _
                New UltraExplorerBarKeyActionMapping(Keys.Tab, UltraExplorerBarAction.ActivateAndCheckFirstItemInSameGroup, UltraExplorerBarStates.InEditMode, UltraExplorerBarStates.ActiveItemExists Or UltraExplorerBarStates.ActiveItemIsLastItemInGroup Or UltraExplorerBarStates.VisualStudio2005ToolboxMode, SpecialKeys.Shift, 0), _
                New UltraExplorerBarKeyActionMapping(Keys.Tab, UltraExplorerBarAction.ActivateAndCheckFirstItemInSameGroup, UltraExplorerBarStates.InEditMode, UltraExplorerBarStates.ActiveGroupExists Or UltraExplorerBarStates.VisualStudio2005ToolboxMode, SpecialKeys.Shift, 0), _
                New UltraExplorerBarKeyActionMapping(Keys.Tab, UltraExplorerBarAction.ActivateAndCheckPreviousGroupOrItem, UltraExplorerBarStates.ActiveItemIsFirstItemInGroup Or UltraExplorerBarStates.InEditMode, UltraExplorerBarStates.ActiveItemExists Or UltraExplorerBarStates.VisualStudio2005ToolboxMode, 0, SpecialKeys.Shift), _
                New UltraExplorerBarKeyActionMapping(Keys.Tab, UltraExplorerBarAction.ActivateAndCheckLastItemInSameGroup, UltraExplorerBarStates.InEditMode, UltraExplorerBarStates.ActiveItemExists Or UltraExplorerBarStates.ActiveItemIsFirstItemInGroup Or UltraExplorerBarStates.VisualStudio2005ToolboxMode, 0, SpecialKeys.Shift), _
                New UltraExplorerBarKeyActionMapping(Keys.Tab, UltraExplorerBarAction.ActivateAndCheckLastItemInSameGroup, UltraExplorerBarStates.InEditMode, UltraExplorerBarStates.ActiveGroupExists Or UltraExplorerBarStates.VisualStudio2005ToolboxMode, 0, SpecialKeys.Shift), _
                New UltraExplorerBarKeyActionMapping(Keys.End, UltraExplorerBarAction.ActivateLastGroup, UltraExplorerBarStates.InEditMode Or UltraExplorerBarStates.LastGroupIsSelected, UltraExplorerBarStates.ActiveItemIsLastItemInGroup Or UltraExplorerBarStates.ListbarMode, 0, 0), _
                New UltraExplorerBarKeyActionMapping(Keys.End, UltraExplorerBarAction.ActivateLastItemInLastGroup, UltraExplorerBarStates.InEditMode, UltraExplorerBarStates.ActiveItemExists Or UltraExplorerBarStates.ActiveItemIsLastItemInGroup Or UltraExplorerBarStates.ExplorerBarMode, SpecialKeys.Shift, 0), _
                New UltraExplorerBarKeyActionMapping(Keys.End, UltraExplorerBarAction.ActivateLastItemInLastGroup, UltraExplorerBarStates.InEditMode, UltraExplorerBarStates.ExplorerBarMode, 0, SpecialKeys.Shift), _
                New UltraExplorerBarKeyActionMapping(Keys.End, UltraExplorerBarAction.ActivateLastItemInLastGroup, UltraExplorerBarStates.InEditMode Or UltraExplorerBarStates.ActiveGroupExpanded, UltraExplorerBarStates.ActiveGroupExists Or UltraExplorerBarStates.ExplorerBarMode, 0, 0), _
                New UltraExplorerBarKeyActionMapping(Keys.End, UltraExplorerBarAction.ActivateLastItemInLastGroup, UltraExplorerBarStates.InEditMode, UltraExplorerBarStates.ListbarMode Or UltraExplorerBarStates.LastGroupIsSelected, 0, 0), _
                New UltraExplorerBarKeyActionMapping(Keys.End, UltraExplorerBarAction.ActivateLastItemInSameGroup, UltraExplorerBarStates.ActiveItemIsLastItemInGroup Or UltraExplorerBarStates.InEditMode Or UltraExplorerBarStates.VisualStudio2005ToolboxMode, UltraExplorerBarStates.ActiveGroupOrItemExists, SpecialKeys.Shift, 0), _
                New UltraExplorerBarKeyActionMapping(Keys.End, UltraExplorerBarAction.ActivateAndCheckLastItemInSameGroup, UltraExplorerBarStates.ActiveItemIsLastItemInGroup Or UltraExplorerBarStates.InEditMode, UltraExplorerBarStates.ActiveGroupOrItemExists Or UltraExplorerBarStates.VisualStudio2005ToolboxMode, SpecialKeys.Ctrl, 0), _
                New UltraExplorerBarKeyActionMapping(Keys.End, UltraExplorerBarAction.ActivateAndCheckLastGroup, UltraExplorerBarStates.InEditMode Or UltraExplorerBarStates.LastGroupIsSelected, UltraExplorerBarStates.ActivateableGroupOrItemExists Or UltraExplorerBarStates.VisualStudio2005ToolboxMode, 0, SpecialKeys.Ctrl), _
                New UltraExplorerBarKeyActionMapping(Keys.F2, UltraExplorerBarAction.EditActiveGroup, 0, UltraExplorerBarStates.ActiveGroupExists Or UltraExplorerBarStates.ActiveGroupOrItemIsEditable, 0, 0), _
                New UltraExplorerBarKeyActionMapping(Keys.F2, UltraExplorerBarAction.EditActiveItem, 0, UltraExplorerBarStates.ActiveItemExists Or UltraExplorerBarStates.ActiveGroupOrItemIsEditable, 0, 0), _
                New UltraExplorerBarKeyActionMapping(Keys.Right, UltraExplorerBarAction.ActivateNextGroup, UltraExplorerBarStates.InEditMode Or UltraExplorerBarStates.ActiveGroupIsLastGroup, UltraExplorerBarStates.ActiveGroupExists Or UltraExplorerBarStates.ExplorerBarMode Or UltraExplorerBarStates.IsMultiColumn, 0, 0), _
                New UltraExplorerBarKeyActionMapping(Keys.Right, UltraExplorerBarAction.ActivateNextGroup, UltraExplorerBarStates.InEditMode Or UltraExplorerBarStates.ActiveItemIsInLastGroup Or UltraExplorerBarStates.GroupFollowingActiveItemGroupExpanded, UltraExplorerBarStates.ActiveItemExists Or UltraExplorerBarStates.ExplorerBarMode Or UltraExplorerBarStates.IsMultiColumn, 0, 0), _
                New UltraExplorerBarKeyActionMapping(Keys.Right, UltraExplorerBarAction.ActivateNextGroup, UltraExplorerBarStates.InEditMode Or UltraExplorerBarStates.ActiveGroupIsLastActivateableGroup, UltraExplorerBarStates.ActiveGroupExists Or UltraExplorerBarStates.OutlookNavigationPaneMode, 0, 0), _
                New UltraExplorerBarKeyActionMapping(Keys.Right, UltraExplorerBarAction.ActivateFirstItemInNextGroup, UltraExplorerBarStates.InEditMode Or UltraExplorerBarStates.ActiveItemIsInLastGroup, UltraExplorerBarStates.ActiveItemExists Or UltraExplorerBarStates.GroupFollowingActiveItemGroupExpanded Or UltraExplorerBarStates.ExplorerBarMode Or UltraExplorerBarStates.IsMultiColumn, 0, 0), _
                New UltraExplorerBarKeyActionMapping(Keys.Right, UltraExplorerBarAction.ActivateQuickCustomizeButton, UltraExplorerBarStates.InEditMode, UltraExplorerBarStates.ActiveGroupExists Or UltraExplorerBarStates.OutlookNavigationPaneMode Or UltraExplorerBarStates.ActiveGroupIsLastActivateableGroup, 0, 0), _
                New UltraExplorerBarKeyActionMapping(Keys.Right, UltraExplorerBarAction.DisplayQuickCustomizeMenu, UltraExplorerBarStates.InEditMode, UltraExplorerBarStates.OutlookNavigationPaneMode Or UltraExplorerBarStates.QuickCustomizeButtonActive, 0, 0), _
                New UltraExplorerBarKeyActionMapping(Keys.Right, UltraExplorerBarAction.ClickActiveGroup, UltraExplorerBarStates.InEditMode Or UltraExplorerBarStates.ActiveGroupExpanded, UltraExplorerBarStates.ActiveGroupExists Or UltraExplorerBarStates.VisualStudio2005ToolboxMode, 0, 0), _
                New UltraExplorerBarKeyActionMapping(Keys.Left, UltraExplorerBarAction.ActivatePreviousGroup, UltraExplorerBarStates.ActiveGroupIsFirstGroup Or UltraExplorerBarStates.InEditMode, UltraExplorerBarStates.ActiveGroupExists Or UltraExplorerBarStates.ExplorerBarMode Or UltraExplorerBarStates.IsMultiColumn, 0, 0), _
                New UltraExplorerBarKeyActionMapping(Keys.Left, UltraExplorerBarAction.ActivatePreviousGroup, UltraExplorerBarStates.ActiveItemIsInFirstGroup Or UltraExplorerBarStates.GroupPreceedingActiveItemGroupExpanded Or UltraExplorerBarStates.InEditMode, UltraExplorerBarStates.ActiveItemExists Or UltraExplorerBarStates.ExplorerBarMode Or UltraExplorerBarStates.IsMultiColumn, 0, 0), _
                New UltraExplorerBarKeyActionMapping(Keys.Left, UltraExplorerBarAction.ActivatePreviousGroup, UltraExplorerBarStates.InEditMode, UltraExplorerBarStates.ActiveGroupExists Or UltraExplorerBarStates.OutlookNavigationPaneMode, 0, 0), _
                New UltraExplorerBarKeyActionMapping(Keys.Left, UltraExplorerBarAction.ActivatePreviousGroup, UltraExplorerBarStates.InEditMode, UltraExplorerBarStates.OutlookNavigationPaneMode Or UltraExplorerBarStates.QuickCustomizeButtonActive, 0, 0), _
                New UltraExplorerBarKeyActionMapping(Keys.Left, UltraExplorerBarAction.ActivateFirstItemInPreviousGroup, UltraExplorerBarStates.ActiveItemIsInFirstGroup Or UltraExplorerBarStates.InEditMode, UltraExplorerBarStates.ActiveItemExists Or UltraExplorerBarStates.GroupPreceedingActiveItemGroupExpanded Or UltraExplorerBarStates.ExplorerBarMode Or UltraExplorerBarStates.IsMultiColumn, 0, 0), _
                New UltraExplorerBarKeyActionMapping(Keys.Left, UltraExplorerBarAction.ClickActiveGroup, UltraExplorerBarStates.InEditMode, UltraExplorerBarStates.ActiveGroupExists Or UltraExplorerBarStates.ActiveGroupExpanded Or UltraExplorerBarStates.VisualStudio2005ToolboxMode, 0, 0) _
            }

                ' Entries are passed to Add one at a time, in the order they are written in the
                ' table above. Nothing here clears the collection first. Any mappings it already
                ' holds are left in place, and the whole table is added on top of them, even when
                ' an identical default is already present. Callers who want only the defaults must
                ' empty the collection before calling this method.
                Me.Add(kamap)
            Next

        End Sub

        ''' <summary>
        ''' Indexer property. Gets or sets the UltraExplorerBarKeyActionMapping item at the specified index.
        ''' </summary>
        Default Public Overloads Property Item(ByVal index As Integer) As UltraExplorerBarKeyActionMapping
            Get
                ' Called before GetItem so that an index lookup never skips the base class's
                ' loading check. IsActionAllowed reads each element through this getter, so the
                ' check also runs once per element during its scan.
                VerifyMappingsAreLoaded()
                ' GetItem returns the base class's untyped entry, and DirectCast converts it to
                ' the mapping type. An entry of any other type raises InvalidCastException, while
                ' an entry that is Nothing comes back as Nothing.
                Return DirectCast(MyBase.GetItem(index), UltraExplorerBarKeyActionMapping)
            End Get
            Set(ByVal value As UltraExplorerBarKeyActionMapping)
                ' The setter runs the same loading check as the getter. An index write therefore
                ' acts on the list as it stands after that check, just as a read does.
                VerifyMappingsAreLoaded()
                ' Writes through the base List directly and overwrites the entry at that position.
                ' The parameter type keeps the value a mapping at compile time. There is no check
                ' here for another entry elsewhere in the collection with the same key or action.
                MyBase.List(index) = value
            End Set
        End Property

        ''' <summary>
        ''' Returns a strongly typed enumerator.
        ''' </summary>
        Public Shadows Function GetEnumerator() As UltraExplorerBarKeyActionMappingEnumerator
            ' GetEnumerator is declared Shadows. For Each over a variable typed as this collection
            ' gets the typed enumerator, while code that holds the collection through a base or
            ' interface type gets the base enumerator instead.
            VerifyMappingsAreLoaded()
            ' The enumerator receives this collection instance and reads entries from it through
            ' DisposableObjectEnumeratorBase.
            Return New UltraExplorerBarKeyActionMappingEnumerator(Me)
        End Function

        ''' <summary>
        ''' Returns true if the specified action maps to it is not explicitly disallowed.
        ''' </summary>
        Public Overloads Function IsActionAllowed(ByVal actionCode As UltraExplorerBarAction, ByVal currentState As UltraExplorerBarStates) As Boolean
            ' The loading check runs once, before Me.Count is read for the loop bound. Each Me(i)
            ' inside the loop goes through the indexer, which repeats the check.
            VerifyMappingsAreLoaded()

            ' Walks from index zero to Count minus one and returns at the first fitting entry.
            ' Entry order only decides which fitting entry is found first, not the result, because
            ' a single fitting mapping for the action is enough. An empty collection skips the
            ' loop and falls through to the final False.
            For i As Integer = 0 To Me.Count - 1
                ' Me(i) is the Default Item property above, so each element arrives already cast
                ' to UltraExplorerBarKeyActionMapping.
                Dim ka As UltraExplorerBarKeyActionMapping = Me(i)

                ' If the specified state contains all of the states required for the action, and the
                ' state does not contain any of the disallowed states, then the action is considered
                ' enabled.
                If ka.ActionCode = actionCode AndAlso _
                  (CLng(currentState) And CLng(ka.StateRequired)) = CLng(ka.StateRequired) AndAlso _
                  (CLng(currentState) And CLng(ka.StateDisallowed)) = 0 Then
                    ' Both masks are widened with CLng and compared as 64-bit integers. For
                    ' example, with StateRequired 5 and currentState 7, 7 And 5 is 5, so every
                    ' required bit is present; with StateDisallowed 8, 7 And 8 is 0, so the entry
                    ' fits and True is returned. If StateDisallowed were 2, 7 And 2 would be 2 and
                    ' the entry would be skipped. A StateRequired of 0 passes the first test for
                    ' any state. The entry's key and special-key masks play no part in this test.
                    Return True
                End If
            Next

            ' Reached when no entry names the action, when every entry that names it fails a state
            ' test, or when the collection is empty. An action with no mapping at all is therefore
            ' reported as not allowed.
            Return False
        End Function

        ''' <summary>
        ''' Copies the elements of the collection to an array.
        ''' </summary>
        Public Overloads Sub CopyTo(ByVal array As UltraExplorerBarKeyActionMapping(), ByVal index As Integer)
            ' Runs the same loading check as the other accessors, so the copy reads the list after
            ' the base class has applied that check.
            VerifyMappingsAreLoaded()
            ' The typed array overload passes array and index unchanged to the base CopyTo. Any
            ' checks on bounds or array size happen in that base call, not here.
            MyBase.CopyTo(array, index)
        End Sub


        ''' <summary>
        ''' Returns a strongly typed enumerator for enumerating UltraExplorerBarKeyActionMapping objects.
        ''' </summary>
        Public Class UltraExplorerBarKeyActionMappingEnumerator
            Inherits DisposableObjectEnumeratorBase

            ''' <summary>
            ''' Typed enumerator for the collection. It adds only a Current property of the mapping
            ''' type on top of DisposableObjectEnumeratorBase, which supplies the rest of the
            ''' enumeration. The constructor accepts only this collection type and passes it
            ''' unchanged to the base constructor.
            ''' </summary>
            Public Sub New(ByVal mappings As UltraExplorerBarKeyActionMappingsCollection)
                MyBase.New(mappings)
            End Sub

            ''' <summary>
            ''' Gets the current UltraExplorerBarKeyActionMapping in the collection.
            ''' </summary>
            Public Shadows ReadOnly Property Current() As UltraExplorerBarKeyActionMapping
                Get
                    ' Reads Current through the IEnumerator interface so that the call reaches the
                    ' base implementation. Calling this Shadows property here would make it call
                    ' itself without end. DirectCast then types the object, and Nothing passes
                    ' through as Nothing.
                    Return DirectCast(DirectCast(Me, IEnumerator).Current, UltraExplorerBarKeyActionMapping)
                End Get
            End Property

        End Class ' UltraExplorerBarKeyActionMappingEnumerator

#Region "SetActionSpecialKeyState Related"

#Region "UltraExplorerBarActionStateMappingsCollection Class"

        ''' <summary>
        ''' Supplies the base class with a per-action table in which each UltraExplorerBarAction is
        ''' paired with two Long values. A new array and a new collection are built on every call.
        ''' Actions that behave alike share values as the table stands. The activate and
        ''' activate-and-check forms of first and last currently visible group or item use the same
        ''' first Long, and the two quick customize actions use the same second Long.
        ''' </summary>
        Protected Overrides Function CreateActionStateMappingsCollection() As ActionStateMappingsCollection
            ' In every entry at least one of the two Long values is zero, and each nonzero first
            ' value belongs to a currently visible activation action. The values are written as
            ' Long literals because some exceed the Int32 range: 68719476736 is larger than
            ' Int32.MaxValue, 2147483647, so it could not be held in a 32-bit field.
            Dim actionStateMappings As ActionStateMapping() = { _
                                    New ActionStateMapping(UltraExplorerBarAction.ScrollPageUp, 0L, 0L), _
                                    New ActionStateMapping(UltraExplorerBarAction.ScrollPageDown, 0L, 0L), _
                                    New ActionStateMapping(UltraExplorerBarAction.ScrollToTop, 0L, 0L), _
                                    New ActionStateMapping(UltraExplorerBarAction.ScrollToBottom, 0L, 0L), _
                                    New ActionStateMapping(UltraExplorerBarAction.ActivateGroupContainingActiveItem, 0L, 16L), _
                                    New ActionStateMapping(UltraExplorerBarAction.ActivateFirstGroup, 0L, 0L), _
                                    New ActionStateMapping(UltraExplorerBarAction.ActivateLastGroup, 0L, 0L), _
                                    New ActionStateMapping(UltraExplorerBarAction.ActivateNextGroup, 0L, 512L), _
                                    New ActionStateMapping(UltraExplorerBarAction.ActivatePreviousGroup, 0L, 0L), _
                                    New ActionStateMapping(UltraExplorerBarAction.ActivateNextItem, 0L, 16L), _
                                    New ActionStateMapping(UltraExplorerBarAction.ActivatePreviousItem, 0L, 16L), _
                                    New ActionStateMapping(UltraExplorerBarAction.ActivateNextGroupOrItem, 0L, 512L), _
                                    New ActionStateMapping(UltraExplorerBarAction.ActivatePreviousGroupOrItem, 0L, 512L), _
                                    New ActionStateMapping(UltraExplorerBarAction.ActivateFirstItemInFirstGroup, 0L, 0L), _
                                    New ActionStateMapping(UltraExplorerBarAction.ActivateFirstItemInActiveGroup, 0L, 1L), _
                                    New ActionStateMapping(UltraExplorerBarAction.ActivateFirstItemInSameGroup, 0L, 512L), _
                                    New ActionStateMapping(UltraExplorerBarAction.ActivateFirstItemInNextGroup, 0L, 512L), _
                                    New ActionStateMapping(UltraExplorerBarAction.ActivateFirstItemInPreviousGroup, 0L, 512L), _
                                    New ActionStateMapping(UltraExplorerBarAction.ActivateLastItemInLastGroup, 0L, 0L), _
                                    New ActionStateMapping(UltraExplorerBarAction.ActivateLastItemInActiveGroup, 0L, 1L), _
                                    New ActionStateMapping(UltraExplorerBarAction.ActivateLastItemInSameGroup, 0L, 512L), _
                                    New ActionStateMapping(UltraExplorerBarAction.ActivateLastItemInNextGroup, 0L, 512L), _
                                    New ActionStateMapping(UltraExplorerBarAction.ActivateLastItemInPreviousGroup, 0L, 512L), _
                                    New ActionStateMapping(UltraExplorerBarAction.ActivateFirstGroupOrItem, 0L, 67108864L), _
                                    New ActionStateMapping(UltraExplorerBarAction.ActivateLastGroupOrItem, 0L, 67108864L), _
                                    New ActionStateMapping(UltraExplorerBarAction.TabPreviousFromActiveGroupOrItem, 0L, 512L), _
                                    New ActionStateMapping(UltraExplorerBarAction.TabNextFromActiveGroupOrItem, 0L, 512L), _
                                    New ActionStateMapping(UltraExplorerBarAction.ClickActiveGroup, 0L, 1L), _
                                    New ActionStateMapping(UltraExplorerBarAction.ClickActiveItem, 0L, 16L), _
                                    New ActionStateMapping(UltraExplorerBarAction.EditActiveGroup, 0L, 1L), _
                                    New ActionStateMapping(UltraExplorerBarAction.EditActiveItem, 0L, 16L), _
                                    New ActionStateMapping(UltraExplorerBarAction.ExitEditMode, 0L, 524288L), _
                                    New ActionStateMapping(UltraExplorerBarAction.ActivateFirstCurrentlyVisibleItem, 134217728L, 0L), _
                                    New ActionStateMapping(UltraExplorerBarAction.ActivateLastCurrentlyVisibleItem, 268435456L, 0L), _
                                    New ActionStateMapping(UltraExplorerBarAction.ActivateFirstCurrentlyVisibleGroupOrItem, 536870912L, 0L), _
                                    New ActionStateMapping(UltraExplorerBarAction.ActivateLastCurrentlyVisibleGroupOrItem, 1073741824L, 0L), _
                                    New ActionStateMapping(UltraExplorerBarAction.ActivateQuickCustomizeButton, 0L, 68719476736L), _
                                    New ActionStateMapping(UltraExplorerBarAction.DisplayQuickCustomizeMenu, 0L, 68719476736L), _
                                    New ActionStateMapping(UltraExplorerBarAction.DoNothing, 0L, 0L), _
                                    New ActionStateMapping(UltraExplorerBarAction.ActivateAndCheckNextGroupOrItem, 0L, 512L), _
                                    New ActionStateMapping(UltraExplorerBarAction.ActivateAndCheckPreviousGroupOrItem, 0L, 512L), _
                                    New ActionStateMapping(UltraExplorerBarAction.ActivateAndCheckFirstItemInNextGroup, 0L, 512L), _
                                    New ActionStateMapping(UltraExplorerBarAction.ActivateAndCheckLastItemInPreviousGroup, 0L, 512L), _
                                    New ActionStateMapping(UltraExplorerBarAction.ActivateAndCheckFirstItemInSameGroup, 0L, 512L), _
                                    New ActionStateMapping(UltraExplorerBarAction.ActivateAndCheckLastItemInSameGroup, 0L, 512L), _
                                    New ActionStateMapping(UltraExplorerBarAction.ActivateAndCheckLastGroup, 0L, 0L), _
                                    New ActionStateMapping(UltraExplorerBarAction.ActivateAndCheckFirstGroup, 0L, 0L), _
                                    New ActionStateMapping(UltraExplorerBarAction.ScrollPageUpThenActivateAndCheckFirstVisibleGroupOrItem, 0L, 0L), _
                                    New ActionStateMapping(UltraExplorerBarAction.ScrollPageDownThenActivateAndCheckLastVisibleGroupOrItem, 0L, 0L), _
                                    New ActionStateMapping(UltraExplorerBarAction.ActivateAndCheckFirstCurrentlyVisibleGroupOrItem, 536870912L, 0L), _
                                    New ActionStateMapping(UltraExplorerBarAction.ActivateAndCheckLastCurrentlyVisibleGroupOrItem, 1073741824L, 0L)}

            ' The array is passed to ActionStateMappingsCollection as built, in the order written,
            ' and no action appears in it twice.
            Return New ActionStateMappingsCollection(actionStateMappings)
        End Function

#End Region '#Region "UltraExplorerBarActionStateMappingsCollection Class"

#End Region '#Region "SetActionSpecialKeyState Related"
    End Class

End Namespace
