' Stand-in for the control vendor's grid classes GridEmbeddableEditorOwnerInfoBase, EmbeddableEditorOwnerInfo, EmbeddableEditorOwnerWithGridColumnInfo, FilterOperandEmbeddableEditorOwnerInfo, FilterOperatorEmbeddableEditorOwnerInfo (Infragistics.Win.UltraWinGrid), which are not in the code base.
' Written from the callers in 003's UltraWinGrid folder; only the members they use.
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
