' Writes an IP multi-sensor resource as xml. After the base virtual properties, it adds a
' Configuration\MeasurementSystem element holding the name of the project's measurement system.
Imports System.Xml
Imports Braretix.Shared.Xml

Namespace Configuration.IP

  ''' <summary>
  '''   Xml writer class for the IP multi-sensor resource
  ''' </summary>
  Public Class IPMultiSensorResourceXmlWriter
    Inherits IPResourceXmlWriter

    Public Property ObjectToWrite() As IPMultiSensorResource
      Get
        Return CType(MyBase.ObjectToWrite, IPMultiSensorResource)
      End Get
      Set(ByVal value As IPMultiSensorResource)
        MyBase.ObjectToWrite = value
      End Set
    End Property

    ''' <summary>
    ''' True for the multi-sensor resource type and its subclasses.
    ''' </summary>
    Public Overrides Function CanWrite(ByVal objectType As Type) As Boolean
      Return GetType(IPMultiSensorResource).IsAssignableFrom(objectType)
    End Function

    Protected Overrides Sub WriteVirtualPropertiesToXmlNode(ByVal node As System.Xml.XmlNode)
      MyBase.WriteVirtualPropertiesToXmlNode(node)
      ' The value comes from the project rather than the resource, so it follows the project's
      ' setting at the moment of writing.
      XmlTools.WriteElementValueFromPath(node, "Configuration\MeasurementSystem", Me.ObjectToWrite.Project.MeasurementSystem.ToString())
    End Sub

  End Class

End Namespace
