' Wraps a calendar reference, passing its numeric value and name unchanged to the base
' CalendarReference constructor.
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet

Namespace Model.Data.Bacnet
    Public Class BacnetCalendarReference
        Inherits CalendarReference

        Public Sub New(ByVal value As UInt32, ByVal name As String)
            MyBase.New(value, name)
        End Sub

    End Class
End Namespace
