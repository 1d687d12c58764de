' Stand-in for the control vendor's grid classes CellAppearanceCacheEntry, SelectedCellAppearanceCacheEntry (Infragistics.Win.UltraWinGrid), which are not in the code base.
' Written from the callers in Infragistics' UltraWinGrid folder; only the members they use.
Imports System.ComponentModel
Imports Infragistics.Shared
Imports Infragistics.Win

Namespace Infragistics.Win.UltraWinGrid

    Public Class CellAppearanceCacheEntry

    End Class

    Public Class SelectedCellAppearanceCacheEntry

    End Class

End Namespace
