' Stand-in for the control vendor's UltraDropDownBase (Infragistics.Win.UltraWinGrid), which is not in the code base:
' the base of UltraCombo and UltraDropDown, a grid whose rows serve as a value list. Each row stands for the value of
' its ValueMember column and shows the text of its DisplayMember column (the first column when either is not set);
' as an IValueList it turns values into texts and back, keeps a selected row, and drops down for its owner (its rows
' shown under the owner's cell by the drop-down manager, where a click on a row picks it); as the selection manager of
' the combo's keys, the row a key moves to becomes the selected row. Written
' from the callers in Infragistics' UltraWinGrid folder; only the members they use.
Imports System.ComponentModel
Imports Infragistics.Shared
Imports Infragistics.Win

Namespace Infragistics.Win.UltraWinGrid

    Public MustInherit Class UltraDropDownBase
        Inherits UltraGridBase
        Implements IValueList, ISelectionManager

        Private _valueMember As String = String.Empty
        Private _displayMember As String = String.Empty
        Private _owner As IValueListOwner
        Private _droppedDown As Boolean
        Friend currentActiveRow As UltraGridRow
        Friend _selectedRow As UltraGridRow

        Protected Sub New()
        End Sub

#Region "Value and display members"

        <DefaultValue("")> _
        Public Property ValueMember() As String
            Get
                Return Me._valueMember
            End Get
            Set(ByVal value As String)
                Me._valueMember = If(value, String.Empty)
            End Set
        End Property

        <DefaultValue("")> _
        Public Property DisplayMember() As String
            Get
                Return Me._displayMember
            End Get
            Set(ByVal value As String)
                Me._displayMember = If(value, String.Empty)
            End Set
        End Property

        Private Function ResolveMember(ByVal member As String) As UltraGridColumn
            Dim band As UltraGridBand = Me.DisplayLayout.Bands(0)
            If Not String.IsNullOrEmpty(member) AndAlso band.Columns.Exists(member) Then Return band.Columns(member)
            Return If(band.Columns.Count > 0, band.Columns(0), Nothing)
        End Function

        ''' <summary>The column whose values the rows stand for.</summary>
        Friend ReadOnly Property ValueMemberResolved() As UltraGridColumn
            Get
                Return Me.ResolveMember(Me._valueMember)
            End Get
        End Property

        ''' <summary>The column whose texts the rows show.</summary>
        Friend ReadOnly Property DisplayMemberResolved() As UltraGridColumn
            Get
                Return Me.ResolveMember(If(String.IsNullOrEmpty(Me._displayMember), Me._valueMember, Me._displayMember))
            End Get
        End Property

        <Browsable(False)> _
        Public Property SelectedRow() As UltraGridRow
            Get
                Return Me._selectedRow
            End Get
            Set(ByVal value As UltraGridRow)
                If value IsNot Me._selectedRow Then
                    Me._selectedRow = value
                    Me.FireRowSelected(New RowSelectedEventArgs(Me, value))
                End If
            End Set
        End Property

        Friend Overridable Sub SelectedItemChangeHelper(ByVal context As ComboSelectedItemChangeContext, ByVal newData As Object)
            Dim index As Integer = -1
            Select Case context
                Case ComboSelectedItemChangeContext.SelectedIndex
                    index = Convert.ToInt32(newData)
                Case ComboSelectedItemChangeContext.Value
                    Me.GetText(newData, index)
                Case ComboSelectedItemChangeContext.Text
                    Me.GetValue(Convert.ToString(newData), index)
                Case ComboSelectedItemChangeContext.SelectedRow
                    Dim row As UltraGridRow = TryCast(newData, UltraGridRow)
                    index = If(row Is Nothing, -1, row.Index)
            End Select
            Me.SelectedItemIndex = index
        End Sub

#End Region

