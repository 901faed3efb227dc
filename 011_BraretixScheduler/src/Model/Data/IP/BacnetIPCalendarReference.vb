' Calendar reference for BACnet/IP whose constructors pass an instance number to the base, which
' masks it into a calendar identifier.
Namespace Model.Data.IP
Public Class BacnetIPCalendarReference
    Inherits CalendarReference

#Region "Constructors"

    Public Sub New(ByVal value As UInt32, ByVal name As String)
        MyBase.New(value, name)
    End Sub

    Public Sub New(ByVal value As Network.Data.Bacnet.ObjectIdentifier)
        MyBase.New(CType(value.InstanceId, UInt32), "")
    End Sub


#End Region

End Class
End Namespace
