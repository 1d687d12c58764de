' Selection strategies for a list box, one per selection mode, all driven the same way. Presses,
' drags and releases arrive as MouseDown, MouseMove and MouseUp; keyboard moves arrive as
' NavigateCurrent and SpaceDown; list box index changes arrive as SelectedIndexChanged.
' SelectionHelper keeps a single selection and treats SelectedIndex as the current item.
' MultiSelectionHelper keeps a focus index apart from SelectedIndices. MultiSimpleSelectionHelper
' toggles items by click or Space, and MultiExtendedSelectionHelper builds ranges from an anchor
' with Shift and toggles items with Ctrl.
Imports System
Imports System.Drawing
Imports System.Collections
Imports System.Windows.Forms
Imports DevExpress.XtraEditors.Controls

Namespace DevExpress.XtraEditors.ListControls
    Public Class SelectionHelper
        Public Sub New(ByVal listBox As BaseListBoxControl)
            Me.fListBox = listBox
            prevSelected = Me.ListBox.SelectedIndex
        End Sub

        ''' <summary>
        ''' Records the pressed item and the selection before it; until MouseUp,
        ''' CanUpdateSelectedPosition is false.
        ''' </summary>
        Public Overridable Sub MouseDown(ByVal itemIndex As Integer)
            Me.fPressedIndex = itemIndex
            Me.prevSelected = ListBox.SelectedIndex
            Me.ListBox.SelectedIndex = itemIndex
        End Sub

        Public Overridable Sub MouseMove(ByVal itemIndex As Integer)
            Me.ListBox.SelectedIndex = itemIndex
        End Sub

        ''' <summary>
        ''' Ignored unless a press was recorded. Both indexes are reset to -1 before
        ''' ChangeSelectedItem receives the pre-press index and the current one.
        ''' </summary>
        Public Overridable Sub MouseUp()
            If Me.fPressedIndex = -1 Then Return
            Dim index As Integer = Me.prevSelected
            prevSelected = -1
            fPressedIndex = prevSelected
            ListBox.ChangeSelectedItem(index, Current)
        End Sub

        ''' <summary>
        ''' Deselecting only acts on the current item, which Invert toggles off; deselecting any
        ''' other index is ignored.
        ''' </summary>
        Public Overridable Sub SetSelected(ByVal index As Integer, ByVal value As Boolean)
            If value Then
                Current = index
            ElseIf Current = index AndAlso index <> -1 Then
                SelectedIndices.Invert(index)
            End If
        End Sub

        ''' <summary>
        ''' Clamped below at 0; no upper bound is applied here.
        ''' </summary>
        Public Overridable Sub NavigateCurrent(ByVal delta As Integer)
            ListBox.SelectedIndex = Math.Max(0, ListBox.SelectedIndex + delta)
        End Sub

        Public Overridable Sub UpdateCurrent()
            If SelectedIndices.Count > 0 Then Current = SelectedIndices(0)
        End Sub

        Public Overridable Sub SpaceDown()
        End Sub

        ''' <summary>
        ''' Mirrors the new index into SelectedIndices as its only entry; the batch is closed with
        ''' CancelUpdate rather than EndUpdate.
        ''' </summary>
        Public Overridable Sub SelectedIndexChanged(ByVal selectedIndex As Integer)
            SelectedIndices.BeginUpdate()
            SelectedIndices.SetSingle(selectedIndex)
            SelectedIndices.CancelUpdate()
        End Sub

        Public Overridable Sub SelectionChanged()
            ListBox.MakeItemVisible(Current)
        End Sub

        Public Overridable ReadOnly Property CanUpdateSelectedPosition() As Boolean
            Get
                Return Me.fPressedIndex = -1
            End Get
        End Property

        Public Overridable Property Current() As Integer
            Get
                Return ListBox.SelectedIndex
            End Get
            Set(ByVal value As Integer)
                ' -1 (no item) is accepted and clears the selection; out-of-range values are
                ' ignored. The same value only scrolls into view. Any other value moves through
                ' NavigateCurrent, so an override of that method applies here too.
                If value < -1 OrElse value > ListBox.ItemCount - 1 Then Return
                If value = Current Then
                    ListBox.MakeItemVisible(Current)
                    Return
                End If
                If value = -1 Then
                    ListBox.SelectedIndex = -1
                    Return
                End If
                NavigateCurrent(value - Current)
            End Set
        End Property

        Protected ReadOnly Property ListBox() As BaseListBoxControl
            Get
                Return fListBox
            End Get
        End Property

        Protected ReadOnly Property SelectedIndices() As BaseListBoxControl.SelectedIndexCollection
            Get
                Return ListBox.SelectedIndices
            End Get
        End Property

        Private fListBox As BaseListBoxControl
        ''' <summary>
        ''' -1 whenever no mouse press is in progress.
        ''' </summary>
        Protected fPressedIndex As Integer = -1
        ''' <summary>
        ''' The selection before the press, handed to ChangeSelectedItem on release.
        ''' </summary>
        Private prevSelected As Integer
    End Class

    ''' <summary>
    ''' Focus (fCurrent) is kept apart from the selection. Setting Current replaces the selection
    ''' with just that item and scrolls to it; out-of-range values are ignored.
    ''' </summary>
    Public Class MultiSelectionHelper
        Inherits SelectionHelper

        Public Sub New(ByVal listBox As BaseListBoxControl)
            MyBase.New(listBox)
            fCurrent = Me.ListBox.SelectedIndex
        End Sub

        ''' <summary>
        ''' Focus moves to the first entry of SelectedIndices, if there is one.
        ''' </summary>
        Public Overrides Sub UpdateCurrent()
            If MyBase.SelectedIndices.Count > 0 Then
                Me.fCurrent = MyBase.SelectedIndices(0)
                Me.ListBox.MakeItemVisible(Current)
            End If
        End Sub

        ''' <summary>
        ''' Inverts only when the state differs, so repeated calls do nothing.
        ''' </summary>
        Public Overrides Sub SetSelected(ByVal index As Integer, ByVal value As Boolean)
            If MyBase.SelectedIndices.Contains(index) = value Then Return
            MyBase.SelectedIndices.Invert(index)
            ListBox.Refresh()
        End Sub

        Public Overrides Sub SelectionChanged()
        End Sub

        Public Overrides Property Current() As Integer
            Get
                Return Me.fCurrent
            End Get
            Set(ByVal value As Integer)
                If value < -1 OrElse value > ListBox.ItemCount - 1 Then Return
                Me.fCurrent = value
                MyBase.SelectedIndices.SetSingle(Current)
                ListBox.MakeItemVisible(Current)
            End Set
        End Property

        Protected fCurrent As Integer
    End Class

    Public Class MultiSimpleSelectionHelper
        Inherits MultiSelectionHelper

        Public Sub New(ByVal listBox As BaseListBoxControl)
            MyBase.New(listBox)
        End Sub

        ''' <summary>
        ''' Toggles the clicked item and focuses it: with {2,5} selected, clicking 5 leaves {2} and
        ''' clicking 3 gives {2,3,5}. The list is sorted before SetSelection.
        ''' </summary>
        Public Overrides Sub MouseDown(ByVal itemIndex As Integer)
            Me.fCurrent = itemIndex
            Dim arr As New ArrayList(Me.SelectedIndices)
            If arr.Contains(Current) Then
                arr.Remove(Current)
            Else
                arr.Add(Current)
            End If
            arr.Sort()
            Me.SelectedIndices.SetSelection(arr)
            Me.ListBox.MakeItemVisible(Current)
        End Sub

        Public Overrides Sub MouseMove(ByVal itemIndex As Integer)
        End Sub

        Public Overrides Sub MouseUp()
        End Sub

        Public Overrides Sub SpaceDown()
            MyBase.SelectedIndices.Invert(Current)
            ListBox.Refresh()
        End Sub

        Public Overrides Sub NavigateCurrent(ByVal delta As Integer)
            ' Only focus moves; the selection stays until Space or a click. The index is clamped
            ' at the first and last items.
            fCurrent = Math.Min(Math.Max(0, Current + delta), ListBox.ItemCount - 1)
            ListBox.MakeItemVisible(Current)
        End Sub

        ''' <summary>
        ''' Goes through the Current setter, so the selection becomes that single item.
        ''' </summary>
        Public Overrides Sub SelectedIndexChanged(ByVal selectedIndex As Integer)
            Current = selectedIndex
        End Sub

    End Class

    ''' <summary>
    ''' Anchor-based extended selection. anchorIndex is the fixed end of a range and lastHitIndex
    ''' the moving end. A press snapshots the selection into selection, and each drag step rebuilds
    ''' the result as that snapshot plus floatingSelection, the range items not already in it. A
    ''' Ctrl press on an already selected item makes the drag remove the range instead.
    ''' </summary>
    Public Class MultiExtendedSelectionHelper
        Inherits MultiSelectionHelper

        Public Sub New(ByVal listBox As BaseListBoxControl)
            MyBase.New(listBox)
            Me.anchorIndex = Current
        End Sub
