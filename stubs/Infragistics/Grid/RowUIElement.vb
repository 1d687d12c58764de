' Stand-in for the control vendor's RowUIElement (Infragistics.Win.UltraWinGrid), which is not in the code base: the
' element of an ordinary row. Infragistics' RowUIElementBase lays the row out (its pre-row area, row selector and cell area);
' this class only makes those parts, reusing the ones of the row's last layout, and makes the row active when it is
' pressed. Written from RowUIElementBase and its
' other concrete class, FilterRowUIElement.
Imports Infragistics.Win

Namespace Infragistics.Win.UltraWinGrid

    Public Class RowUIElement
        Inherits RowUIElementBase

        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub

        Protected Overrides Function CreateRowCellAreaUIElement(ByVal oldElems As UIElementsCollection) As RowCellAreaUIElementBase
            Dim cellAreaElement As RowCellAreaUIElement = TryCast(UIElement.ExtractExistingElement(oldElems, GetType(RowCellAreaUIElement), True), RowCellAreaUIElement)
            Return If(cellAreaElement, New RowCellAreaUIElement(Me))
        End Function

        Protected Overrides Function CreateRowSelectorUIElement(ByVal oldElems As UIElementsCollection) As RowSelectorUIElementBase
            Dim rowSelectorElement As RowSelectorUIElementBase = TryCast(UIElement.ExtractExistingElement(oldElems, GetType(RowSelectorUIElementBase), True), RowSelectorUIElementBase)
            Return If(rowSelectorElement, New RowSelectorUIElementBase(Me))
        End Function

        Protected Overrides Function CreatePreRowAreaUIElement(ByVal oldElems As UIElementsCollection) As PreRowAreaUIElement
            Dim preRowAreaElement As PreRowAreaUIElement = TryCast(UIElement.ExtractExistingElement(oldElems, GetType(PreRowAreaUIElement), True), PreRowAreaUIElement)
            Return If(preRowAreaElement, New PreRowAreaUIElement(Me))
        End Function

        ''' <summary>A left press on the row that none of its parts took (its row selector) makes it the active row; only a
        ''' card is sized from its border.</summary>
        Protected Overrides Function OnMouseDown(ByVal e As MouseEventArgs, ByVal adjustableArea As Boolean, ByRef captureMouseForElement As UIElement) As Boolean
            If Me.Row.IsCard Then Return MyBase.OnMouseDown(e, adjustableArea, captureMouseForElement)
            If e.Button <> MouseButtons.Left Then Return False
            Dim grid As UltraGridBase = Me.Row.Layout.Grid
            If TypeOf grid Is UltraDropDownBase Then Return CellUIElementBase.ActivateCell(Me.Row, Nothing)
            grid.ActiveRow = Me.Row
            Return True
        End Function

    End Class

End Namespace
