' Typed ComponentXmlWriter for BLEProfileSection, the writer named by that class's ObjectXmlWriter
' attribute. It only narrows ObjectToWrite and limits CanWrite to BLEProfileSection and its
' subclasses.
Imports Braretix.Shared.Properties

Namespace Configuration.Common.BLE
  Public Class BLEProfileSectionXmlWriter
    Inherits ComponentXmlWriter

    Public Overloads Property ObjectToWrite As BLEProfileSection
      Get
        Return DirectCast(MyBase.ObjectToWrite, BLEProfileSection)
      End Get
      Set(value As BLEProfileSection)
        MyBase.ObjectToWrite = value
      End Set
    End Property

    Public Overrides Function CanWrite(objectType As Type) As Boolean
      Return GetType(BLEProfileSection).IsAssignableFrom(objectType)
    End Function
  End Class
End Namespace
