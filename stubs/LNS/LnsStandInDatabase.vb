' Stand-in for the Echelon LNS object server COM library (Echelon.LNS.Interop), which can't be had here:
' reads the stand-in's network database, an XML file named by the LNS_STANDIN_DATABASE environment
' variable or LnsStandIn.xml beside the program:
'   <LnsDatabase>
'     <NetworkInterface name="LON1"/>
'     <Network name="Plant" interface="LON1" mgmtMode="0">   (the system's network interface and mode: 0 on-net, 1 off-net)
'       <Channel name="Channel 1"/>
'       <Subsystem name="Floor 1">            (subsystems nest)
'         <Device name="Dev1" subnet="1" node="2" neuronId="04A1B2C3D4E5" programId="9000010600040401"
'                 state="4" commissioned="true" template="Dev1Template" hostSelect="0">
'           <LonMarkObject name="Node" programmaticName="NodeObject" index="0" typeIndex="0">
'             <Nv name="nviRequest" programmaticName="nviRequest" index="0" direction="0" selector="16383"
'                 snvtId="92" length="2" changeable="0" format="#0000000000000000[0].SNVT_switch" value="0000"/>
'             <Cp name="nciLocation" typeIndex="17" scope="0" length="31" dimension="1" format="SCPTlocation" value=""/>
'                                                   (an Nv holds its own Cp elements the same way)
'           </LonMarkObject>
'           <Nv .../>  <MessageTag name="msg_out"/>  <File index="1" value="0102"/>  (size="n": 0xFF up to n bytes)
'           <Message code="46" request="1700" value="1700..."/>  (the device's response to an explicit message of that code whose
'                                                                  data starts with the request bytes, hex)
'         </Device>
'       </Subsystem>
'     </Network>
'   </LnsDatabase>
' Devices sharing a template name share one device template (the first device's interface).
' A file written to a device by file transfer is written back to its File element of the database.
Imports System.Globalization
Imports System.Xml.Linq

