' Stand-in for a BCP server (a Niagara AX station or gateway), which can't be had here: the station it serves,
' loaded from an XML file:
'   <BcpStation name="StandInStation" version="3.8.41" systemHandle="h:1" serviceHandle="h:2" fieldBuses="Bacnet">
'     <User name="admin" password="admin" fullName="Administrator" enabled="true" enableWrite="true"/>  (enabled="false": refused)
'     <File name="h:12\config.txt" value="0102"/>         (station files by full path, hex)
'     <Tree>                                                (the network tree, as GetNetworkTree returns it)
'       <Net n="BACnet" h="h:10" ldid="1000"> <Fol n="Floor 1" h="h:11"> <Dev n="AHU1" h="h:12" s="0" did="1001" bnet="1" mac="0A" ...>
'                                                                        (online="false": GetDeviceState says offline)
'         <Prop object="8" instance="1001" id="77" value="75050041485531"/> (BACnet property values, ASN.1 hex; index="n" for one array element)
'         <DeviceFile instance="1" value="4C4F47"/>                        (a File object's content, hex; on LON the FTP file of that index)
'         <DeviceTemplate programId="...">                                  (a LON device's template: LMOS/LMO, NVS/NV, CPS/CP; an NV's
'                                                                             typeIndex, scope, typeProgramId, selector and value)
'         <CpValues value="0314"/>                                          (a LON device's configuration value memory, hex, where its CPs sit)
'         <DeviceFile instance="0" value="" size="24884"/>                 (size: padded with 0xFF to that length)
'         <PrivateService number="27" value="01"/>                         (a ConfirmedPrivateTransfer's result, hex)
'         <Message code="46" request="1700" value="1700..."/>              (a LON device's response to an explicit message of that
'                                                                             code whose data starts with the request, hex)
'       </Dev> </Fol> </Net>
'     </Tree>
'   </BcpStation>
Imports System.Globalization
Imports System.Xml.Linq
Imports Braretix.Network.Data.BcpProtocol.v3.FieldBus

Public Class BcpStation

    Public Property Name As String
    Public Property Version As String
    Public Property SystemHandle As String
    Public Property ServiceHandle As String
    Public Property FieldBuses As New List(Of FieldBusType)
    Public ReadOnly Property Users As New Dictionary(Of String, XElement)(StringComparer.Ordinal)
    Public ReadOnly Property Files As New Dictionary(Of String, Byte())(StringComparer.OrdinalIgnoreCase)
    Public Property Tree As XElement

    Public Shared Function Load(path As String) As BcpStation
        Dim root As XElement = XDocument.Load(path).Root
        Dim station As New BcpStation With {
            .Name = CStr(root.Attribute("name")),
            .Version = CStr(root.Attribute("version")),
            .SystemHandle = CStr(root.Attribute("systemHandle")),
            .ServiceHandle = CStr(root.Attribute("serviceHandle")),
            .Tree = If(root.Element("Tree"), New XElement("Tree"))}
        For Each bus As String In CStr(root.Attribute("fieldBuses")).Split(","c)
            station.FieldBuses.Add(CType([Enum].Parse(GetType(FieldBusType), bus.Trim(), True), FieldBusType))
        Next
        For Each user As XElement In root.Elements("User")
            station.Users.Add(CStr(user.Attribute("name")), user)
        Next
        For Each file As XElement In root.Elements("File")
            Dim hex As String = CStr(file.Attribute("value"))
            Dim data(hex.Length \ 2 - 1) As Byte
            For i As Integer = 0 To data.Length - 1
                data(i) = Byte.Parse(hex.Substring(i * 2, 2), NumberStyles.HexNumber)
            Next
            station.Files.Add(CStr(file.Attribute("name")), data)
        Next
        Return station
    End Function

    ''' <summary>The Net, Fol or Dev element of a handle; an empty handle is the tree itself.</summary>
    Public Function FindNode(handle As String) As XElement
        If String.IsNullOrEmpty(handle) Then Return Tree
        Return Tree.Descendants().FirstOrDefault(Function(x) CStr(x.Attribute("h")) = handle)
    End Function

    ''' <summary>The UserInfo document GetUserInfo returns.</summary>
    Public Function GetUserInfo(userName As String) As String
        Dim user As XElement = Users(userName)
        Return New XElement("UserInfo", New XAttribute("name", userName),
            New XElement("BaseUserConfig", New XAttribute("fullName", If(CStr(user.Attribute("fullName")), String.Empty)), New XAttribute("enabled", If(CStr(user.Attribute("enabled")), "true"))),
            New XElement("BcpUserConfig", New XAttribute("enableWrite", If(CStr(user.Attribute("enableWrite")), "true")))).ToString()
    End Function

End Class

