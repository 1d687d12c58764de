' Builds the UltraGrid's default keyboard table and exposes it through typed collection members.
' LoadDefaultMappings fills the collection with 59 GridKeyActionMapping entries, each tying a key
' to an action under given UltraGridState and SpecialKeys masks.
' CreateActionStateMappingsCollection returns a separate set of 48 per-action state masks. Neither
' override is called within this class; both override KeyActionMappingsBase members. The indexer,
' GetEnumerator and CopyTo each call VerifyMappingsAreLoaded before touching stored items, and the
' nested enumerator hands those items back typed as GridKeyActionMapping.
#Region "Imports"
Imports Infragistics.Shared
Imports Infragistics.Win
Imports System.ComponentModel
Imports System.ComponentModel.Design.Serialization
Imports System.Resources
Imports System.Windows.Forms

#End Region 'Imports

Namespace Infragistics.Win.UltraWinGrid

    ''' <summary>
    ''' A collection of <see cref="GridKeyActionMapping"/> objects and a collection of <see cref="KeyActionMappingsBase.ActionStateMapping"/> objects used by the control.
    ''' </summary>
    ''' <remarks>
    ''' <p class="body">The <see cref="GridKeyActionMappings"/> class is used on the <b>KeyActionMappings</b> property of the <see cref="UltraGrid"/>.</p>
    ''' <p class="body">The <i>Mapping</i> Collection contains the <see cref="GridKeyActionMapping"/> objects which are used to map key combinations to actions for grid based elements. The Mapping Collection also supports Enumeration.</p>
    ''' <p class="body">The <i>ActionStateMappingsCollection</i> contains the <see cref="KeyActionMappingsBase.ActionStateMapping"/> objects which are used to specify a bit mask of required and forbidden states for an action, in addition to the states specifically set for the <see cref="GridKeyActionMapping"/>. If an action has no ActionStateMapping, then the state flags for the action are determined solely by the data in the GridKeyActionMapping. Otherwise, the ActionStateMapping and the GridKeyActionMapping are used to determine if this action can be executed. If the ActionStateMapping and the GridKeyActionMapping both apply to the same element, the ActionStateMapping is used to determine the state flags for the action.</p>
    ''' <p class="body">The default <b>KeyActionMappings</b> collection associates each key that the <see cref="UltraGrid"/> might recognize with a resulting <i>action</i>. </p>
    ''' <p class="body">To specify the mouse <b>Actions</b> for an UltraGrid use the <see cref="Infragistics.Win.UltraWinGrid.UltraGridBase.MouseActions"/> property of the UltraGrid.</p>
    ''' <p class="body">The collections are accessed via the UltraGrid's <b>KeyActionMappings</b> property.</p>
    ''' </remarks>
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1812:AvoidUninstantiatedInternalClasses")>
    Public Class GridKeyActionMappings
        Inherits KeyActionMappingsBase

        ''' <summary>
        ''' Initializes a new instance of the GridKeyActionMappings.
        ''' </summary>
        Public Sub New()
            ' The value 75 goes to KeyActionMappingsBase unchanged. The constructor adds no
            ' mappings itself; the default entries are built only in LoadDefaultMappings.
            MyBase.New(75)
        End Sub


        ''' <summary>
        ''' Loads the mappings into the collection.
        ''' </summary>
        Public Overrides Sub LoadDefaultMappings()
            ' Each entry gives a key, its action, two UltraGridState masks and two SpecialKeys
            ' masks, in that order; CType(0, ...) is an empty mask of the needed enum type, and Or
            ' joins flags into one mask. Keys repeat, so the masks decide the action: Right alone
            ' has seven entries. Tab with AltCtrl then Shift gives PrevCellByTab, while Tab with
            ' All then 0 gives NextCellByTab. Alternatives that need different flags take separate
            ' rows, as with the two Enter/CommitRow rows pairing RowDirty with FilterRow or with
            ' AddRow, and the two Right/NextRow rows that put RowExpandable in opposite masks.
            Dim defaultKeyActionMappings As GridKeyActionMapping() = New GridKeyActionMapping() {
                New GridKeyActionMapping(Keys.Right, UltraGridAction.NextCell, UltraGridState.InEdit, UltraGridState.Cell, SpecialKeys.AltCtrl, CType(0, SpecialKeys)),
                New GridKeyActionMapping(Keys.Tab, UltraGridAction.NextCellByTab, CType(0, UltraGridState), UltraGridState.Cell, SpecialKeys.All, CType(0, SpecialKeys)),
                New GridKeyActionMapping(Keys.Left, UltraGridAction.PrevCell, UltraGridState.InEdit, UltraGridState.Cell, SpecialKeys.AltCtrl, CType(0, SpecialKeys)),
                New GridKeyActionMapping(Keys.Tab, UltraGridAction.PrevCellByTab, CType(0, UltraGridState), UltraGridState.Cell, SpecialKeys.AltCtrl, SpecialKeys.Shift),
                New GridKeyActionMapping(Keys.Up, UltraGridAction.AboveCell, UltraGridState.InEdit, UltraGridState.Cell, SpecialKeys.Alt, CType(0, SpecialKeys)),
                New GridKeyActionMapping(Keys.Down, UltraGridAction.BelowCell, UltraGridState.InEdit, UltraGridState.Cell, SpecialKeys.Alt, CType(0, SpecialKeys)),
                New GridKeyActionMapping(Keys.Home, UltraGridAction.FirstRowInBand, UltraGridState.Cell, UltraGridState.Row, SpecialKeys.AltCtrl, CType(0, SpecialKeys)),
                New GridKeyActionMapping(Keys.End, UltraGridAction.LastRowInBand, UltraGridState.Cell, UltraGridState.Row, SpecialKeys.AltCtrl, CType(0, SpecialKeys)),
                New GridKeyActionMapping(Keys.Right, UltraGridAction.FirstRowInGrid, UltraGridState.Row, CType(0, UltraGridState), SpecialKeys.Alt, CType(0, SpecialKeys)),
                New GridKeyActionMapping(Keys.Down, UltraGridAction.FirstRowInGrid, UltraGridState.Row, CType(0, UltraGridState), SpecialKeys.Alt, CType(0, SpecialKeys)),
                New GridKeyActionMapping(Keys.Home, UltraGridAction.FirstRowInGrid, UltraGridState.Cell, UltraGridState.Row, SpecialKeys.Alt, SpecialKeys.Ctrl),
                New GridKeyActionMapping(Keys.End, UltraGridAction.LastRowInGrid, UltraGridState.Cell, UltraGridState.Row, SpecialKeys.Alt, SpecialKeys.Ctrl),
                New GridKeyActionMapping(Keys.Right, UltraGridAction.ExpandRow, UltraGridState.Cell Or UltraGridState.RowExpanded, UltraGridState.RowExpandable, SpecialKeys.Alt, CType(0, SpecialKeys)),
                New GridKeyActionMapping(Keys.Left, UltraGridAction.CollapseRow, UltraGridState.Cell, UltraGridState.RowExpandable Or UltraGridState.RowExpanded, SpecialKeys.Alt, CType(0, SpecialKeys)),
                New GridKeyActionMapping(Keys.Right, UltraGridAction.NextRow, UltraGridState.Cell Or UltraGridState.RowExpandable, UltraGridState.Row, SpecialKeys.Alt, CType(0, SpecialKeys)),
                New GridKeyActionMapping(Keys.Right, UltraGridAction.NextRow, UltraGridState.Cell, UltraGridState.Row Or UltraGridState.RowExpandable Or UltraGridState.RowExpanded, SpecialKeys.Alt, CType(0, SpecialKeys)),
                New GridKeyActionMapping(Keys.Tab, UltraGridAction.NextRowByTab, UltraGridState.Cell Or UltraGridState.LastRowInGrid, UltraGridState.Row, SpecialKeys.All, CType(0, SpecialKeys)),
                New GridKeyActionMapping(Keys.Left, UltraGridAction.PrevRow, UltraGridState.Cell Or UltraGridState.RowExpanded, UltraGridState.Row, SpecialKeys.Alt, CType(0, SpecialKeys)),
                New GridKeyActionMapping(Keys.Tab, UltraGridAction.PrevRowByTab, UltraGridState.Cell Or UltraGridState.FirstRowInGrid, UltraGridState.Row, SpecialKeys.AltCtrl, SpecialKeys.Shift),
                New GridKeyActionMapping(Keys.Up, UltraGridAction.AboveRow, UltraGridState.Cell, UltraGridState.Row, SpecialKeys.Alt, CType(0, SpecialKeys)),
                New GridKeyActionMapping(Keys.Down, UltraGridAction.BelowRow, UltraGridState.Cell, UltraGridState.Row, SpecialKeys.Alt, CType(0, SpecialKeys)),
                New GridKeyActionMapping(Keys.Space, UltraGridAction.ToggleCheckbox, CType(0, UltraGridState), UltraGridState.InEdit Or UltraGridState.IsCheckbox, SpecialKeys.All, CType(0, SpecialKeys)),
                New GridKeyActionMapping(Keys.Space, UltraGridAction.ToggleCellSel, UltraGridState.InEdit, UltraGridState.Cell, SpecialKeys.All, CType(0, SpecialKeys)),
                New GridKeyActionMapping(Keys.Space, UltraGridAction.ToggleRowSel, UltraGridState.Cell, UltraGridState.Row, SpecialKeys.All, CType(0, SpecialKeys)),
                New GridKeyActionMapping(Keys.Space, UltraGridAction.DeactivateCell, CType(0, UltraGridState), UltraGridState.Cell, SpecialKeys.AltShift, SpecialKeys.Ctrl),
                New GridKeyActionMapping(Keys.Space, UltraGridAction.ActivateCell, UltraGridState.Cell, UltraGridState.Row, SpecialKeys.AltShift, SpecialKeys.Ctrl),
                New GridKeyActionMapping(Keys.Right, UltraGridAction.NextCellInBand, UltraGridState.InEdit, UltraGridState.Cell, SpecialKeys.Alt, SpecialKeys.Ctrl),
                New GridKeyActionMapping(Keys.Left, UltraGridAction.PrevCellInBand, UltraGridState.InEdit, UltraGridState.Cell, SpecialKeys.Alt, SpecialKeys.Ctrl),
                New GridKeyActionMapping(Keys.Home, UltraGridAction.FirstCellInRow, UltraGridState.CellFirst Or UltraGridState.InEdit, UltraGridState.Cell, SpecialKeys.AltCtrl, CType(0, SpecialKeys)),
                New GridKeyActionMapping(Keys.End, UltraGridAction.LastCellInRow, UltraGridState.CellLast Or UltraGridState.InEdit, UltraGridState.Cell, SpecialKeys.AltCtrl, CType(0, SpecialKeys)),
                New GridKeyActionMapping(Keys.Home, UltraGridAction.FirstCellInBand, UltraGridState.InEdit, UltraGridState.CellFirst, SpecialKeys.AltCtrl, CType(0, SpecialKeys)),
                New GridKeyActionMapping(Keys.End, UltraGridAction.LastCellInBand, UltraGridState.InEdit, UltraGridState.CellLast, SpecialKeys.AltCtrl, CType(0, SpecialKeys)),
                New GridKeyActionMapping(Keys.Home, UltraGridAction.FirstCellInGrid, UltraGridState.InEdit, UltraGridState.Cell, SpecialKeys.Alt, SpecialKeys.Ctrl),
                New GridKeyActionMapping(Keys.End, UltraGridAction.LastCellInGrid, UltraGridState.InEdit, UltraGridState.Cell, SpecialKeys.Alt, SpecialKeys.Ctrl),
                New GridKeyActionMapping(Keys.PageUp, UltraGridAction.PageUpCell, UltraGridState.InEdit, UltraGridState.Cell, SpecialKeys.Alt, CType(0, SpecialKeys)),
                New GridKeyActionMapping(Keys.PageDown, UltraGridAction.PageDownCell, UltraGridState.InEdit, UltraGridState.Cell, SpecialKeys.Alt, CType(0, SpecialKeys)),
                New GridKeyActionMapping(Keys.PageUp, UltraGridAction.PageUpRow, UltraGridState.Cell, UltraGridState.Row, SpecialKeys.Alt, CType(0, SpecialKeys)),
                New GridKeyActionMapping(Keys.PageDown, UltraGridAction.PageDownRow, UltraGridState.Cell, UltraGridState.Row, SpecialKeys.Alt, CType(0, SpecialKeys)),
                New GridKeyActionMapping(Keys.Escape, UltraGridAction.UndoCell, UltraGridState.IsDroppedDown, UltraGridState.InEdit, SpecialKeys.Alt, CType(0, SpecialKeys)),
                New GridKeyActionMapping(Keys.Escape, UltraGridAction.UndoRow, UltraGridState.InEdit, UltraGridState.Row Or UltraGridState.RowDirty, SpecialKeys.Alt, CType(0, SpecialKeys)),
                New GridKeyActionMapping(Keys.Enter, UltraGridAction.ExpandRow, UltraGridState.IsDroppedDown Or UltraGridState.RowExpanded, UltraGridState.RowExpandable Or UltraGridState.GroupByRow, SpecialKeys.Alt, CType(0, SpecialKeys)),
                New GridKeyActionMapping(Keys.Enter, UltraGridAction.CollapseRow, UltraGridState.IsDroppedDown, UltraGridState.RowExpandable Or UltraGridState.RowExpanded Or UltraGridState.GroupByRow, SpecialKeys.Alt, CType(0, SpecialKeys)),
                New GridKeyActionMapping(Keys.F4, UltraGridAction.ToggleDropdown, CType(0, UltraGridState), UltraGridState.HasDropdown Or UltraGridState.InEdit, SpecialKeys.Alt, CType(0, SpecialKeys)),
                New GridKeyActionMapping(Keys.Up, UltraGridAction.ToggleDropdown, CType(0, UltraGridState), UltraGridState.HasDropdown Or UltraGridState.InEdit, CType(0, SpecialKeys), SpecialKeys.Alt),
                New GridKeyActionMapping(Keys.Down, UltraGridAction.ToggleDropdown, CType(0, UltraGridState), UltraGridState.HasDropdown Or UltraGridState.InEdit, CType(0, SpecialKeys), SpecialKeys.Alt),
                New GridKeyActionMapping(Keys.F2, UltraGridAction.ToggleEditMode, UltraGridState.SwapDroppedDown, UltraGridState.Cell, SpecialKeys.Alt, CType(0, SpecialKeys)),
                New GridKeyActionMapping(Keys.F4, UltraGridAction.EnterEditModeAndDropdown, UltraGridState.InEdit, UltraGridState.HasDropdown, SpecialKeys.Alt, CType(0, SpecialKeys)),
                New GridKeyActionMapping(Keys.Up, UltraGridAction.EnterEditModeAndDropdown, UltraGridState.InEdit, UltraGridState.HasDropdown, CType(0, SpecialKeys), SpecialKeys.Alt),
                New GridKeyActionMapping(Keys.Down, UltraGridAction.EnterEditModeAndDropdown, UltraGridState.InEdit, UltraGridState.HasDropdown, CType(0, SpecialKeys), SpecialKeys.Alt),
                New GridKeyActionMapping(Keys.F6, UltraGridAction.NextRegion, UltraGridState.InEdit, CType(0, UltraGridState), SpecialKeys.All, CType(0, SpecialKeys)),
                New GridKeyActionMapping(Keys.F6, UltraGridAction.PrevRegion, UltraGridState.InEdit, CType(0, UltraGridState), SpecialKeys.AltCtrl, SpecialKeys.Shift),
                New GridKeyActionMapping(Keys.Delete, UltraGridAction.DeleteRows, UltraGridState.InEdit, UltraGridState.Row, SpecialKeys.All, CType(0, SpecialKeys)),
                New GridKeyActionMapping(Keys.Right, UltraGridAction.NextCellInBand, CType(0, UltraGridState), UltraGridState.Cell Or UltraGridState.InEdit Or UltraGridState.IsCheckbox, CType(0, SpecialKeys), CType(0, SpecialKeys)),
                New GridKeyActionMapping(Keys.Left, UltraGridAction.PrevCellInBand, CType(0, UltraGridState), UltraGridState.Cell Or UltraGridState.InEdit Or UltraGridState.IsCheckbox, CType(0, SpecialKeys), CType(0, SpecialKeys)),
                New GridKeyActionMapping(Keys.Up, UltraGridAction.AboveCell, CType(0, UltraGridState), UltraGridState.Cell Or UltraGridState.InEdit Or UltraGridState.IsCheckbox, CType(0, SpecialKeys), CType(0, SpecialKeys)),
                New GridKeyActionMapping(Keys.Down, UltraGridAction.BelowCell, CType(0, UltraGridState), UltraGridState.Cell Or UltraGridState.InEdit Or UltraGridState.IsCheckbox, CType(0, SpecialKeys), CType(0, SpecialKeys)),
                New GridKeyActionMapping(Keys.Left, UltraGridAction.PrevRow, UltraGridState.Cell Or UltraGridState.RowExpandable, UltraGridState.Row Or UltraGridState.RowExpanded Or UltraGridState.GroupByRow, SpecialKeys.Alt, CType(0, SpecialKeys)),
                New GridKeyActionMapping(Keys.Enter, UltraGridAction.CommitRow, UltraGridState.IsDroppedDown, UltraGridState.RowDirty Or UltraGridState.FilterRow, SpecialKeys.All, CType(0, SpecialKeys)),
                New GridKeyActionMapping(Keys.Enter, UltraGridAction.CommitRow, UltraGridState.IsDroppedDown, UltraGridState.RowDirty Or UltraGridState.AddRow, SpecialKeys.All, CType(0, SpecialKeys))
            }

            ' Entries go to Add one at a time in the same order they are written above. Nothing
            ' here clears the collection first, so calling this again hands every one of the 59
            ' entries to Add a second time.
            For Each map As GridKeyActionMapping In defaultKeyActionMappings
                Me.Add(map)
            Next
        End Sub

        ''' <summary>
        ''' Gets the GridKeyActionMapping at the specified index in the collection.
        ''' </summary>
        Default Public Property Item(ByVal index As Integer) As GridKeyActionMapping
            Get
                ' Each public accessor in this class runs VerifyMappingsAreLoaded before it reads
                ' or writes stored items, so indexing, enumerating and copying all pass the same
                ' check first.
                Me.VerifyMappingsAreLoaded()
                ' DirectCast narrows whatever GetItem returns to GridKeyActionMapping without
                ' running any conversion, and it throws InvalidCastException if the stored object
                ' is of another type.
                Return DirectCast(Me.GetItem(index), GridKeyActionMapping)
            End Get
            Set(ByVal value As GridKeyActionMapping)
                ' Writes get the same check as reads, so assigning to an index before anything has
                ' been read still goes through VerifyMappingsAreLoaded first.
                Me.VerifyMappingsAreLoaded()
                ' The setter assigns straight into List at the given index instead of calling Add.
                ' The new value therefore takes the place of the entry at that position rather
                ' than being added as a further item.
                Me.List(index) = value
            End Set
        End Property


        ''' <summary>
        ''' Returns an enumerator that can iterate through the collection.
        ''' </summary>
        ''' <returns>An enumerator for the collection.</returns>
        Public Function GetEnumerator() As GridKeyActionMappingEnumerator
            ' For Each in Visual Basic binds to a public GetEnumerator by pattern, so loops over
            ' this collection get this typed enumerator, and its Current gives
            ' GridKeyActionMapping items without a cast at the call site.
            Me.VerifyMappingsAreLoaded()
            Return New GridKeyActionMappingEnumerator(Me)
        End Function

        ''' <summary>
        ''' Copies the items to the specified array.
        ''' </summary>
        Public Overloads Sub CopyTo(ByVal array As GridKeyActionMapping(), ByVal index As Integer)
            ' This typed overload only adds the loading check. The copy itself, into the given
            ' array starting at the given index, is left to the base implementation.
            Me.VerifyMappingsAreLoaded()

            ' Calling through MyBase keeps the call off this same overload. A plain call with the
            ' same typed arguments would resolve back here and recurse.
            MyBase.CopyTo(array, index)
        End Sub


        ''' <summary>
        ''' Overiden. Creates a new ActionStateMappingsCollection and adds a default set of action state mappings.
        ''' </summary>
        Protected Overrides Function CreateActionStateMappingsCollection() As ActionStateMappingsCollection
            ' Each entry gives an action and two Long masks made from UltraGridState flags with
            ' CLng; 0 stands for an empty mask. The two masks mirror the state pair in the key
            ' table. ExpandRow's Right key row lists Cell Or RowExpanded, then RowExpandable. Its
            ' action row here lists RowExpanded, then RowExpandable, dropping only Cell from the
            ' first mask. Likewise, NextRowByTab pairs LastRowInGrid with Row in both tables.
            Dim defaultActionStateMappings As ActionStateMapping() = New ActionStateMapping() {
                New ActionStateMapping(UltraGridAction.NextCell, 0, CLng(UltraGridState.Cell)),
                New ActionStateMapping(UltraGridAction.NextCellByTab, 0, CLng(UltraGridState.Cell)),
                New ActionStateMapping(UltraGridAction.PrevCell, 0, CLng(UltraGridState.Cell)),
                New ActionStateMapping(UltraGridAction.PrevCellByTab, 0, CLng(UltraGridState.Cell)),
                New ActionStateMapping(UltraGridAction.AboveCell, 0, CLng(UltraGridState.Cell)),
                New ActionStateMapping(UltraGridAction.BelowCell, 0, CLng(UltraGridState.Cell)),
                New ActionStateMapping(UltraGridAction.FirstRowInBand, 0, CLng(UltraGridState.Row)),
                New ActionStateMapping(UltraGridAction.LastRowInBand, 0, CLng(UltraGridState.Row)),
                New ActionStateMapping(UltraGridAction.FirstRowInGrid, 0, CLng(UltraGridState.Row)),
                New ActionStateMapping(UltraGridAction.LastRowInGrid, 0, CLng(UltraGridState.Row)),
                New ActionStateMapping(UltraGridAction.ExpandRow, CLng(UltraGridState.RowExpanded), CLng(UltraGridState.RowExpandable)),
                New ActionStateMapping(UltraGridAction.CollapseRow, 0, CLng(UltraGridState.RowExpanded)),
                New ActionStateMapping(UltraGridAction.NextRow, 0, CLng(UltraGridState.Row)),
                New ActionStateMapping(UltraGridAction.NextRowByTab, CLng(UltraGridState.LastRowInGrid), CLng(UltraGridState.Row)),
                New ActionStateMapping(UltraGridAction.PrevRow, 0, CLng(UltraGridState.Row)),
                New ActionStateMapping(UltraGridAction.PrevRowByTab, CLng(UltraGridState.FirstRowInGrid), CLng(UltraGridState.Row)),
                New ActionStateMapping(UltraGridAction.AboveRow, 0, CLng(UltraGridState.Row)),
                New ActionStateMapping(UltraGridAction.BelowRow, 0, CLng(UltraGridState.Row)),
                New ActionStateMapping(UltraGridAction.ToggleCheckbox, 0, CLng(UltraGridState.InEdit Or UltraGridState.IsCheckbox)),
                New ActionStateMapping(UltraGridAction.ToggleCellSel, CLng(UltraGridState.InEdit), CLng(UltraGridState.Cell)),
                New ActionStateMapping(UltraGridAction.ToggleRowSel, CLng(UltraGridState.Cell), CLng(UltraGridState.Row)),
                New ActionStateMapping(UltraGridAction.DeactivateCell, 0, CLng(UltraGridState.Cell)),
                New ActionStateMapping(UltraGridAction.ActivateCell, CLng(UltraGridState.Cell), CLng(UltraGridState.Row)),
                New ActionStateMapping(UltraGridAction.NextCellInBand, 0, CLng(UltraGridState.Cell)),
                New ActionStateMapping(UltraGridAction.PrevCellInBand, 0, CLng(UltraGridState.Cell)),
                New ActionStateMapping(UltraGridAction.FirstCellInRow, CLng(UltraGridState.CellFirst), CLng(UltraGridState.Cell)),
                New ActionStateMapping(UltraGridAction.LastCellInRow, CLng(UltraGridState.CellLast), CLng(UltraGridState.Cell)),
                New ActionStateMapping(UltraGridAction.FirstCellInBand, 0, CLng(UltraGridState.CellFirst)),
                New ActionStateMapping(UltraGridAction.LastCellInBand, 0, CLng(UltraGridState.CellLast)),
                New ActionStateMapping(UltraGridAction.FirstCellInGrid, 0, CLng(UltraGridState.Cell)),
                New ActionStateMapping(UltraGridAction.LastCellInGrid, 0, CLng(UltraGridState.Cell)),
                New ActionStateMapping(UltraGridAction.PageUpCell, 0, CLng(UltraGridState.Cell)),
                New ActionStateMapping(UltraGridAction.PageDownCell, 0, CLng(UltraGridState.Cell)),
                New ActionStateMapping(UltraGridAction.PageUpRow, 0, CLng(UltraGridState.Row)),
                New ActionStateMapping(UltraGridAction.PageDownRow, 0, CLng(UltraGridState.Row)),
                New ActionStateMapping(UltraGridAction.UndoCell, CLng(UltraGridState.IsDroppedDown), CLng(UltraGridState.InEdit)),
                New ActionStateMapping(UltraGridAction.UndoRow, CLng(UltraGridState.InEdit), CLng(UltraGridState.RowDirty Or UltraGridState.Row)),
                New ActionStateMapping(UltraGridAction.ExpandRow, CLng(UltraGridState.IsDroppedDown Or UltraGridState.RowExpanded), CLng(UltraGridState.GroupByRow)),
                New ActionStateMapping(UltraGridAction.CollapseRow, CLng(UltraGridState.IsDroppedDown), CLng(UltraGridState.GroupByRow Or UltraGridState.RowExpanded)),
                New ActionStateMapping(UltraGridAction.ToggleDropdown, 0, CLng(UltraGridState.HasDropdown Or UltraGridState.InEdit)),
                New ActionStateMapping(UltraGridAction.ToggleEditMode, CLng(UltraGridState.SwapDroppedDown), CLng(UltraGridState.Cell)),
                New ActionStateMapping(UltraGridAction.EnterEditModeAndDropdown, CLng(UltraGridState.InEdit), CLng(UltraGridState.HasDropdown)),
                New ActionStateMapping(UltraGridAction.NextRegion, 0, 0),
                New ActionStateMapping(UltraGridAction.PrevRegion, 0, 0),
                New ActionStateMapping(UltraGridAction.DeleteRows, 0, CLng(UltraGridState.Row)),
                New ActionStateMapping(UltraGridAction.EnterEditMode, 0, CLng(UltraGridState.Cell)),
                New ActionStateMapping(UltraGridAction.ExitEditMode, 0, CLng(UltraGridState.InEdit)),
                New ActionStateMapping(UltraGridAction.CommitRow, CLng(UltraGridState.IsDroppedDown), CLng(UltraGridState.RowDirty))
            }

            ' The table holds 48 entries. ExpandRow and CollapseRow appear twice each: once with
            ' only RowExpanded and RowExpandable flags, and once with GroupByRow and
            ' IsDroppedDown, matching the Right/Left and Enter key rows. NextRegion and PrevRegion
            ' have two empty masks. EnterEditMode and ExitEditMode have entries here, although no
            ' default key mapping above uses them. The array goes to the
            ' ActionStateMappingsCollection constructor in this order.
            Return New ActionStateMappingsCollection(defaultActionStateMappings)
        End Function


        ''' <summary>
        ''' A override of the DisposableObjectEnumeratorBase base class, that was created specifically for the
        ''' GridKeyActionMappings collection.
        ''' </summary>
        Public Class GridKeyActionMappingEnumerator
            Inherits DisposableObjectEnumeratorBase

            ''' <summary>
            ''' Initializes a new instance of the GridKeyActionMappingEnumerator class.
            ''' </summary>
            Public Sub New(ByVal mappings As GridKeyActionMappings)
                ' The enumerator is built over the collection passed in. This type adds only a
                ' typed Current, and moving through the items is left to
                ' DisposableObjectEnumeratorBase.
                MyBase.New(mappings)
            End Sub

            ''' <summary>
            ''' Get the current GridKeyActionMapping.
            ''' </summary>
            Public Shadows ReadOnly Property Current() As GridKeyActionMapping
                Get
                    ' Because this property Shadows the base Current by name, casting Me to
                    ' IEnumerator is how the interface's Object-typed Current is reached.
                    ' DirectCast then returns it as GridKeyActionMapping, and it throws
                    ' InvalidCastException if the item is of another type.
                    Return DirectCast(DirectCast(Me, IEnumerator).Current, GridKeyActionMapping)
                End Get
            End Property

        End Class
    End Class
End Namespace
