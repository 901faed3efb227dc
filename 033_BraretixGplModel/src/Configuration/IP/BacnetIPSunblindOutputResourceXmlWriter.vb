' Writes a sunblind output resource as xml through the IP resource writer, and adds the module
' number under Configuration\ModuleNumber after the base virtual properties.
Imports System.Xml
Imports Braretix.Shared.Xml

Namespace Configuration.IP

  ''' <summary>
  '''   Serializes a <see cref="BacnetIPSunblindOutputResource"/> as xml
  ''' </summary>
  Public Class BacnetIPSunblindOutputResourceXmlWriter
    Inherits IPResourceXmlWriter

    ''' <summary>
    ''' Typed view over the base writer's object, cast with CType.
    ''' </summary>
    Public Property ObjectToWrite() As BacnetIPSunblindOutputResource
      Get
        Return CType(MyBase.ObjectToWrite, BacnetIPSunblindOutputResource)
      End Get
      Set(ByVal value As BacnetIPSunblindOutputResource)
        MyBase.ObjectToWrite = value
      End Set
    End Property

#Region "Base methods"

    Public Overrides Function CanWrite(ByVal objectType As Type) As Boolean
      Return GetType(BacnetIPSunblindOutputResource).IsAssignableFrom(objectType)
    End Function


    ''' <summary>
    ''' The base call runs first, so the module number goes into a node that already holds the
    ''' inherited elements.
    ''' </summary>
    Protected Overrides Sub WriteVirtualPropertiesToXmlNode(ByVal node As System.Xml.XmlNode)
      MyBase.WriteVirtualPropertiesToXmlNode(node)
      WriteModuleNumberToXmlNode(node)
    End Sub

#End Region

#Region "Private methods"

    Private Sub WriteModuleNumberToXmlNode(ByVal node As System.Xml.XmlNode)
      ' The text comes from GetModuleNumber on the typed resource.
      XmlTools.CreateXmlElementFromPath(node, "Configuration\ModuleNumber").InnerText = Me.ObjectToWrite.GetModuleNumber()
    End Sub

#End Region

  End Class

End Namespace
