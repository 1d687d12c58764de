' Stand-in for the control vendor's grid classes GridEmbeddableEditorOwnerInfoBase, EmbeddableEditorOwnerInfo, EmbeddableEditorOwnerWithGridColumnInfo, FilterOperandEmbeddableEditorOwnerInfo, FilterOperatorEmbeddableEditorOwnerInfo (Infragistics.Win.UltraWinGrid), which are not in the code base.
' Written from the callers in Infragistics' UltraWinGrid folder; only the members they use.
Imports System.ComponentModel
Imports Infragistics.Shared
Imports Infragistics.Win

Namespace Infragistics.Win.UltraWinGrid

    Public MustInherit Class GridEmbeddableEditorOwnerInfoBase
        Inherits Infragistics.Win.EmbeddableEditorOwnerBase

        Public Overrides Function GetValue(ByVal ownerContext As Object) As Object
            Return Nothing
        End Function

        Friend dontHandleOnBeforeEnterEditMode As Boolean

    End Class

    Public Class EmbeddableEditorOwnerInfo
        Inherits GridEmbeddableEditorOwnerInfoBase

        Protected ReadOnly column As UltraGridColumn

        Public Sub New()
        End Sub

        Friend Sub New(ByVal column As UltraGridColumn)
            Me.column = column
        End Sub

        ''' <summary>The row of the owner context: the row itself, a cell's row, or the row of an element's contexts.</summary>
        Protected Shared Function GetRow(ByVal ownerContext As Object) As UltraGridRow
            If TypeOf ownerContext Is UltraGridRow Then Return DirectCast(ownerContext, UltraGridRow)
            If TypeOf ownerContext Is UltraGridCell Then Return DirectCast(ownerContext, UltraGridCell).Row
            Dim element As UIElement = TryCast(ownerContext, UIElement)
            If element IsNot Nothing Then Return TryCast(element.GetContext(GetType(UltraGridRow)), UltraGridRow)
            Return Nothing
        End Function

        ''' <summary>The value list of the column (or of the cell, when it has its own) in the row of the owner context.</summary>
        Public Overrides Function GetValueList(ByVal ownerContext As Object) As IValueList
            If Me.column Is Nothing Then Return Nothing
            Return Me.column.GetValueList(GetRow(ownerContext))
        End Function

        ''' <summary>The data type of the column.</summary>
        Public Overrides Function GetDataType(ByVal ownerContext As Object) As Type
            If Me.column Is Nothing OrElse Me.column.DataType Is Nothing Then Return MyBase.GetDataType(ownerContext)
            Return Me.column.DataType
        End Function

        ''' <summary>The value of the column's cell in the row of the owner context.</summary>
        Public Overrides Function GetValue(ByVal ownerContext As Object) As Object
            Dim row As UltraGridRow = GetRow(ownerContext)
            If row Is Nothing OrElse Me.column Is Nothing Then Return Nothing
            Return row.GetCellValue(Me.column)
        End Function

        ''' <summary>The control the grid's cells are drawn on.</summary>
        Public Overrides Function GetControl(ByVal ownerContext As Object) As Control
            Dim row As UltraGridRow = GetRow(ownerContext)
            If row Is Nothing OrElse row.Layout Is Nothing OrElse row.Layout.Grid Is Nothing Then Return Nothing
            Return row.Layout.Grid.ControlForGridDisplay
        End Function

        ''' <summary>True when the cell may not be changed (its activation, or the drop downs, whose cells only pick a row).</summary>
        Public Overrides Function IsReadOnly(ByVal ownerContext As Object) As Boolean
            Dim row As UltraGridRow = GetRow(ownerContext)
            If row Is Nothing OrElse Me.column Is Nothing Then Return True
            If TypeOf row.Layout.Grid Is UltraDropDownBase Then Return True
            Return row.GetCellActivationResolved(Me.column) <> Activation.AllowEdit
        End Function

        ''' <summary>A left click on a cell's editor makes the cell active first (in a drop down it picks the row, and the
        ''' editor is not entered); the click goes on into the editor only when the cell became the active cell.</summary>
        Public Overrides Sub OnEditorMouseDown(ByVal embeddableElem As EmbeddableUIElementBase, ByVal e As EmbeddableMouseDownEventArgs)
            Dim row As UltraGridRow = GetRow(embeddableElem.OwnerContext)
            If row Is Nothing OrElse Me.column Is Nothing OrElse e.MouseArgs.Button <> MouseButtons.Left Then Return
            If embeddableElem.IsInEditMode Then Return
            Dim activated As Boolean = CellUIElementBase.ActivateCell(row, Me.column)
            If Not activated OrElse TypeOf row.Layout.Grid Is UltraDropDownBase Then e.EatMessage = True
        End Sub

    End Class

    Public Class EmbeddableEditorOwnerWithGridColumnInfo
        Inherits GridEmbeddableEditorOwnerInfoBase

    End Class

    Public Class FilterOperandEmbeddableEditorOwnerInfo
        Inherits EmbeddableEditorOwnerInfo

        Friend Sub New(ByVal column As UltraGridColumn)
            MyBase.New(column)
        End Sub

    End Class

    Public Class FilterOperatorEmbeddableEditorOwnerInfo
        Inherits EmbeddableEditorOwnerInfo

        Friend Sub New(ByVal column As UltraGridColumn)
            MyBase.New(column)
        End Sub

    End Class

End Namespace
