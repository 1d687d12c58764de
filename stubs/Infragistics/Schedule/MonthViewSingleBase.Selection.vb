' Part of the stand-in UltraMonthViewSingleBase (MonthViewSingleBase.vb): the selection manager of the single month
' view and the week view. The views reach it through GetSelectionManager (UltraControlBase), which is this control
' when it implements ISelectionManager, and their elements through TryCast(control, ISelectionManager). Written from
' those callers, after the day view's (UltraDayView.InternalPropertiesAndSelection.vb, .SelectionAndEditorOwner.vb): a day is selected in
' the calendar's selected date ranges and becomes the active day, an appointment, note or holiday in its selected
' collection; the members no caller uses do nothing. The stand-in core leaves a press to the elements, so the control
' hands a press on a selectable element to its selection strategy itself (OnMouseDown).
Imports Infragistics.Shared

Namespace Infragistics.Win.UltraWinSchedule

    Partial Public MustInherit Class UltraMonthViewSingleBase
        Implements ISelectionManager

        ''' <summary>
        ''' A left press on a day or an activity goes, after the elements have had it, to the selection strategy of the
        ''' nearest selectable item under it: a plain press selects it, Ctrl adds it to the selection (or takes it out)
        ''' and Shift extends the days from the pivot day. The item is then activated (a day becomes the active day).
        ''' </summary>
        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            If e.Button <> MouseButtons.Left OrElse Me.ControlUIElement Is Nothing Then Return
            Dim element As UIElement = Me.ControlUIElement.ElementFromPoint(e.Location)
            While element IsNot Nothing AndAlso element.SelectableItem Is Nothing
                element = element.Parent
            End While
            If element Is Nothing Then Return
            ' The press makes its owner's column the active one (the views draw the selection there only).
            If Me.IsAppointmentGroupingInEffect Then Me.ActiveOwner = Me.GetOwnerFromPoint(e.X, e.Y)
            Dim manager As ISelectionManager = Me
            Dim strategy As ISelectionStrategy = manager.GetSelectionStrategy(element.SelectableItem)
            If strategy Is Nothing Then Return
            Dim ctrlDown As Boolean = (Control.ModifierKeys And Keys.Control) = Keys.Control
            strategy.ProcessKeyBoardItem(element.SelectableItem, (Control.ModifierKeys And Keys.Shift) = Keys.Shift, ctrlDown, ctrlDown)
            manager.ActivateItem(element.SelectableItem)
        End Sub

        ''' <summary>Clears the selected days and activities.</summary>
        Private Sub ClearSelection()
            Me.SelectedDateRanges.Clear()
            Me.CalendarInfo.SelectedAppointments.Clear()
            Me.CalendarInfo.SelectedNotes.Clear()
            Me.CalendarInfo.SelectedHolidays.Clear()
        End Sub

        ''' <summary>Puts an appointment, note or holiday in or out of its selected collection; False for another item.</summary>
        Private Shared Function SetActivitySelected(ByVal item As ISelectableItem, ByVal selected As Boolean) As Boolean
            If TypeOf item Is Appointment Then
                CType(item, Appointment).Selected = selected
            ElseIf TypeOf item Is Note Then
                CType(item, Note).Selected = selected
            ElseIf TypeOf item Is Holiday Then
                CType(item, Holiday).Selected = selected
            Else
                Return False
            End If
            Return True
        End Function

        ''' <summary>A day becomes the active day; the control takes the focus.</summary>
        Private Function ISelectionManager_ActivateItem(ByVal item As ISelectableItem) As Boolean Implements ISelectionManager.ActivateItem
            If TypeOf item Is Day AndAlso Me.CalendarInfo IsNot Nothing Then Me.CalendarInfo.ActiveDay = CType(item, Day)
            If item IsNot Nothing AndAlso Not Me.Focused Then Me.Focus()
            Return False
        End Function

        ''' <summary>Days follow the calendar's SelectTypeDay, appointments, notes and holidays its SelectTypeActivity.</summary>
        Private Function ISelectionManager_GetSelectionStrategy(ByVal item As ISelectableItem) As ISelectionStrategy Implements ISelectionManager.GetSelectionStrategy
            If Me.DesignMode OrElse Me.CalendarInfo Is Nothing Then Return Nothing
            Dim selectType As SelectType
            If TypeOf item Is Day Then
                selectType = Me.SelectTypeDay
            ElseIf TypeOf item Is Appointment OrElse TypeOf item Is Note OrElse TypeOf item Is Holiday Then
                selectType = Me.CalendarInfo.SelectTypeActivity
            Else
                Return Nothing
            End If
            Select Case selectType
                Case SelectType.Extended
                    Return New SelectionStrategyExtended(Me)
                Case SelectType.ExtendedAutoDrag
                    Return New SelectionStrategyExtendedAutoDrag(Me)
                Case SelectType.Single
                    Return New SelectionStrategySingle(Me)
                Case SelectType.SingleAutoDrag
                    Return New SelectionStrategySingleAutoDrag(Me)
                Case Else
                    Return New SelectionStrategyNone(Me)
            End Select
        End Function

        ''' <summary>Selects the day (making it the pivot and the active day) or the activity (making it the pivot).</summary>
        Private Function ISelectionManager_SelectItem(ByVal item As ISelectableItem, ByVal clearExistingSelection As Boolean) As Boolean Implements ISelectionManager.SelectItem
            If Me.CalendarInfo Is Nothing Then Return False
            Dim day As Day = TryCast(item, Day)
            If day IsNot Nothing Then
                If clearExistingSelection Then Me.ClearSelection()
                Me.SelectedDateRanges.Add(day)
                Me.pivotItem = day
                Me.CalendarInfo.ActiveDay = day
                Return True
            End If
            If clearExistingSelection Then
                Me.CalendarInfo.SelectedAppointments.Clear()
                Me.CalendarInfo.SelectedNotes.Clear()
                Me.CalendarInfo.SelectedHolidays.Clear()
            End If
            If Not SetActivitySelected(item, True) Then Return False
            Me.pivotItem = item
            Return True
        End Function

        ''' <summary>Selects the days from the pivot day (the active day when there is none) to this one, which becomes the
        ''' active day; an activity is toggled, as in the day view.</summary>
        Private Function ISelectionManager_SelectRange(ByVal item As ISelectableItem, ByVal clearExistingSelection As Boolean) As Boolean Implements ISelectionManager.SelectRange
            Dim day As Day = TryCast(item, Day)
            If day Is Nothing OrElse Me.CalendarInfo Is Nothing Then Return SetActivitySelected(item, Not item.IsSelected)
            Dim pivot As Day = If(TryCast(Me.pivotItem, Day), Me.CalendarInfo.ActiveDay)
            If clearExistingSelection Then Me.ClearSelection()
            Me.SelectedDateRanges.Add(If(pivot.Date < day.Date, pivot.Date, day.Date), If(pivot.Date < day.Date, day.Date, pivot.Date))
            Me.pivotItem = pivot
            Me.CalendarInfo.ActiveDay = day
            Return True
        End Function

        Private Function ISelectionManager_UnselectItem(ByVal item As ISelectableItem, ByVal clearExistingSelection As Boolean) As Boolean Implements ISelectionManager.UnselectItem
            If TypeOf item Is Day AndAlso Me.CalendarInfo IsNot Nothing Then
                Me.SelectedDateRanges.Remove(CType(item, Day))
                Return True
            End If
            Return SetActivitySelected(item, False)
        End Function

        Private Sub ISelectionManager_SetPivotItem(ByVal item As ISelectableItem, ByVal isRangeSelect As Boolean) Implements ISelectionManager.SetPivotItem
            ' During a range select the pivot set by the first item is kept, as in the day view.
            If Not isRangeSelect OrElse Me.pivotItem Is Nothing Then Me.pivotItem = item
        End Sub

        Private Function ISelectionManager_GetPivotItem(ByVal item As ISelectableItem) As ISelectableItem Implements ISelectionManager.GetPivotItem
            Return Me.pivotItem
        End Function

        Private Function ISelectionManager_GetControl() As Control Implements ISelectionManager.GetControl
            Return Me
        End Function

        Private Function ISelectionManager_IsItemSelectableWithCurrentSelection(ByVal item As ISelectableItem) As Boolean Implements ISelectionManager.IsItemSelectableWithCurrentSelection
            Return item IsNot Nothing AndAlso item.IsSelectable
        End Function

        Private Function ISelectionManager_IsMaxSelectedItemsExceeded(ByVal item As ISelectableItem) As Boolean Implements ISelectionManager.IsMaxSelectedItemsExceeded
            Return False
        End Function

        Private Sub ISelectionManager_ClearInitialSelection() Implements ISelectionManager.ClearInitialSelection
        End Sub

        Private Sub ISelectionManager_SetInitialSelection(ByVal item As ISelectableItem) Implements ISelectionManager.SetInitialSelection
        End Sub

        Private Sub ISelectionManager_TranslateItem(ByRef item As ISelectableItem) Implements ISelectionManager.TranslateItem
        End Sub

        Private Sub ISelectionManager_EnterSnakingMode(ByVal item As ISelectableItem) Implements ISelectionManager.EnterSnakingMode
        End Sub

        Private Function ISelectionManager_UnselectRange(ByVal item As ISelectableItem, ByVal clearExistingSelection As Boolean) As Boolean Implements ISelectionManager.UnselectRange
            Return False
        End Function

        Private Function ISelectionManager_ItemNearestPoint(ByVal point As Point, ByVal lastItem As ISelectableItem) As ISelectableItem Implements ISelectionManager.ItemNearestPoint
            Return Nothing
        End Function

        Private Function ISelectionManager_OnDragStart(ByVal item As ISelectableItem, ByVal mousePosition As Point) As Boolean Implements ISelectionManager.OnDragStart
            Return False
        End Function

        Private Sub ISelectionManager_OnDragMove(ByRef msginfo As MouseMessageInfo) Implements ISelectionManager.OnDragMove
        End Sub

        Private Sub ISelectionManager_OnDragEnd(ByVal cancelled As Boolean) Implements ISelectionManager.OnDragEnd
        End Sub

        Private Sub ISelectionManager_OnMouseUp(ByRef msginfo As MouseMessageInfo) Implements ISelectionManager.OnMouseUp
        End Sub

        Private Function ISelectionManager_DoesDragNeedScrollVertical(ByVal mouseLocation As Point, ByRef timerInterval As Integer) As Boolean Implements ISelectionManager.DoesDragNeedScrollVertical
            Return False
        End Function

        Private Function ISelectionManager_DoesDragNeedScrollHorizontal(ByVal mouseLocation As Point, ByRef timerInterval As Integer) As Boolean Implements ISelectionManager.DoesDragNeedScrollHorizontal
            Return False
        End Function

        Private Sub ISelectionManager_DoDragScrollVertical(ByVal timerInterval As Integer) Implements ISelectionManager.DoDragScrollVertical
        End Sub

        Private Sub ISelectionManager_DoDragScrollHorizontal(ByVal timerInterval As Integer) Implements ISelectionManager.DoDragScrollHorizontal
        End Sub

    End Class

End Namespace