#Region "Mouse"
        ''' <summary>
        ''' The anchor must be set before CreateSelection reads it, and lastHitIndex updated after
        ''' it, because a Shift press first removes the range ending at the previous hit.
        ''' </summary>
        Public Overrides Sub MouseDown(ByVal itemIndex As Integer)
            CalcAnchor(itemIndex)
            CreateSelection(itemIndex)
            ListBox.MakeItemVisible(itemIndex)
            mousePressed = True
            lastHitIndex = itemIndex
        End Sub

        Protected Overridable Sub CalcAnchor(ByVal curIndex As Integer)
            If Not IsShift Then anchorIndex = curIndex
            If IsControl Then pressInSelection = SelectedIndices.Contains(curIndex)
        End Sub

        ''' <summary>
        ''' Ctrl alone toggles the hit item, and a plain click keeps only the hit item. With Shift,
        ''' the old range anchor..lastHitIndex is removed from the snapshot and anchor..hit is
        ''' added: with anchor 2, last hit 4 and selection {2,3,4,8}, a Shift-click on 6 removes
        ''' 2..4, leaving {8}, then adds 2..6 for {2,3,4,5,6,8}.
        ''' </summary>
        Private Sub CreateSelection(ByVal hitIndex As Integer)
            selection = New ArrayList(SelectedIndices)
            Dim newSelection As ArrayList = Nothing
            If IsControl AndAlso Not IsShift Then
                newSelection = New ArrayList(selection)
                If newSelection.Contains(hitIndex) Then
                    newSelection.Remove(hitIndex)
                Else
                    newSelection.Add(hitIndex)
                End If
            Else
                If Not IsControl AndAlso Not IsShift Then
                    fCurrent = hitIndex
                    selection.Clear()
                    selection.Add(hitIndex)
                End If
                If IsShift Then
                    For i As Integer = Math.Min(anchorIndex, lastHitIndex) To Math.Max(anchorIndex, lastHitIndex)
                        If selection.Contains(i) Then selection.Remove(i)
                    Next
                End If
                newSelection = New ArrayList(selection)
                CreateFloatSelection(hitIndex)
                For i As Integer = 0 To floatingSelection.Count - 1
                    newSelection.Add(floatingSelection(i))
                Next
            End If
            newSelection.Sort()
            If newSelection.Count = SelectedIndices.Count Then
                Dim index As Integer
                For index = 0 To newSelection.Count - 1
                    If Not newSelection(index).Equals(SelectedIndices(index)) Then Exit For
                Next
                If index = newSelection.Count Then Return
            End If
            SelectedIndices.SetSelection(newSelection)
        End Sub

        ''' <summary>
        ''' The range anchor..hit, in either order, minus the items already in the snapshot.
        ''' </summary>
        Private Function CreateFloatSelection(ByVal hitIndex As Integer) As ArrayList
            floatingSelection.Clear()
            For i As Integer = Math.Min(hitIndex, anchorIndex) To Math.Max(hitIndex, anchorIndex)
                If Not selection.Contains(i) Then floatingSelection.Add(i)
            Next
            Return floatingSelection
        End Function

        ''' <summary>
        ''' Recomputed from the press snapshot on every step, so dragging back shrinks the range;
        ''' after a Ctrl press on a selected item, the range anchor..item is removed rather than
        ''' added.
        ''' </summary>
        Public Overrides Sub MouseMove(ByVal itemIndex As Integer)
            If lastHitIndex = itemIndex Then Return
            Dim changedSelection As ArrayList = Nothing
            If pressInSelection Then
                changedSelection = New ArrayList(selection)
                For i As Integer = Math.Min(itemIndex, anchorIndex) To Math.Max(itemIndex, anchorIndex)
                    If changedSelection.Contains(i) Then changedSelection.Remove(i)
                Next
            Else
                changedSelection = New ArrayList(selection)
                CreateFloatSelection(itemIndex)
                For i As Integer = 0 To floatingSelection.Count - 1
                    changedSelection.Add(floatingSelection(i))
                Next
            End If
            changedSelection.Sort()
            SelectedIndices.SetSelection(changedSelection)
            ListBox.MakeItemVisible(itemIndex)
            lastHitIndex = itemIndex
        End Sub

        ''' <summary>
        ''' Ends the press: snapshot state and flags are cleared, and a lone selected item becomes
        ''' the list box's SelectedIndex.
        ''' </summary>
        Public Overrides Sub MouseUp()
            If Not mousePressed Then Return
            selection.Clear()
            floatingSelection.Clear()
            pressInSelection = False
            mousePressed = pressInSelection
            If SelectedIndices.Count = 1 Then
                lastHitIndex = SelectedIndices(0)
                ListBox.SelectedIndex = lastHitIndex
            End If
        End Sub
