' Subclasses the multi-month view without adding or overriding any members.
Imports Infragistics.Win.UltraWinSchedule

Namespace Drived
Public Class DCMonthViewMultiple
    Inherits Infragistics.Win.UltraWinSchedule.UltraMonthViewMulti
End Class
End Namespace
