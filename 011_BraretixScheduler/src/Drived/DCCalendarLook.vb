' Subclasses the calendar look component, forwarding the container to the base constructor
' unchanged.
Imports Infragistics.Win.UltraWinSchedule

Namespace Drived
Public Class DCCalendarLook
    Inherits Infragistics.Win.UltraWinSchedule.UltraCalendarLook
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        MyBase.New(container)
    End Sub
End Class
End Namespace
