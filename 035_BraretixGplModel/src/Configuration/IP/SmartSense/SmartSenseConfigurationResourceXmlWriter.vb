Imports System.Xml

Imports Braretix.Shared.CS.Extensions
Imports Braretix.Shared.Properties.Xml

Imports Braretix.Gpl.Model.IP.Configuration
Imports Braretix.Gpl.Model.IP.Configuration.Custom

Namespace Configuration.IP.SmartSense
  ''' <summary>
  ''' Writes a SmartSenseConfigurationResource to XML. The output leaves out identifiers while CRC
  ''' data is being computed, so the checksum does not depend on them.
  ''' </summary>
  Public Class SmartSenseConfigurationResourceXmlWriter
    Inherits IPResourceXmlWriter

    Public Sub New()
      MyBase.New()

    End Sub

    Public Overloads Property ObjectToWrite() As SmartSenseConfigurationResource
      Get
        Return MyBase.ObjectToWrite
      End Get
      Set(ByVal value As SmartSenseConfigurationResource)
        MyBase.ObjectToWrite = value
      End Set
    End Property

    Public Overrides Function CanWrite(ByVal objectType As Type) As Boolean
      Return GetType(SmartSenseConfigurationResource).IsAssignableFrom(objectType)
    End Function

    Protected Overrides Sub WritePropertyToXmlNode(ByVal prop As [Shared].Properties.ObjectProperty, ByVal node As XmlNode)
      '' If the CRC data provider owner is in the scope of CRC data computation, then no need to add configuration UUID 
      '' to configuration to be compiled
      If prop Is Me.ObjectToWrite.ObjectName AndAlso Me.ObjectToWrite.IsComputingCompilableCrcData Then
        ' do nothing
      Else
        ' The comparison is by reference to the ObjectName property object. Every other property
        ' is always written.
        MyBase.WritePropertyToXmlNode(prop, node)
      End If
    End Sub

    Protected Overrides Sub EndWriteToXmlNode(ByVal rootNode As XmlNode)
      ' In case we are computing configuration CRC data (both: for library or to be compiled config),
      ' we must remove the <ResourceNumber> element from XmlNode
      If Me.ObjectToWrite.IsComputingConfigurationCrcData OrElse Me.ObjectToWrite.IsComputingCompilableCrcData Then
        ' "//" searches the whole document, so only the first ResourceNumber element found
        ' anywhere is removed. The removal happens before the base class finishes writing.
        Dim configNumberElem As XmlNode = rootNode.SelectSingleNode("//ResourceNumber")
        If configNumberElem IsNot Nothing Then
          configNumberElem.ParentNode.RemoveChild(configNumberElem)
        End If
      End If
      MyBase.EndWriteToXmlNode(rootNode)
    End Sub

  End Class
End Namespace
