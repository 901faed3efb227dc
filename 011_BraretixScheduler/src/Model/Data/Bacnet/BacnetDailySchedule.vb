' Holds one weekday's list of time values for a BACnet schedule. It can be built empty for a given
' owner and day, copied from a network-layer daily schedule, or read from a byte buffer at an
' offset.
Imports System.Xml.Serialization
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Scheduler.Model.Data.Attributes


Namespace Model.Data.Bacnet

    Public Class BacnetDailySchedule
        Inherits DailySchedule

        Private m_Offset As Integer

        Public Sub New(ByVal owner As BacnetSchedule, ByVal index As DayOfWeek)
            MyBase.New(owner, index)
        End Sub

        Public Sub New(ByVal owner As BacnetSchedule, ByVal value As Network.Data.Bacnet.DailySchedule, ByVal index As DayOfWeek)
            Me.New(owner, index)

            ' copy the daily of weeek
            For Each timevalue As BacnetTimeValue In value.DaySchedule
                ' Each source entry is wrapped in a new BacnetTimeValue tied to this owner. The
                ' loop variable's type makes any entry that is not a BacnetTimeValue throw
                ' InvalidCastException.
                MyBase.DaySchedule.Add(New BacnetTimeValue(owner, timevalue))
            Next
        End Sub


        Public Sub New(ByVal owner As BacnetSchedule, ByVal value As Byte(), ByVal offset As Integer, ByVal index As System.DayOfWeek)
            Me.New(owner, index)
            ReadData(value, offset)
        End Sub


    End Class
End Namespace
