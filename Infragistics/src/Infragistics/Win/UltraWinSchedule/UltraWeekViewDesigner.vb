' Empty designer class for the week view; all of its behavior comes from UltraControlDesigner.
Namespace Infragistics.Win.UltraWinSchedule

    Public Class UltraWeekViewDesigner
        Inherits UltraControlDesigner

    End Class

End Namespace
