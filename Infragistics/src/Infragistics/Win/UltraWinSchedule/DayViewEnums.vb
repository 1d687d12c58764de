Namespace Infragistics.Win.UltraWinSchedule

End Namespace
