' Lets the xml reading framework handle BACnet IP network value resources through the IP resource
' reader. CanRead accepts the type and its subclasses, and ObjectToRead gives a typed view of the
' base object.
Namespace Configuration.IP

  ''' <summary>
  '''   Xml reader class for the BACnet IP network value resource
  ''' </summary>
  Public Class BacnetIPNetworkValueResourceXmlReader
    Inherits IPResourceXmlReader

    ''' <summary>
    ''' The getter casts with CType, so an object of another type in the base property throws.
    ''' </summary>
    Public Property ObjectToRead() As BacnetIPNetworkValueResource
      Get
        Return CType(MyBase.ObjectToRead, BacnetIPNetworkValueResource)
      End Get
      Set(ByVal value As BacnetIPNetworkValueResource)
        MyBase.ObjectToRead = value
      End Set
    End Property

    Public Overrides Function CanRead(ByVal objectType As Type) As Boolean
      Return GetType(BacnetIPNetworkValueResource).IsAssignableFrom(objectType)
    End Function

  End Class

End Namespace
