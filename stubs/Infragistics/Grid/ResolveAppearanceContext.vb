' Stand-in for the control vendor's ResolveAppearanceContext (Infragistics.Win.UltraWinGrid), which is not in the code
' base. Written from the callers in Infragistics' UltraWinGrid folder: what an appearance is being resolved for (the kind of
' object and its state) and which properties are still to be resolved. A value: the callers copy it to resolve some
' properties on the side.

Namespace Infragistics.Win.UltraWinGrid

    Public Structure ResolveAppearanceContext
        Public ObjectType As Type
        Public UnresolvedProps As AppearancePropFlags
        Public Context As Object
        Public Instance As Object
        Public IsCellOnly As Boolean
        Public IsSelected As Boolean
        Public IsAlternate As Boolean
        Public IsActiveRow As Boolean
        Public IsActiveCell As Boolean
        Public IsCaption As Boolean
        Public IsCard As Boolean
        Public IsRowSelector As Boolean
        Public IsRowPreview As Boolean
        Public IsInEdit As Boolean
        Public IsGroupByColumnHeader As Boolean
        Public IsGroupByColumn As Boolean
        Public IsGroupByRowSummaries As Boolean
        Public IsFormulaError As Boolean
        Public IsFixedHeader As Boolean
        Public IsFixedColumn As Boolean

        Public Sub New(ByVal objectType As Type, ByVal requestedProps As AppearancePropFlags)
            Me.ObjectType = objectType
            Me.UnresolvedProps = requestedProps
        End Sub
    End Structure

    Public Delegate Sub ItemNotInListEventHandler(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinEditors.ValidationErrorEventArgs)

End Namespace
