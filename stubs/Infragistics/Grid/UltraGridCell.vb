' Stand-in for the control vendor's UltraGridCell (Infragistics.Win.UltraWinGrid), which is not in the code base: the
' cell of a row in a column. Its value is the row's value of the column's field (UltraGridRow.GetCellValue /
' SetCellValue); its text is what the column shows for that value (a value list's display text, or the formatted
' value); its style, editor and value list are its own when set, else the column's. Written from the callers in Infragistics'
' UltraWinGrid folder; only the members they use.
Imports System.ComponentModel
Imports Infragistics.Shared
Imports Infragistics.Win

Namespace Infragistics.Win.UltraWinGrid

    Public Class UltraGridCell
        Inherits ActivateableGridItemBase

        Private ReadOnly _cells As CellsCollection
        Private ReadOnly _column As UltraGridColumn
        Private _style As ColumnStyle = ColumnStyle.Default
        Private _valueList As IValueList
        Private _editor As EmbeddableEditorBase
        Private _editorControl As Control
        Private _hidden As Boolean
        Private _activation As Activation = Activation.AllowEdit
        Private _dataChanged As Boolean
        Private _originalValue As Object
        Private _hasOriginalValue As Boolean
        Private _inCommitEditValue As Boolean
        Private _selected As Boolean
        Private _cellDisplayStyle As CellDisplayStyle = CellDisplayStyle.Default

        Public Sub New(ByVal cells As CellsCollection, ByVal column As UltraGridColumn)
            Me._cells = cells
            Me._column = column
        End Sub

        Public ReadOnly Property Row() As UltraGridRow
            Get
                Return If(Me._cells Is Nothing, Nothing, Me._cells.Row)
            End Get
        End Property

        Public ReadOnly Property Column() As UltraGridColumn
            Get
                Return Me._column
            End Get
        End Property

        Public Overrides ReadOnly Property Band() As UltraGridBand
            Get
                Return Me._column.Band
            End Get
        End Property

        Public ReadOnly Property Layout() As UltraGridLayout
            Get
                Return Me._column.Layout
            End Get
        End Property

        ''' <summary>The value of the row's field of the column.</summary>
        Public Overridable Property Value() As Object
            Get
                Return Me.Row.GetCellValue(Me._column)
            End Get
            Set(ByVal value As Object)
                If Not Me._hasOriginalValue Then
                    Me._originalValue = Me.Row.GetCellValue(Me._column)
                    Me._hasOriginalValue = True
                End If
                Me.Row.SetCellValue(Me._column, value, False)
                Me._dataChanged = True
                Me.NotifyPropChange(PropertyIds.Cell)
            End Set
        End Property

        ''' <summary>The text the cell shows for its value.</summary>
        Public ReadOnly Property Text() As String
            Get
                Return Me._column.GetCellText(Me.Row)
            End Get
        End Property

        Public Overridable Property Hidden() As Boolean
            Get
                Return Me._hidden
            End Get
            Set(ByVal value As Boolean)
                If value <> Me._hidden Then
                    Me._hidden = value
                    Me.NotifyPropChange(PropertyIds.Hidden)
                End If
            End Set
        End Property

        Public Property Style() As ColumnStyle
            Get
                Return Me._style
            End Get
            Set(ByVal value As ColumnStyle)
                Me._style = value
                Me.NotifyPropChange(PropertyIds.Style)
            End Set
        End Property

        ''' <summary>The cell's own value list (Nothing: the column's).</summary>
        Public Property ValueList() As IValueList
            Get
                Return Me._valueList
            End Get
            Set(ByVal value As IValueList)
                Me._valueList = value
                Me.NotifyPropChange(PropertyIds.ValueList)
            End Set
        End Property

        Public Property Editor() As EmbeddableEditorBase
            Get
                Return Me._editor
            End Get
            Set(ByVal value As EmbeddableEditorBase)
                Me._editor = value
            End Set
        End Property

        Public Property EditorControl() As Control
            Get
                Return Me._editorControl
            End Get
            Set(ByVal value As Control)
                Me._editorControl = value
            End Set
        End Property

        ''' <summary>The editor the cell uses: its own, else the column's for its row.</summary>
        Public ReadOnly Property EditorResolved() As EmbeddableEditorBase
            Get
                If Me._editor IsNot Nothing Then Return Me._editor
                Return Me._column.GetEditor(Me.Row)
            End Get
        End Property

        Public Property CellDisplayStyle() As CellDisplayStyle
            Get
                Return Me._cellDisplayStyle
            End Get
            Set(ByVal value As CellDisplayStyle)
                Me._cellDisplayStyle = value
            End Set
        End Property

        Public Property Activation() As Activation
            Get
                Return Me._activation
            End Get
            Set(ByVal value As Activation)
                Me._activation = value
                Me.NotifyPropChange(PropertyIds.Activation)
            End Set
        End Property

        ''' <summary>True when the value was changed since the row was last updated.</summary>
        Public ReadOnly Property DataChanged() As Boolean
            Get
                Return Me._dataChanged
            End Get
        End Property

        Friend Sub SetDataChanged(ByVal value As Boolean)
            Me._dataChanged = value
            If Not value Then Me._hasOriginalValue = False
        End Sub

        ''' <summary>The value the cell had before it was changed.</summary>
        Public ReadOnly Property OriginalValue() As Object
            Get
                Return If(Me._hasOriginalValue, Me._originalValue, Me.Value)
            End Get
        End Property

        Friend Sub ResetOriginalValue()
            Me._hasOriginalValue = False
            Me._originalValue = Nothing
        End Sub

        ''' <summary>True when the cell is the grid's active cell.</summary>
        Public ReadOnly Property IsActiveCell() As Boolean
            Get
                Return Me.Layout IsNot Nothing AndAlso Me.Layout.Grid IsNot Nothing AndAlso Me.Layout.Grid.ActiveCell Is Me
            End Get
        End Property

        ''' <summary>True while the cell's editor edits it.</summary>
        Public ReadOnly Property IsInEditMode() As Boolean
            Get
                Dim editor As EmbeddableEditorBase = Me.EditorResolved
                Return Me.IsActiveCell AndAlso editor IsNot Nothing AndAlso editor.IsInEditMode
            End Get
        End Property

        Friend ReadOnly Property InCommitEditValue() As Boolean
            Get
                Return Me._inCommitEditValue
            End Get
        End Property

        ''' <summary>Writes the editor's value to the cell; False when the editor's value is not valid.</summary>
        Friend Function CommitEditValue(ByRef stayInEditMode As Boolean, ByVal fireDataError As Boolean, ByVal suppressErrorMessagePrompt As Boolean) As Boolean
            Return Me.CommitEditValue(stayInEditMode, fireDataError)
        End Function

        Friend Function CommitEditValue(ByRef stayInEditMode As Boolean, ByVal fireDataError As Boolean) As Boolean
            Dim editor As EmbeddableEditorBase = Me.EditorResolved
            If editor Is Nothing OrElse Not editor.IsInEditMode Then Return True
            If Not editor.IsValid Then
                stayInEditMode = True
                Return False
            End If
            Me._inCommitEditValue = True
            Try
                Me.Value = editor.Value
            Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is InvalidCastException OrElse TypeOf ex Is ArgumentException
                ' A value the field can't take: the grid's data error, and the cell stays in edit mode.
                stayInEditMode = True
                Dim grid As UltraGrid = TryCast(Me.Layout.Grid, UltraGrid)
                If fireDataError AndAlso grid IsNot Nothing Then grid.InternalHandleDataError(New DataErrorInfo(ex, editor.Value, Me.Row, Me, DataErrorSource.CellUpdate, ex.Message))
                ' The cell left in edit mode keeps the keyboard.
                editor.Focus()
                Return False
            Finally
                Me._inCommitEditValue = False
            End Try
            Return True
        End Function

        ''' <summary>Puts the active cell's editor in edit mode on the cell's element; True when it edits the cell.</summary>
        Friend Function EnterEditMode() As Boolean
            Dim element As CellUIElementBase = TryCast(Me.GetUIElement(), CellUIElementBase)
            Dim editorElement As EmbeddableUIElementBase = If(element Is Nothing OrElse Not Me.IsActiveCell, Nothing, element.FindEmbeddableUIElement(True))
            Return editorElement IsNot Nothing AndAlso Me.EditorResolved.EnterEditMode(editorElement)
        End Function

        ''' <summary>Ends editing, keeping the edited value; True when the cell left edit mode.</summary>
        Public Function ExitEditMode() As Boolean
            Return Me.ExitEditMode(False, False)
        End Function

        Public Function ExitEditMode(ByVal cancelingEditOperation As Boolean, ByVal forceExit As Boolean) As Boolean
            Dim editor As EmbeddableEditorBase = Me.EditorResolved
            If editor Is Nothing OrElse Not editor.IsInEditMode Then Return True
            If Not cancelingEditOperation Then
                Dim stay As Boolean = False
                If Not Me.CommitEditValue(stay, True) AndAlso Not forceExit Then Return False
            End If
            Return editor.ExitEditMode(forceExit, Not cancelingEditOperation)
        End Function

        Friend ReadOnly Property CalcReference() As Object
            Get
                Return Nothing
            End Get
        End Property

        Friend Sub InternalOnSubObjectPropChanged(ByVal propChange As PropChangeInfo)
            Me.NotifyPropChange(PropertyIds.Cell, propChange)
        End Sub

        Friend Overridable ReadOnly Property NullableResolved() As Nullable
            Get
                Return Me._column.Nullable
            End Get
        End Property

        Friend Overridable Sub CellChangeHelper(ByVal sender As Object, ByVal ev As System.EventArgs)
        End Sub

        Friend Overridable Sub OnAfterCellEnterEditMode()
        End Sub

        Friend Overridable Sub OnAfterCellExitEditMode()
        End Sub

        Friend Overridable Sub OnActiveStateChanged(ByVal activated As Boolean)
            Me.InvalidateItem()
        End Sub

        Friend Overrides Sub CalcSelectionRange(ByVal newSelection As Selected, ByVal clearExistingSelection As Boolean, ByVal [select] As Boolean, ByVal initialSelection As Selected)
            newSelection.Cells.Add(Me)
        End Sub

        Public Overrides Function [GetUIElement](ByVal rsr As RowScrollRegion, ByVal csr As ColScrollRegion, ByVal verifyElements As Boolean) As UIElement
            Dim rowElement As UIElement = Me.Row.GetUIElement(rsr, csr, verifyElements)
            If rowElement Is Nothing Then Return Nothing
            Return rowElement.GetDescendant(GetType(CellUIElementBase), New Object() {Me.Row, Me._column})
        End Function

        Friend Overrides ReadOnly Property PivotOnRowScrollRegion() As Boolean
            Get
                Return True
            End Get
        End Property

        Friend Overrides ReadOnly Property PivotOnColScrollRegion() As Boolean
            Get
                Return True
            End Get
        End Property

        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Overrides Property Selected() As Boolean
            Get
                Return Me._selected
            End Get
            Set(ByVal value As Boolean)
                If value <> Me._selected Then
                    Me._selected = value
                    Me.InvalidateItem()
                End If
            End Set
        End Property

        ''' <summary>The cell's activation, limited by its row's and column's.</summary>
        Friend Overrides ReadOnly Property ActivationResolved() As Activation
            Get
                Dim rowActivation As Activation = Me.Row.GetCellActivationResolved(Me._column)
                Return CType(Math.Max(CInt(Me._activation), CInt(rowActivation)), Activation)
            End Get
        End Property

        Friend Overrides ReadOnly Property SelectionStrategyDefault() As ISelectionStrategy
            Get
                Return CType(Me.Band, ISelectionStrategyProvider).SelectionStrategyCell
            End Get
        End Property

        Friend Overrides ReadOnly Property SelectChangeType() As SelectChange
            Get
                Return SelectChange.Cell
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return Me.Text
        End Function
    End Class

End Namespace
