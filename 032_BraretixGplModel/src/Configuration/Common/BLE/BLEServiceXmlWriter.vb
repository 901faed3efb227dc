' Typed ComponentXmlWriter for BLEService. It narrows ObjectToWrite to BLEService and accepts only
' that type and its subclasses in CanWrite.
Imports Braretix.Shared.Properties

Namespace Configuration.Common.BLE
  Public Class BLEServiceXmlWriter
    Inherits ComponentXmlWriter

    Public Overloads Property ObjectToWrite As BLEService
      Get
        Return DirectCast(MyBase.ObjectToWrite, BLEService)
      End Get

      Set(value As BLEService)
        MyBase.ObjectToWrite = value
      End Set
    End Property

    Public Overrides Function CanWrite(objectType As Type) As Boolean
      Return GetType(BLEService).IsAssignableFrom(objectType)
    End Function
  End Class
End Namespace
