' Lets the xml reading framework handle IP multi-sensor resources through the IP resource reader.
' CanRead accepts the type and its subclasses, and ObjectToRead exposes the object with that type.
Imports System.Xml
Imports Braretix.Gpl.Info
Imports System.Reflection

Namespace Configuration.IP

  ''' <summary>
  '''   Xml reader class for the IP multi-sensor resource
  ''' </summary>
  Public Class IPMultiSensorResourceXmlReader
    Inherits IPResourceXmlReader

    ''' <summary>
    ''' The getter casts with CType, so an object of another type in the base property throws.
    ''' </summary>
    Public Property ObjectToRead() As IPMultiSensorResource
      Get
        Return CType(MyBase.ObjectToRead, IPMultiSensorResource)
      End Get
      Set(ByVal value As IPMultiSensorResource)
        MyBase.ObjectToRead = value
      End Set
    End Property

    Public Overrides Function CanRead(ByVal objectType As Type) As Boolean
      Return GetType(IPMultiSensorResource).IsAssignableFrom(objectType)
    End Function

  End Class

End Namespace