#Region "Dropping down"

        ''' <summary>The owner the list is dropped down for (set by Activate).</summary>
        Friend ReadOnly Property Owner() As IValueListOwner
            Get
                Return Me._owner
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property IsDroppedDown() As Boolean Implements IValueList.IsDroppedDown
            Get
                Return Me._droppedDown
            End Get
        End Property

        Protected Overridable Sub FireAfterCloseUp()
        End Sub

        Protected Overridable Sub FireAfterDropDown()
        End Sub

        ''' <summary>True when a handler cancelled the drop down.</summary>
        Protected Overridable Function FireBeforeDropDown() As Boolean
            Return False
        End Function

        Protected Overridable Sub FireRowSelected(ByVal e As RowSelectedEventArgs)
        End Sub

        Private Sub Activate(ByVal owner As IValueListOwner) Implements IValueList.Activate
            Me._owner = owner
            Me.VerifyDataSourceAttached()
        End Sub

        Private Sub DeActivate(ByVal owner As IValueListOwner) Implements IValueList.DeActivate
            If Me._droppedDown Then Me.CloseUp()
            If owner Is Me._owner Then Me._owner = Nothing
        End Sub

        ''' <summary>Shows the list's rows (ControlForGridDisplay) under the owner's cell area, as wide as the area or the
        ''' band and as high as its headers and rows (eight at most).</summary>
        Private Function DropDown(ByVal cellAreaInScreenCoords As Rectangle, ByVal index As Integer, ByVal text As String) As Boolean Implements IValueList.DropDown
            If Me._droppedDown Then Return True
            If Me.FireBeforeDropDown() Then Return False
            Me.SelectedItemIndex = index
            Me._droppedDown = True
            Dim ownerControl As Control = If(Me._owner Is Nothing, Nothing, Me._owner.Control)
            Dim display As Control = Me.ControlForGridDisplay
            If ownerControl IsNot Nothing AndAlso display IsNot ownerControl Then
                Me._dropDownOwnerControl = ownerControl
                If Not DropDownManager.DropDown(ownerControl, display, Nothing, AddressOf Me.OnDropDownClosed, cellAreaInScreenCoords, Me.GetDropDownSize(cellAreaInScreenCoords.Width), New Point(cellAreaInScreenCoords.Left, cellAreaInScreenCoords.Bottom), False) Then
                    Me._dropDownOwnerControl = Nothing
                    Me._droppedDown = False
                    Return False
                End If
            End If
            ' Laid out at its dropped down size, then scrolled to the selected row.
            Me.GridElement.VerifyChildElements(True)
            Me.ScrollSelectedRowIntoView(False)
            Me.FireAfterDropDown()
            Return True
        End Function

        Private _dropDownOwnerControl As Control

        ''' <summary>The size of the dropped down list: the band's width (at least minWidth), its headers and up to eight rows.</summary>
        Private Function GetDropDownSize(ByVal minWidth As Integer) As Size
            Dim layout As UltraGridLayout = Me.DisplayLayout
            Dim borders As Integer = 2 * layout.GetBorderThickness(layout.BorderStyleResolved)
            If layout.Bands.Count = 0 Then Return New Size(minWidth, borders)
            Dim band As UltraGridBand = layout.Bands(0)
            Dim rows As Integer = Math.Max(1, Math.Min(8, Me.Rows.VisibleRowCount))
            Dim width As Integer = Math.Max(minWidth, layout.ColScrollRegions(0).GetBandExtent(band) + borders)
            Dim height As Integer = borders + If(band.ColHeadersVisible, band.GetTotalHeaderHeight(), 0) + rows * band.RowHeightResolved
            Return New Size(width, height)
        End Function

        Private Sub OnDropDownClosed(ByVal sender As Object, ByVal e As EventArgs)
            Me._dropDownOwnerControl = Nothing
            Me.OnClosedUp()
        End Sub

        ''' <summary>Closes the dropped down list; the owner is told (OnCloseUp) and takes the selected row.</summary>
        Public Sub CloseUp() Implements IValueList.CloseUp
            If Not Me._droppedDown Then Return
            If Me._dropDownOwnerControl IsNot Nothing AndAlso DropDownManager.IsDroppedDown(Me._dropDownOwnerControl) Then
                DropDownManager.CloseDropDown(Me._dropDownOwnerControl)
                Return
            End If
            Me.OnClosedUp()
        End Sub

        Private Sub OnClosedUp()
            If Not Me._droppedDown Then Return
            Me._droppedDown = False
            Me.FireAfterCloseUp()
            If Me._owner IsNot Nothing Then Me._owner.OnCloseUp()
        End Sub

#End Region

