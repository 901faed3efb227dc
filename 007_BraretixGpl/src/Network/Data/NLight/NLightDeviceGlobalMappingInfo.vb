Imports System.Xml

Imports Braretix.Shared.Xml


Namespace Network.Data.NLight
''' <summary>
'''   Represents an nLight device global mapping information.
''' </summary>
Public Class NLightDeviceGlobalMappingInfo
#Region "Constants"

   ''' <summary>
   ''' Reading and writing share these attribute names so that a written node can be read back. The
   ''' XPath in ReadFromXmlNode repeats them literally and must change with them.
   ''' </summary>
   Private Const XmlGlobalIdentifierName As String = "globalId"
   Private Const XmlDeviceIdentifierName As String = "deviceId"

#End Region

#Region "Properties"

   ''' <summary>
   ''' Gets or sets the device global identifier.
   ''' </summary>
   Public Property GlobalIdentifier As String

   ''' <summary>
   ''' Gets or sets the device identifier.
   ''' </summary>
   Public Property DeviceIdentifier As String

#End Region

#Region "Public methods"

   ''' <summary>
   '''   Loads this instance from the specified <see cref="XmlNode"/>.
   ''' </summary>
   Public Sub ReadFromXmlNode(node As XmlNode)
      ' Both attributes are required. A missing one throws an XmlException with the element path;
      ' an empty value is accepted.
      Dim globalIdAttribute As XmlNode = node.SelectSingleNode("@globalId")
      If globalIdAttribute Is Nothing Then Throw New XmlException(String.Format("Missing '{0}' attribute in xml element {1}", XmlGlobalIdentifierName, XmlTools.GetNodeAbsolutePath(node)))
      GlobalIdentifier = globalIdAttribute.Value


      ' GlobalIdentifier is already assigned when this check fails.
      Dim deviceIdAttribute As XmlNode = node.SelectSingleNode("@deviceId")
      If deviceIdAttribute Is Nothing Then Throw New XmlException(String.Format("Missing '{0}' attribute in xml element {1}", XmlDeviceIdentifierName, XmlTools.GetNodeAbsolutePath(node)))
      DeviceIdentifier = deviceIdAttribute.Value

   End Sub

   ''' <summary>
   '''   Writes specified node.
   ''' </summary>
   Public Sub WriteToXmlNode(node As XmlNode)
      XmlTools.SetAttributeValue(XmlGlobalIdentifierName, node, GlobalIdentifier)
      XmlTools.SetAttributeValue(XmlDeviceIdentifierName, node, DeviceIdentifier)
   End Sub

#End Region

End Class
End Namespace