#End Region
        ''' <summary>
        ''' Moves from lastHitIndex, clamped to the item range. Without Shift or a press, the move
        ''' becomes a plain single selection. With Shift it acts like a drag; once a press has ended
        ''' the snapshot is empty, so anchor 3 and NavigateCurrent(1) twice with Shift select
        ''' {3,4,5}.
        ''' </summary>
        Public Overrides Sub NavigateCurrent(ByVal delta As Integer)
            If delta = 0 Then Return
            Dim newHitIndex As Integer = Math.Min(Math.Max(0, lastHitIndex + delta), ListBox.ItemCount - 1)
            If Not IsSelecting Then
                SelectedIndexChanged(newHitIndex)
                Return
            End If
            If newHitIndex = lastHitIndex Then Return
            MouseMove(newHitIndex)
            lastHitIndex = newHitIndex
        End Sub

        ''' <summary>
        ''' Resets to a single selection and re-anchors at Current; the batch ends with EndUpdate
        ''' only if the index differs from the last hit, otherwise with CancelUpdate.
        ''' </summary>
        Public Overrides Sub SelectedIndexChanged(ByVal selectedIndex As Integer)
            Dim wasChanged As Boolean = Not (lastHitIndex = selectedIndex)
            lastHitIndex = selectedIndex
            SelectedIndices.BeginUpdate()
            Try
                SelectedIndices.SetSingle(lastHitIndex)
                fCurrent = ListBox.SelectedIndex
                lastHitIndex = Current
                anchorIndex = lastHitIndex
                ListBox.MakeItemVisible(Current)
            Finally
                If wasChanged Then
                    SelectedIndices.EndUpdate()
                Else
                    SelectedIndices.CancelUpdate()
                End If
            End Try
        End Sub

        Public Overrides Sub SetSelected(ByVal index As Integer, ByVal value As Boolean)
            MyBase.SetSelected(index, value)
            If value AndAlso SelectedIndices.Contains(index) Then
                anchorIndex = index
                lastHitIndex = anchorIndex
            End If
        End Sub

        Public Overrides ReadOnly Property CanUpdateSelectedPosition() As Boolean
            Get
                Return True
            End Get
        End Property

        Protected ReadOnly Property IsControl() As Boolean
            Get
                Return (Control.ModifierKeys And Keys.Control) <> 0
            End Get
        End Property

        Protected ReadOnly Property IsShift() As Boolean
            Get
                Return (Control.ModifierKeys And Keys.Shift) <> 0
            End Get
        End Property

        Protected ReadOnly Property IsSelecting() As Boolean
            Get
                Return mousePressed OrElse IsShift
            End Get
        End Property

        ''' <summary>
        ''' While selecting, reports the moving end of the range; otherwise, the focus index.
        ''' </summary>
        Public Overrides Property Current() As Integer
            Get
                If IsSelecting Then Return Me.lastHitIndex
                Return MyBase.Current
            End Get
            Set(ByVal value As Integer)
                ' The base setter ignores out-of-range values, so the anchor moves only if
                ' fCurrent now holds the value.
                MyBase.Current = value
                If MyBase.fCurrent = value Then
                    Me.lastHitIndex = value
                    Me.anchorIndex = Me.lastHitIndex
                End If
            End Set
        End Property

        Private anchorIndex As Integer
        Private lastHitIndex As Integer = -1
        Private selection As New ArrayList()
        Private floatingSelection As New ArrayList()
        Private mousePressed As Boolean = False
        Private pressInSelection As Boolean = False
    End Class
End Namespace