#Region "IValueList"

        Private ReadOnly Property ItemCount() As Integer Implements IValueList.ItemCount
            Get
                Return Me.Rows.Count
            End Get
        End Property

        ''' <summary>The display text of the row whose value equals dataValue (index is the row's), Nothing when none.</summary>
        Public Function GetText(ByVal dataValue As Object, ByRef index As Integer) As String Implements IValueList.GetText
            index = -1
            Dim valueColumn As UltraGridColumn = Me.ValueMemberResolved
            If valueColumn Is Nothing Then Return Nothing
            For i As Integer = 0 To Me.Rows.Count - 1
                Dim v As Object = Me.Rows(i).GetCellValue(valueColumn)
                If Object.Equals(v, dataValue) OrElse (v IsNot Nothing AndAlso dataValue IsNot Nothing AndAlso String.Equals(v.ToString(), dataValue.ToString())) Then
                    index = i
                    Return Me.GetText(i)
                End If
            Next
            Return Nothing
        End Function

        Public Function GetText(ByVal index As Integer) As String Implements IValueList.GetText
            If index < 0 OrElse index >= Me.Rows.Count Then Return Nothing
            Dim displayColumn As UltraGridColumn = Me.DisplayMemberResolved
            If displayColumn Is Nothing Then Return Nothing
            Return Convert.ToString(Me.Rows(index).GetCellValue(displayColumn))
        End Function

        Public Function GetValue(ByVal index As Integer) As Object Implements IValueList.GetValue
            If index < 0 OrElse index >= Me.Rows.Count Then Return Nothing
            Return Me.Rows(index).GetCellValue(Me.ValueMemberResolved)
        End Function

        Public Function GetValue(ByVal text As String, ByRef index As Integer) As Object Implements IValueList.GetValue
            Return Me.GetValue(text, index, 0, False)
        End Function

        ''' <summary>The value of the first row from beginAtIndex whose text equals (or, partial, starts with) the
        ''' text, ignoring case; index is the row's, -1 when none.</summary>
        Public Function GetValue(ByVal text As String, ByRef index As Integer, ByVal beginAtIndex As Integer, ByVal [partial] As Boolean) As Object Implements IValueList.GetValue
            index = -1
            If text Is Nothing Then Return Nothing
            For i As Integer = Math.Max(0, beginAtIndex) To Me.Rows.Count - 1
                Dim t As String = Me.GetText(i)
                If t Is Nothing Then Continue For
                If String.Equals(t, text, StringComparison.CurrentCultureIgnoreCase) OrElse ([partial] AndAlso t.StartsWith(text, StringComparison.CurrentCultureIgnoreCase)) Then
                    index = i
                    Return Me.GetValue(i)
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>The index of the selected row, -1 when none.</summary>
        <Browsable(False)> _
        Public Property SelectedItemIndex() As Integer Implements IValueList.SelectedItemIndex
            Get
                Return If(Me._selectedRow Is Nothing OrElse Not Me._selectedRow.IsStillValid, -1, Me._selectedRow.Index)
            End Get
            Set(ByVal value As Integer)
                Dim row As UltraGridRow = If(value >= 0 AndAlso value < Me.Rows.Count, Me.Rows(value), Nothing)
                Me.currentActiveRow = row
                Me.SelectedRow = row
                If Me._owner IsNot Nothing Then Me._owner.OnSelectedItemChanged()
            End Set
        End Property

        Private Sub MoveFirstItemLastItem(ByVal last As Boolean) Implements IValueList.MoveFirstItemLastItem
            Me.SelectedItemIndex = If(last, Me.Rows.Count - 1, 0)
        End Sub

        Private Sub MoveNextItemPreviousItem(ByVal previous As Boolean) Implements IValueList.MoveNextItemPreviousItem
            Dim i As Integer = Me.SelectedItemIndex + If(previous, -1, 1)
            If i >= 0 AndAlso i < Me.Rows.Count Then Me.SelectedItemIndex = i
        End Sub

        Private Sub ScrollPageUpPageDown(ByVal pageUp As Boolean) Implements IValueList.ScrollPageUpPageDown
            Dim i As Integer = Me.SelectedItemIndex + If(pageUp, -10, 10)
            Me.SelectedItemIndex = Math.Max(0, Math.Min(Me.Rows.Count - 1, i))
        End Sub

        Private Sub ResolveItemAppearance(ByVal itemIndex As Integer, ByRef appData As AppearanceData, ByRef flags As AppearancePropFlags) Implements IValueList.ResolveItemAppearance
        End Sub

        Private ReadOnly Property ShouldDisplayImage() As Boolean Implements IValueList.ShouldDisplayImage
            Get
                Return False
            End Get
        End Property

        Private ReadOnly Property ShouldDisplayText() As Boolean Implements IValueList.ShouldDisplayText
            Get
                Return True
            End Get
        End Property

        Private ReadOnly Property SortByValue() As Boolean Implements IValueList.SortByValue
            Get
                Return False
            End Get
        End Property

#End Region


#Region "Events common to the grid controls"

        Public Event FilterRow As FilterRowEventHandler

        Protected Overridable Sub OnFilterRow(ByVal e As FilterRowEventArgs)
            RaiseEvent FilterRow(Me, e)
        End Sub

        Public Event AfterSortChange As BandEventHandler

        Protected Overridable Sub OnAfterSortChange(ByVal e As BandEventArgs)
            RaiseEvent AfterSortChange(Me, e)
        End Sub

        Public Event BeforeSortChange As BeforeSortChangeEventHandler

        Protected Overridable Sub OnBeforeSortChange(ByVal e As BeforeSortChangeEventArgs)
            RaiseEvent BeforeSortChange(Me, e)
        End Sub

        Public Event AfterColPosChanged As AfterColPosChangedEventHandler

        Protected Overridable Sub OnAfterColPosChanged(ByVal e As AfterColPosChangedEventArgs)
            RaiseEvent AfterColPosChanged(Me, e)
        End Sub

        Public Event BeforeColPosChanged As BeforeColPosChangedEventHandler

        Protected Overridable Sub OnBeforeColPosChanged(ByVal e As BeforeColPosChangedEventArgs)
            RaiseEvent BeforeColPosChanged(Me, e)
        End Sub

        Public Event BeforeRowFilterDropDown As BeforeRowFilterDropDownEventHandler

        Protected Overridable Sub OnBeforeRowFilterDropDown(ByVal e As BeforeRowFilterDropDownEventArgs)
            RaiseEvent BeforeRowFilterDropDown(Me, e)
        End Sub

        Public Event BeforeRowFilterChanged As BeforeRowFilterChangedEventHandler

        Protected Overridable Sub OnBeforeRowFilterChanged(ByVal e As BeforeRowFilterChangedEventArgs)
            RaiseEvent BeforeRowFilterChanged(Me, e)
        End Sub

        Public Event AfterRowFilterChanged As AfterRowFilterChangedEventHandler

        Protected Overridable Sub OnAfterRowFilterChanged(ByVal e As AfterRowFilterChangedEventArgs)
            RaiseEvent AfterRowFilterChanged(Me, e)
        End Sub

        Public Event BeforeCustomRowFilterDialog As BeforeCustomRowFilterDialogEventHandler

        Protected Overridable Sub OnBeforeCustomRowFilterDialog(ByVal e As BeforeCustomRowFilterDialogEventArgs)
            RaiseEvent BeforeCustomRowFilterDialog(Me, e)
        End Sub

        Public Event BeforeRowFilterDropDownPopulate As BeforeRowFilterDropDownPopulateEventHandler

        Protected Overridable Sub OnBeforeRowFilterDropDownPopulate(ByVal e As BeforeRowFilterDropDownPopulateEventArgs)
            RaiseEvent BeforeRowFilterDropDownPopulate(Me, e)
        End Sub

        Public Event FilterCellValueChanged As FilterCellValueChangedEventHandler

        Protected Overridable Sub OnFilterCellValueChanged(ByVal e As FilterCellValueChangedEventArgs)
            RaiseEvent FilterCellValueChanged(Me, e)
        End Sub

        Public Event InitializeRowsCollection As InitializeRowsCollectionEventHandler

        Protected Overridable Sub OnInitializeRowsCollection(ByVal e As InitializeRowsCollectionEventArgs)
            RaiseEvent InitializeRowsCollection(Me, e)
        End Sub

#End Region

        ''' <summary>Scrolls the selected row into the drop down's view.</summary>
        Friend Sub ScrollSelectedRowIntoView(ByVal activate As Boolean)
            If Me._selectedRow Is Nothing OrElse Me.ActiveRowScrollRegion Is Nothing Then Return
            Me.ActiveRowScrollRegion.ScrollRowIntoView(Me._selectedRow)
        End Sub

