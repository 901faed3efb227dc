' Stand-in for the Echelon LNS object server COM library (Echelon.LNS.Interop), which can't be had here:
' in-memory application devices with their interface (LonMark objects, network variables, configuration
' properties, message tags) and files; a ShortStack program loader's state follows the requests written to nviRequest.
Imports System.Runtime.InteropServices

Namespace Echelon.LNS.Interop

    ''' <summary>
    ''' Keeps each device's interface, files and message responses in memory, and nothing here
    ''' reaches a network. A write to nviRequest goes through SetValue, which finds the owning
    ''' device by searching the current object server's networks, systems and nested subsystems,
    ''' then sets the loader's nvoProgramStatus. Upgrade rebuilds the interface from the template:
    ''' each NV is cloned once, and the copied LonMark objects point to those same clones rather
    ''' than to the template's NVs.
    ''' </summary>
    Public Class LcaAppDevice
        Inherits LcaObject

        Private m_MessagePoint As LcaMsgMonitorPoint

        Public Property SubnetId As Integer
        Public Property NodeId As Integer
        Public Property NeuronId As String = String.Empty
        ''' <summary>LNS device state: 2 unconfigured, 3 applicationless, 4 configured online, 6 offline.</summary>
        Public Property State As Short = 4
        Public Property HasBeenCommissioned As Boolean
        Public Property AppImagePath As String = String.Empty
        Public Property DeviceTemplate As LcaDeviceTemplate
        Public ReadOnly Property [Interface] As New LcaInterface
        Public ReadOnly Property Extensions As New LcaExtensions
        Friend ReadOnly Property Files As New Dictionary(Of Integer, Byte())
        ''' <summary>The device's responses to explicit messages: message code, the first bytes of the request's data, the response's data.</summary>
        Friend ReadOnly Property Messages As New List(Of Tuple(Of Integer, Byte(), Byte()))

        Friend Function GetFile(index As Integer) As Byte()
            Dim file As Byte() = Nothing
            If Not Files.TryGetValue(index, file) Then file = New Byte() {}
            Return file
        End Function

        ''' <summary>
        ''' Only the flag and State change here; LNS commissioning also writes the device's network
        ''' configuration to the device.
        ''' </summary>
        Public Sub Commission()
            If String.IsNullOrEmpty(NeuronId) Then Throw New COMException("The device '" & Name & "' has no Neuron ID.", &H80040000 Or 4030)
            HasBeenCommissioned = True
            State = 4
        End Sub

        Public Sub DeCommission()
            HasBeenCommissioned = False
            State = 2
        End Sub

        ''' <summary>Loads the application image set in AppImagePath: the device becomes configured.</summary>
        Public Sub Load()
            ' Only the image file's existence is checked before State is set; LNS Load downloads
            ' the image into the device.
            If Not IO.File.Exists(AppImagePath) Then Throw New COMException("The image '" & AppImagePath & "' was not found.", &H80040000 Or 4150)
            State = 4
        End Sub

        Public Sub Reset()
            ' Beyond the commissioning check nothing happens here; LNS Reset resets the device on
            ' the network.
            If Not HasBeenCommissioned Then Throw New COMException("The device '" & Name & "' is not commissioned.", &H80040000 Or 4031)
        End Sub

        Public Sub Upgrade(template As Object, options As Object)
            DeviceTemplate = CType(template, LcaDeviceTemplate)
            [Interface].CopyFrom(DeviceTemplate.Interface)
        End Sub

        ''' <summary>
        ''' A request written to the node object's nviRequest (object index, request): the LonMark object of that index with an
        ''' nvoProgramStatus (a ShortStack program loader) takes at once the state the request leads to: disable halted (4),
        ''' enable, restart and commit download running (3), prepare download idle (1).
        ''' </summary>
        Friend Sub CarryOutRequest(objectIndex As Integer, request As Integer)
            Dim state As Byte
            Select Case request
                Case 1 : state = 4
                Case 7, 18, 21 : state = 3
                Case 20 : state = 1
                Case Else : Return
            End Select
            For Each lmo As LcaLonMarkObject In [Interface].LonMarkObjects
                For Each nv As LcaNetworkVariable In lmo.NetworkVariables
                    If lmo.Index = objectIndex AndAlso nv.ProgrammaticName = "nvoProgramStatus" Then nv.SetValue(New Byte() {state})
                Next
            Next
        End Sub

        ''' <summary>The device's explicit message point.</summary>
        Public Function GetMessagePoint(options As Object) As LcaMsgMonitorPoint
            If m_MessagePoint Is Nothing Then m_MessagePoint = New LcaMsgMonitorPoint With {.Name = Name, .Device = Me}
            Return m_MessagePoint
        End Function
    End Class

    Public Class LcaInterface
        Inherits LcaObject

        Public ReadOnly Property LonMarkObjects As New LcaLonMarkObjects
        Public ReadOnly Property NetworkVariables As New LcaNetworkVariables
        Public ReadOnly Property MessageTags As New LcaCollection(Of LcaMessageTag)

        ''' <summary>Rebuilds this interface as a copy of another (a device from its template).</summary>
        Friend Sub CopyFrom(source As LcaInterface)
            LonMarkObjects.Clear()
            NetworkVariables.Clear()
            Dim copies As New Dictionary(Of LcaNetworkVariable, LcaNetworkVariable)
            For Each nv As LcaNetworkVariable In source.NetworkVariables
                Dim copy As LcaNetworkVariable = nv.Clone()
                copies.Add(nv, copy)
                NetworkVariables.Append(copy)
            Next
            For Each lmo As LcaLonMarkObject In source.LonMarkObjects
                Dim copy As New LcaLonMarkObject With {.Name = lmo.Name, .ProgrammaticName = lmo.ProgrammaticName, .Index = lmo.Index, .TypeIndex = lmo.TypeIndex}
                For Each nv As LcaNetworkVariable In lmo.NetworkVariables
                    copy.NetworkVariables.Append(copies(nv))
                Next
                For Each cp As LcaConfigProperty In lmo.ConfigProperties
                    copy.ConfigProperties.Append(cp.Clone())
                Next
                LonMarkObjects.Append(copy)
            Next
        End Sub
    End Class

    Public Class LcaLonMarkObjects
        Inherits LcaCollection(Of LcaLonMarkObject)

        Public Function ItemByProgrammaticName(name As String) As LcaLonMarkObject
            For Each lmo As LcaLonMarkObject In m_Items
                If lmo.ProgrammaticName = name Then Return lmo
            Next
            Throw LcaObject.NotFound("LonMark object '" & name & "'")
        End Function

        Friend Sub Clear()
            m_Items.Clear()
        End Sub
    End Class

    Public Class LcaNetworkVariables
        Inherits LcaCollection(Of LcaNetworkVariable)

        Public Function ItemByProgrammaticName(name As String) As LcaNetworkVariable
            For Each nv As LcaNetworkVariable In m_Items
                If nv.ProgrammaticName = name Then Return nv
            Next
            Throw LcaObject.NotFound("Network variable '" & name & "'")
        End Function

        Friend Sub Clear()
            m_Items.Clear()
        End Sub
    End Class

    Public Class LcaObjectStatus
        Public Property Summary As Integer
    End Class

    Public Class LcaLonMarkObject
        Inherits LcaObject

        Public Property ProgrammaticName As String = String.Empty
        Public Property Index As Integer
        Public Property TypeIndex As Integer
        Public ReadOnly Property NetworkVariables As New LcaNetworkVariables
        Public ReadOnly Property ConfigProperties As New LcaConfigProperties
        Public ReadOnly Property Extensions As New LcaExtensions
        Public ReadOnly Property ComponentApps As New LcaComponentApps
        Public ReadOnly Property Status As New LcaObjectStatus

        Public Sub New()
            ComponentApps.Parent = Me
        End Sub

        ''' <summary>LonMark object request: 2 disable, 3 enable; the status summary keeps the disabled bit.</summary>
        Public WriteOnly Property Request As Short
            Set(value As Short)
                Select Case value
                    Case 2 : Status.Summary = Status.Summary Or 1
                    Case 3 : Status.Summary = Status.Summary And Not 1
                End Select
            End Set
        End Property
    End Class

    Public Class LcaTypeSpec
        Public Property ProgramId As String = String.Empty
        Public Property Scope As Short
        Public Property TypeName As String = String.Empty
        Public Property IsComplete As Boolean
        ''' <summary>The type's index and size in its resource file, as Lookup finds them.</summary>
        Friend Index, Size As Integer

        ''' <summary>A type spec is complete once its type is found in the resource file of its scope and program ID (the types folder of the LonWorks folder beside the program).</summary>
        Public Sub Lookup()
            Dim folder As String = IO.Path.Combine(IO.Path.GetDirectoryName(GetType(LcaTypeSpec).Assembly.Location), "LonWorks", "types")
            Dim type As Xml.Linq.XElement = (From file In IO.Directory.GetFiles(folder, "*.typ") Let root = Xml.Linq.XElement.Load(file)
                                             Where CInt(root.Attribute("scope").Value) = Scope AndAlso String.Equals(root.Attribute("programId").Value.Replace(":", ""), ProgramId.Replace(":", ""), StringComparison.OrdinalIgnoreCase)
                                             From t In root.Descendants("Type") Where t.Attribute("name").Value = TypeName Select t).FirstOrDefault()
            IsComplete = type IsNot Nothing
            If IsComplete Then Index = CInt(type.Attribute("id").Value) : Size = CInt(type.Attribute("size").Value)
        End Sub
    End Class

    Public Class LcaNetworkVariable
        Inherits LcaObject

        Friend Value As Byte() = New Byte() {}
        Private m_TypeSpec As New LcaTypeSpec

        Public Property ProgrammaticName As String = String.Empty
        Public Property Index As Integer
        ''' <summary>0 input, 1 output.</summary>
        Public Property Direction As Integer
        Public Property Selector As Integer
        Public Property SnvtId As Integer
        Public Property Length As Integer
        Public Property MaxLength As Integer
        Public Property LonMarkObjectNumber As Integer = -1
        Public Property LonMarkMemberIndex As Integer = -1
        ''' <summary>0 not changeable, 1 changeable, 2 changeable with SI data.</summary>
        Public Property ChangeableTypeSupport As Integer
        ''' <summary>The format of the type, which an empty DsFormatType goes back to.</summary>
        Friend DefaultFormat As String = String.Empty
        Private m_Format As String

        Public Property DsFormatType As String
            Get
                Return If(m_Format, DefaultFormat)
            End Get
            Set(value As String)
                m_Format = If(String.IsNullOrEmpty(value) OrElse value = DefaultFormat, Nothing, value)
            End Set
        End Property

        Public ReadOnly Property DsIsDefaultFormat As Boolean
            Get
                Return m_Format Is Nothing
            End Get
        End Property
        Public Property DsPause As Boolean
        Public ReadOnly Property ConfigProperties As New LcaConfigProperties
        Public ReadOnly Property NVHubs As New LcaNetworkVariables
        Public ReadOnly Property NVTargets As New LcaNetworkVariables

        Public ReadOnly Property IsChangeableType As Boolean
            Get
                Return ChangeableTypeSupport <> 0
            End Get
        End Property

        Public ReadOnly Property AppDevice As LcaAppDevice
            Get
                Return FindDevice(Me)
            End Get
        End Property

        Public Property TypeSpec As LcaTypeSpec
            Get
                Return m_TypeSpec
            End Get
            Set(value As LcaTypeSpec)
                If Not IsChangeableType Then Throw New COMException("The type of '" & Name & "' cannot be changed.", &H80040000 Or 4070)
                m_TypeSpec = value
                ' The variable takes the type: a standard type's index, the type's size and its format.
                SnvtId = If(value.Scope = 0, value.Index, 0)
                Length = value.Size
                ReDim Preserve Me.Value(Length - 1)
                DefaultFormat = "#" & value.ProgramId.Replace(":", "") & "[" & value.Scope & "]." & value.TypeName
                m_Format = Nothing
                ' Its type configuration property (SCPTnvType, 254) takes the program ID, scope and index.
                Dim typeCp As LcaConfigProperty = ConfigProperties.Cast(Of LcaConfigProperty)().FirstOrDefault(Function(cp) cp.TypeIndex = 254)
                If typeCp IsNot Nothing Then typeCp.Value = Enumerable.Range(0, 8).Select(Function(i) Convert.ToByte(value.ProgramId.Replace(":", "").Substring(i * 2, 2), 16)).Concat({CByte(value.Scope), CByte(value.Index >> 8), CByte(value.Index And &HFF)}).Concat(typeCp.Value.Skip(11)).ToArray()
            End Set
        End Property

        ''' <summary>
        ''' Empty here, unlike LNS, where this saves the data server formatting options such as
        ''' DsFormatType.
        ''' </summary>
        Public Sub DsSaveOptions()
        End Sub

        Public Function GetDataPoint(options As Object) As LcaDataPoint
            Return New LcaDataPoint(Function() Value, AddressOf SetValue)
        End Function

        Friend Sub SetValue(bytes As Byte())
            Dim changed As Boolean = Not bytes.SequenceEqual(Value)
            Value = bytes
            If changed Then LcaMonitorSet.NotifyNvChanged(Me)
            If ProgrammaticName = "nviRequest" AndAlso bytes.Length >= 3 Then AppDevice?.CarryOutRequest(bytes(0) * 256 + bytes(1), bytes(2))
        End Sub

        Friend Function Clone() As LcaNetworkVariable
            Dim copy As LcaNetworkVariable = CType(MemberwiseClone(), LcaNetworkVariable)
            copy.Value = CType(Value.Clone(), Byte())
            Return copy
        End Function

        Friend Shared Function FindDevice(nv As LcaNetworkVariable) As LcaAppDevice
            If LcaObjectServer.Current Is Nothing Then Return Nothing
            For Each network As LcaNetwork In LcaObjectServer.Current.Networks
                For Each system As LcaSystem In network.Systems
                    Dim device As LcaAppDevice = FindDevice(system.Subsystems, nv)
                    If device IsNot Nothing Then Return device
                Next
            Next
            Return Nothing
        End Function

        Private Shared Function FindDevice(subsystems As LcaCollection(Of LcaSubsystem), nv As LcaNetworkVariable) As LcaAppDevice
            For Each subsystem As LcaSubsystem In subsystems
                For Each device As LcaAppDevice In subsystem.AppDevices
                    For Each candidate As LcaNetworkVariable In device.Interface.NetworkVariables
                        If candidate Is nv Then Return device
                    Next
                Next
                Dim found As LcaAppDevice = FindDevice(subsystem.Subsystems, nv)
                If found IsNot Nothing Then Return found
            Next
            Return Nothing
        End Function
    End Class

    Public Class LcaConfigProperties
        Inherits LcaCollection(Of LcaConfigProperty)
    End Class

    ''' <summary>A configuration property; array elements are numbered from 0, each ByteLength / Dimension bytes long.</summary>
    Public Class LcaConfigProperty
        Inherits LcaObject

        Friend Value As Byte() = New Byte() {}

        Public Property TypeIndex As Integer
        ''' <summary>The file scope of the type.</summary>
        Public Property Mode As Integer
        Public Property ByteLength As Integer
        Public Property Dimension As Integer = 1
        Public Property FlagsByte As Integer
        Public Property FormatName As String = String.Empty

        Private ReadOnly Property ElementLength As Integer
            Get
                Return ByteLength \ Math.Max(1, Dimension)
            End Get
        End Property

        Private Function GetElement(index As Integer) As Byte()
            Dim result(ElementLength - 1) As Byte
            Array.Copy(Value, index * ElementLength, result, 0, Math.Min(ElementLength, Math.Max(0, Value.Length - index * ElementLength)))
            Return result
        End Function

        Private Sub SetElement(index As Integer, bytes As Byte())
            If Value.Length < ByteLength Then ReDim Preserve Value(ByteLength - 1)
            Array.Copy(bytes, 0, Value, index * ElementLength, Math.Min(ElementLength, bytes.Length))
        End Sub

        Public Function GetDataPoint(index As Integer, options As Integer) As LcaDataPoint
            Return New LcaDataPoint(Function() GetElement(index), Sub(bytes) SetElement(index, bytes))
        End Function

        Public Function GetRawValues(index As Integer, count As Integer) As Object
            ' The count is ignored here and a single element comes back, unlike LNS, which returns
            ' count elements starting at index.
            Return LcaDataPoint.ToComArray(GetElement(index))
        End Function

        Public Function GetRawValuesFromDevice(index As Integer, count As Integer) As Object
            ' Reads the in-memory value here, unlike LNS, which reads the value from the device
            ' itself.
            Return GetRawValues(index, count)
        End Function

        Public Sub SetRawValues(index As Integer, count As Integer, values As Object)
            SetElement(index, LcaDataPoint.FromComArray(CType(values, Array)))
        End Sub

        Friend Function Clone() As LcaConfigProperty
            Dim copy As LcaConfigProperty = CType(MemberwiseClone(), LcaConfigProperty)
            copy.Value = CType(Value.Clone(), Byte())
            Return copy
        End Function
    End Class

    Public Class LcaMessageTag
        Inherits LcaObject

        Private ReadOnly m_Targets As New List(Of LcaMessageTag)
        Private m_Connected As New List(Of LcaMessageTag)

        Public Sub AddTarget(target As Object)
            m_Targets.Add(CType(target, LcaMessageTag))
        End Sub

        ''' <summary>Binds the tag to the targets added since the last Connect.</summary>
        Public Sub Connect()
            m_Connected.AddRange(m_Targets)
            m_Targets.Clear()
        End Sub
    End Class

End Namespace
