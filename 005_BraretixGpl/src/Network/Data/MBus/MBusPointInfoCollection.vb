' A list of MBusPointInfo that fills itself from a device's points over REST. ReadFromDevice
' builds the path from the device id and sends a GET through the device's
' IRestCommunicationService. It loads the response content as XML and passes the document to
' ReadFromDeviceData. ReadFromDeviceData hands the Points element to ObjectXmlHelper, which reads
' it with the reader named in the ObjectXmlReader attribute.
Imports System.Xml

Imports NLog

Imports Braretix.Gpl.Logging.MBus
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Rest.Services
Imports Braretix.Shared.Collections
Imports Braretix.Shared.ObjectRead
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.Properties


Namespace Network.Data.MBus

    <ObjectXmlReader(GetType(MBusPointInfoCollectionXmlReader))>
    Public Class MBusPointInfoCollection : Inherits PowerList(Of MBusPointInfo) : Implements IReadableObject

        ''' <summary>
        ''' {0} is filled with the device id, so device 42 gives
        ''' "protocols/m-bus/devices/42/points?...". The query asks for XML with all members
        ''' expanded.
        ''' </summary>
        Private ReadOnly Property DiscoverAllPointsRestPath As String = "protocols/m-bus/devices/{0}/points?encode=xml&$expand=*"
        Private ReadOnly m_Log As Logger = LogManager.GetLogger(LoggerNameProvider.Discovery)

        Public ReadOnly Property Logger As Logger
            Get
                Return m_Log
            End Get
        End Property

        Public Sub ReadFromDevice(ByVal device As IDevice, ByVal deviceId As Long)
            Logger.Debug($"Reading info for deviceId '{deviceId}'")

            Dim xmlPointInfoDocument = New NameResolutionXmlDocument() With {
                    .NameResolver = New XmlTypeNameResolver(Reflection.Assembly.GetExecutingAssembly())
            }

            ' If device does not implement INetworkObject, the CType throws InvalidCastException.
            ' Only the Content of the response is used, and it is parsed as XML in the next line.
            Dim response = CType(device, INetworkObject).GetService(Of IRestCommunicationService).SendGetRequest(Of List(Of String))(String.Format(DiscoverAllPointsRestPath, deviceId), 1)
            xmlPointInfoDocument.LoadXml(response.Content)
            ReadFromDeviceData(xmlPointInfoDocument)
        End Sub

        ''' <summary>
        ''' Anything that is not an XmlNode, Nothing included, is rejected with a message naming the
        ''' actual type. An XmlDocument is an XmlNode, so the document from ReadFromDevice is
        ''' accepted.
        ''' </summary>
        Public Overridable Sub ReadFromDeviceData(ByVal deviceData As Object)
            Dim node = TryCast(deviceData, XmlNode)
            If node Is Nothing Then
                Throw New ArgumentException($"Invalid {NameOf(deviceData)} parameter type. Expected: {GetType(XmlNode).Name}, Actual: {If(deviceData Is Nothing, "Nothing", deviceData.GetType().Name)}.")
            End If

            ' Points must be a direct child of the given node; for a whole document, that means
            ' the root element must be Points.
            ObjectXmlHelper.ReadFromXmlNode(Me, node.SelectSingleNode("Points"))
        End Sub

    End Class

End Namespace