#Region "Selection manager"

        ' The keys of a combo pick a row through the row's selection strategy: the row becomes the active (selected) row.
        Private Function ActivateItem(ByVal item As ISelectableItem) As Boolean Implements ISelectionManager.ActivateItem
            Dim row As UltraGridRow = TryCast(item, UltraGridRow)
            Return row IsNot Nothing AndAlso Me.OnActiveRowChange(row, True)
        End Function

        Private Function GetSelectionStrategy(ByVal item As ISelectableItem) As ISelectionStrategy Implements ISelectionManager.GetSelectionStrategy
            Return New SelectionStrategySingle(Me)
        End Function

        Private Function SelectItem(ByVal item As ISelectableItem, ByVal clearExistingSelection As Boolean) As Boolean Implements ISelectionManager.SelectItem
            Return Me.ActivateItem(item)
        End Function

        Private Function SelectRange(ByVal item As ISelectableItem, ByVal clearExistingSelection As Boolean) As Boolean Implements ISelectionManager.SelectRange
            Return Me.ActivateItem(item)
        End Function

        Private Function UnselectItem(ByVal item As ISelectableItem, ByVal clearExistingSelection As Boolean) As Boolean Implements ISelectionManager.UnselectItem
            Return False
        End Function

        Private Function UnselectRange(ByVal item As ISelectableItem, ByVal clearExistingSelection As Boolean) As Boolean Implements ISelectionManager.UnselectRange
            Return False
        End Function

        Private Function GetPivotItem(ByVal item As ISelectableItem) As ISelectableItem Implements ISelectionManager.GetPivotItem
            Return Me._selectedRow
        End Function

        Private Function GetControl() As Control Implements ISelectionManager.GetControl
            Return Me
        End Function

        Private Function IsItemSelectableWithCurrentSelection(ByVal item As ISelectableItem) As Boolean Implements ISelectionManager.IsItemSelectableWithCurrentSelection
            Return item IsNot Nothing
        End Function

        Private Function IsMaxSelectedItemsExceeded(ByVal item As ISelectableItem) As Boolean Implements ISelectionManager.IsMaxSelectedItemsExceeded
            Return False
        End Function

        Private Function ItemNearestPoint(ByVal point As Point, ByVal lastItem As ISelectableItem) As ISelectableItem Implements ISelectionManager.ItemNearestPoint
            Return lastItem
        End Function

        Private Function DoesDragNeedScrollHorizontal(ByVal mouseLocation As Point, ByRef timerInterval As Integer) As Boolean Implements ISelectionManager.DoesDragNeedScrollHorizontal
            Return False
        End Function

        Private Function DoesDragNeedScrollVertical(ByVal mouseLocation As Point, ByRef timerInterval As Integer) As Boolean Implements ISelectionManager.DoesDragNeedScrollVertical
            Return False
        End Function

        Private Function OnDragStart(ByVal item As ISelectableItem, ByVal mousePosition As Point) As Boolean Implements ISelectionManager.OnDragStart
            Return False
        End Function

        Private Sub ClearInitialSelection() Implements ISelectionManager.ClearInitialSelection
        End Sub

        Private Sub DoDragScrollHorizontal(ByVal timerInterval As Integer) Implements ISelectionManager.DoDragScrollHorizontal
        End Sub

        Private Sub DoDragScrollVertical(ByVal timerInterval As Integer) Implements ISelectionManager.DoDragScrollVertical
        End Sub

        Private Sub EnterSnakingMode(ByVal item As ISelectableItem) Implements ISelectionManager.EnterSnakingMode
        End Sub

        Private Sub OnDragEnd(ByVal cancelled As Boolean) Implements ISelectionManager.OnDragEnd
        End Sub

        Private Sub OnDragMove(ByRef msginfo As MouseMessageInfo) Implements ISelectionManager.OnDragMove
        End Sub

        Private Sub ISelectionManager_OnMouseUp(ByRef msginfo As MouseMessageInfo) Implements ISelectionManager.OnMouseUp
        End Sub

        Private Sub SetInitialSelection(ByVal item As ISelectableItem) Implements ISelectionManager.SetInitialSelection
        End Sub

        Private Sub SetPivotItem(ByVal item As ISelectableItem, ByVal isRangeSelect As Boolean) Implements ISelectionManager.SetPivotItem
        End Sub

        Private Sub TranslateItem(ByRef item As ISelectableItem) Implements ISelectionManager.TranslateItem
        End Sub

#End Region

        Friend Sub AccessibilityNotifyClientsInternal(ByVal accEvent As AccessibleEvents, ByVal childID As Integer)
            Me.AccessibilityNotifyClients(accEvent, childID)
        End Sub

    End Class

End Namespace
