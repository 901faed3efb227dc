' Serializes multi-sensor BACnet IP object resources by reusing the base object writer and adding
' one element. When virtual properties are written, the override lets the base class write its own
' first. It then sets Configuration\ModuleNumber to the value returned by GetModuleNumber.
' ObjectToWrite is a typed view over the base writer's object.
Imports System.Xml
Imports Braretix.Shared.Xml

Namespace Configuration.IP

  ''' <summary>
  '''   Serializes a <see cref="BacnetIPMultiSensorObjectResource"/> as xml
  ''' </summary>
  Public Class BacnetIPMultiSensorObjectResourceXmlWriter
    Inherits BacnetIPObjectResourceXmlWriter

    ''' <summary>
    ''' The getter casts the base object with CType, so an object of another type throws here.
    ''' </summary>
    Public Property ObjectToWrite() As BacnetIPMultiSensorObjectResource
      Get
        Return CType(MyBase.ObjectToWrite, BacnetIPMultiSensorObjectResource)
      End Get
      Set(ByVal value As BacnetIPMultiSensorObjectResource)
        MyBase.ObjectToWrite = value
      End Set
    End Property

#Region "Base methods"

    ''' <summary>
    ''' True for the multi-sensor object type and its subclasses.
    ''' </summary>
    Public Overrides Function CanWrite(ByVal objectType As Type) As Boolean
      Return GetType(BacnetIPMultiSensorObjectResource).IsAssignableFrom(objectType)
    End Function


    ''' <summary>
    ''' The base call comes first, so the inherited virtual elements are already in the node when
    ''' the module number is added.
    ''' </summary>
    Protected Overrides Sub WriteVirtualPropertiesToXmlNode(ByVal node As System.Xml.XmlNode)
      MyBase.WriteVirtualPropertiesToXmlNode(node)
      WriteModuleNumberToXmlNode(node)
    End Sub

#End Region

#Region "Private methods"

    Private Sub WriteModuleNumberToXmlNode(ByVal node As System.Xml.XmlNode)
      ' The element at Configuration\ModuleNumber is obtained from the path under the node, and
      ' its text is set to the resource's module number.
      XmlTools.CreateXmlElementFromPath(node, "Configuration\ModuleNumber", 3).InnerText = Me.ObjectToWrite.GetModuleNumber()
    End Sub

#End Region

  End Class

End Namespace
