' Stand-in for the control vendor's SectionsCollection (Infragistics.Win.UltraWinMaskedEdit), not in the code base.
' Written from the callers in Infragistics: the input sections of a masked editor's mask (runs of input characters between
' literals), each with its current text.
Namespace Infragistics.Win.UltraWinMaskedEdit

    Public Class SectionsCollection
        Inherits System.Collections.ObjectModel.ReadOnlyCollection(Of String)

        Friend Sub New(ByVal sections As IList(Of String))
            MyBase.New(sections)
        End Sub
    End Class

End Namespace
