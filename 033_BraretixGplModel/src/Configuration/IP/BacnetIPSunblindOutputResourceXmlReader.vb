' Lets the xml reading framework handle sunblind output resources through the IP resource reader.
' CanRead accepts that type and its subclasses, and the read object is exposed with its concrete
' type.
Imports Braretix.Gpl.Info
Imports System.Reflection
Imports Braretix.Shared.Xml

Namespace Configuration.IP
  Public Class BacnetIPSunblindOutputResourceXmlReader
    Inherits  IPResourceXmlReader

#Region "Public methods"

    Public Property ObjectToRead() As BacnetIPSunblindOutputResource

      Get
        ' DirectCast throws InvalidCastException if the base object is of an unrelated type.
        Return DirectCast(MyBase.ObjectToRead(), BacnetIPSunblindOutputResource)
      End Get

      Set(ByVal value As BacnetIPSunblindOutputResource)
        MyBase.ObjectToRead = value
      End Set

    End Property

    Public Overrides Function CanRead(ByVal objectType As Type) As Boolean
      Return GetType(BacnetIPSunblindOutputResource).IsAssignableFrom(objectType)
    End Function

#End Region

  End Class

End Namespace
