' Subclasses the single-month view without adding or overriding any members.
Imports Infragistics.Win.UltraWinSchedule

Namespace Drived
Public Class DCMonthViewSingle
    Inherits Infragistics.Win.UltraWinSchedule.UltraMonthViewSingle
End Class
End Namespace