Namespace Echelon.LNS.Interop

    Friend NotInheritable Class LnsStandInDatabase

        Private Sub New()
        End Sub

        Private Shared s_LoadedPath As String

        Friend Shared ReadOnly Property DatabasePath As String
            Get
                Dim path As String = Environment.GetEnvironmentVariable("LNS_STANDIN_DATABASE")
                If String.IsNullOrEmpty(path) Then path = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LnsStandIn.xml")
                Return path
            End Get
        End Property

        ''' <summary>Fills the server's collections from the database file; a missing file gives an empty server.</summary>
        Friend Shared Sub Load(path As String, networks As LcaCollection(Of LcaNetwork), interfaces As LcaCollection(Of LcaNetworkInterface))
            If networks.Count > 0 OrElse Not IO.File.Exists(path) Then Return
            Dim root As XElement = XDocument.Load(path).Root
            s_LoadedPath = path
            For Each element As XElement In root.Elements("NetworkInterface")
                interfaces.Append(New LcaNetworkInterface With {.Name = Text(element, "name")})
            Next
            For Each element As XElement In root.Elements("Network")
                Dim network As LcaNetwork = networks.Append(New LcaNetwork With {.Name = Text(element, "name")})
                Dim system As LcaSystem = network.Systems.Append(New LcaSystem With {.Name = network.Name, .MgmtMode = CShort(Number(element, "mgmtMode"))})
                If interfaces.Contains(Text(element, "interface")) Then system.NetworkServiceDevice.NetworkInterface = interfaces(Text(element, "interface"))
                For Each channel As XElement In element.Elements("Channel")
                    network.Channels.Append(New LcaChannel With {.Name = Text(channel, "name")})
                Next
                LoadSubsystems(element, system.Subsystems, system.TemplateLibrary.DeviceTemplates)
            Next
        End Sub

        Private Shared Sub LoadSubsystems(parent As XElement, subsystems As LcaCollection(Of LcaSubsystem), templates As LcaDeviceTemplates)
            For Each element As XElement In parent.Elements("Subsystem")
                Dim subsystem As LcaSubsystem = subsystems.Append(New LcaSubsystem With {.Name = Text(element, "name")})
                For Each deviceElement As XElement In element.Elements("Device")
                    subsystem.AppDevices.Append(LoadDevice(deviceElement, templates))
                Next
                LoadSubsystems(element, subsystem.Subsystems, templates)
            Next
        End Sub

        Private Shared Function LoadDevice(element As XElement, templates As LcaDeviceTemplates) As LcaAppDevice
            Dim device As New LcaAppDevice With {
                .Name = Text(element, "name"),
                .SubnetId = Number(element, "subnet"),
                .NodeId = Number(element, "node"),
                .NeuronId = Text(element, "neuronId"),
                .State = CShort(Number(element, "state", 4)),
                .HasBeenCommissioned = Text(element, "commissioned") = "true"}
            LoadInterface(element, device.Interface)
            For Each message As XElement In element.Elements("Message")
                device.Messages.Add(Tuple.Create(Number(message, "code"), FromHex(Text(message, "request")), Bytes(message)))
            Next
            For Each file As XElement In element.Elements("File")
                ' A size longer than the value: 0xFF up to that length (blank flash, where nothing was written yet).
                Dim content As Byte() = Bytes(file)
                device.Files(Number(file, "index")) = content.Concat(Enumerable.Repeat(CByte(&HFF), Math.Max(0, Number(file, "size") - content.Length))).ToArray()
            Next

            Dim templateName As String = Text(element, "template")
            If String.IsNullOrEmpty(templateName) Then templateName = device.Name
            If templates.Contains(templateName) Then
                device.DeviceTemplate = templates(templateName)
            Else
                device.DeviceTemplate = templates.Append(New LcaDeviceTemplate With {.Name = templateName, .ProgramId = Text(element, "programId"), .HostSelect = CShort(Number(element, "hostSelect"))})
                LoadInterface(element, device.DeviceTemplate.Interface)
            End If
            Return device
        End Function

        Private Shared Sub LoadInterface(element As XElement, target As LcaInterface)
            For Each nv As XElement In element.Elements("Nv")
                target.NetworkVariables.Append(LoadNv(nv, -1, -1))
            Next
            For Each lmoElement As XElement In element.Elements("LonMarkObject")
                Dim lmo As New LcaLonMarkObject With {.Name = Text(lmoElement, "name"), .ProgrammaticName = Text(lmoElement, "programmaticName"), .Index = Number(lmoElement, "index"), .TypeIndex = Number(lmoElement, "typeIndex")}
                Dim member As Integer = 0
                For Each nvElement As XElement In lmoElement.Elements("Nv")
                    Dim nv As LcaNetworkVariable = LoadNv(nvElement, lmo.Index, member)
                    member += 1
                    lmo.NetworkVariables.Append(nv)
                    target.NetworkVariables.Append(nv)
                Next
                For Each cp As XElement In lmoElement.Elements("Cp")
                    lmo.ConfigProperties.Append(LoadCp(cp))
                Next
                target.LonMarkObjects.Append(lmo)
            Next
            For Each tag As XElement In element.Elements("MessageTag")
                target.MessageTags.Append(New LcaMessageTag With {.Name = Text(tag, "name")})
            Next
        End Sub

        ''' <summary>A configuration property; its format is the short name of its type (or of the variable's type it takes).</summary>
        Private Shared Function LoadCp(cp As XElement) As LcaConfigProperty
            Return New LcaConfigProperty With {.Name = Text(cp, "name"), .TypeIndex = Number(cp, "typeIndex"), .Mode = Number(cp, "scope"), .ByteLength = Number(cp, "length"), .Dimension = Number(cp, "dimension", 1), .FormatName = Text(cp, "format"), .Value = Bytes(cp)}
        End Function

        Private Shared Function LoadNv(element As XElement, objectNumber As Integer, memberIndex As Integer) As LcaNetworkVariable
            Dim value As Byte() = Bytes(element)
            Dim length As Integer = Number(element, "length", value.Length)
            If value.Length < length Then ReDim Preserve value(length - 1)
            Dim nv As New LcaNetworkVariable With {
                .Name = Text(element, "name"),
                .ProgrammaticName = If(element.Attribute("programmaticName") Is Nothing, Text(element, "name"), Text(element, "programmaticName")),
                .Index = Number(element, "index"),
                .Direction = Number(element, "direction"),
                .Selector = Number(element, "selector", &H3FFF - Number(element, "index")),
                .SnvtId = Number(element, "snvtId"),
                .Length = length,
                .MaxLength = length,
                .ChangeableTypeSupport = Number(element, "changeable"),
                .DefaultFormat = Text(element, "format"),
                .LonMarkObjectNumber = objectNumber,
                .LonMarkMemberIndex = memberIndex,
                .Value = value}
            For Each cp As XElement In element.Elements("Cp")
                nv.ConfigProperties.Append(LoadCp(cp))
            Next
            Return nv
        End Function

        ''' <summary>Writes a device's file to its File element in the database file it was loaded from.</summary>
        Friend Shared Sub SaveFile(device As LcaAppDevice, index As Integer, file As Byte())
            If s_LoadedPath Is Nothing Then Return
            Dim document As XDocument = XDocument.Load(s_LoadedPath)
            Dim deviceElement As XElement = document.Descendants("Device").FirstOrDefault(Function(e) Text(e, "name") = device.Name AndAlso Text(e, "neuronId") = device.NeuronId)
            If deviceElement Is Nothing Then Return
            Dim fileElement As XElement = deviceElement.Elements("File").FirstOrDefault(Function(e) Number(e, "index") = index)
            If fileElement Is Nothing Then
                fileElement = New XElement("File", New XAttribute("index", index))
                deviceElement.Add(fileElement)
            End If
            fileElement.SetAttributeValue("value", BitConverter.ToString(file).Replace("-", ""))
            document.Save(s_LoadedPath)
        End Sub

        Private Shared Function Text(element As XElement, name As String) As String
            Dim attribute As XAttribute = element.Attribute(name)
            Return If(attribute Is Nothing, String.Empty, attribute.Value)
        End Function

        Private Shared Function Number(element As XElement, name As String, Optional defaultValue As Integer = 0) As Integer
            Dim value As String = Text(element, name)
            Return If(value = String.Empty, defaultValue, Integer.Parse(value, CultureInfo.InvariantCulture))
        End Function

        Private Shared Function Bytes(element As XElement) As Byte()
            Return FromHex(Text(element, "value"))
        End Function

        Private Shared Function FromHex(hex As String) As Byte()
            Dim result(hex.Length \ 2 - 1) As Byte
            For i As Integer = 0 To result.Length - 1
                result(i) = Byte.Parse(hex.Substring(i * 2, 2), NumberStyles.HexNumber)
            Next
            Return result
        End Function
    End Class

End Namespace
