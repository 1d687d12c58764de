' Stand-in for the control vendor's DisplayCharsCollection (Infragistics.Win.UltraWinMaskedEdit), not in the code
' base. Written from the callers in Infragistics: the characters a masked editor displays, one per mask position.
Namespace Infragistics.Win.UltraWinMaskedEdit

    Public Class DisplayCharsCollection
        Inherits System.Collections.ObjectModel.ReadOnlyCollection(Of Char)

        Friend Sub New(ByVal chars As IList(Of Char))
            MyBase.New(chars)
        End Sub
    End Class

End Namespace
