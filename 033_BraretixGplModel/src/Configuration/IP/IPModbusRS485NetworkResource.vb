' Models a Modbus RS-485 serial network resource whose settings live as property objects that are
' registered in InitializeProperties and fetched back by name. The port is held in two forms that
' are kept in step: a hidden Port string such as "COM1" that is serialized, and a user-facing
' PortName picked from a shared, lazily built list of port labels. Editing or validating PortName
' rewrites Port, and once deserialization completes Port is mapped back to PortName. Configuration
' validation locks the port choice when the platform allows only one index, and throws when
' another resource of this type uses the same Port.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports System.Xml.Serialization
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Gpl.Model.Platforms.EC
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.Model.Shapes.Blocks.IP
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Shared.Properties.Reflection
Imports Braretix.Gpl.Model.Compilation
Imports Braretix.Shared.Serialization

Namespace Configuration.IP
    <Serializable>
    <Description("Modbus RS-485 Network")>
    <DefaultResourceMode(ResourceMode.Master Or ResourceMode.AlarmingClient Or ResourceMode.FileSystemClient)>
    <ResourceConfigurationInfo("ModbusRS485Network")>
    <ResourceBlockInfo(GetType(IPModbusDevice))>
    <ObjectXmlReader(GetType(IPResourceXmlReader))>
    <ObjectXmlWriter(GetType(IPResourceXmlWriter))>
    Public Class IPModbusRS485NetworkResource
        Inherits IPResource

#Region "Private members"
        ''' <summary>
        ''' Label for port index 0, also used as the default PortName value.
        ''' </summary>
        Private Const OnBoardDeviceName As String = "On-Board RS-485 Port"
        ''' <summary>
        ''' Highest port index: CreatePorts loops from 0 to this value inclusive, giving three
        ''' entries (COM1 to COM3), and GetMaxPortIndex falls back to it when no platform is
        ''' available.
        ''' </summary>
        Private Const MaxRs485Ports As Integer = 2

        ''' <summary>
        ''' Port list indexed by port number, plus a lookup from "COMn" strings to the same entries;
        ''' both are Shared, so every instance uses one copy, and both are filled together by
        ''' CreatePorts.
        ''' </summary>
        <NonSerialized()>
        Private Shared m_Ports As List(Of PropertyEnumMember)
        ' RS-485 Port name : port value.
        <NonSerialized()>
        Private Shared m_PortsNames As New Dictionary(Of String, PropertyEnumMember)
#End Region

#Region "Public properties"
        'Name
        <Category("General")>
        <DisplayName("Object name")>
        <SerializableProperty(False)>
        <[Shared].Properties.XmlElementName("Name")>
        Public Overridable ReadOnly Property ObjectName As ReflectionMemberProperty(Of String)
            Get
                ' The key string must match the name passed when the property is registered in
                ' InitializeProperties; the same holds for every getter below.
                Return DirectCast(Properties("ObjectName"), ReflectionMemberProperty(Of String))
            End Get
        End Property

        ' Port
        <Browsable(False)>
        <DefaultValue("COM1")>
        Public ReadOnly Property Port As GenericProperty(Of String)
            Get
                ' Holds the persisted "COMn" value; it is not set directly in the grid but derived
                ' from PortName by UpdatePortValue.
                Return DirectCast(Properties("Port"), GenericProperty(Of String))
            End Get
        End Property

        'PortName
        <DisplayName("Port")>
        <Category("Network")>
        <DefaultValue(OnBoardDeviceName)>
        <CustomEnumProvider("GetPorts", False, True)>
        <XmlVisible(False)>
        Public ReadOnly Property PortName As GenericProperty(Of String)
            Get
                ' Not written to XML; after loading it is rebuilt from Port, and its choices come
                ' from GetPorts.
                Return DirectCast(Properties("PortName"), GenericProperty(Of String))
            End Get
        End Property

        'Speed
        <DisplayName("Speed")>
        <Category("Network")>
        <DefaultValue(38400)>
        Public ReadOnly Property Speed As GenericProperty(Of ModbusNetworkSerialSpeed)
            Get
                Return DirectCast(Properties("Speed"), GenericProperty(Of ModbusNetworkSerialSpeed))
            End Get
        End Property

        'Parity
        <DisplayName("Parity")>
        <Category("Network")>
        <DefaultValue(0)>
        <ValueRepresentation(ValueRepresentation.AsNumeric)>
        Public ReadOnly Property Parity As GenericProperty(Of ModbusNetworkSerialParity)
            Get
                Return DirectCast(Properties("Parity"), GenericProperty(Of ModbusNetworkSerialParity))
            End Get
        End Property

        'DataBits
        <DisplayName("Data bits")>
        <Category("Network")>
        <DefaultValue(8)>
        <BindableProperty(False)>
        <[ReadOnly](True)>
        Public ReadOnly Property DataBits As GenericProperty(Of ModbusNetworkSerialDataBits)
            Get
                ' Shown read-only, so the data bits stay at their default unless set in code.
                Return DirectCast(Properties("DataBits"), GenericProperty(Of ModbusNetworkSerialDataBits))
            End Get
        End Property

        'StopBits
        <DisplayName("Stop bits")>
        <Category("Network")>
        <DefaultValue(1)>
        Public ReadOnly Property StopBits As GenericProperty(Of ModbusNetworkSerialStopBits)
            Get
                Return DirectCast(Properties("StopBits"), GenericProperty(Of ModbusNetworkSerialStopBits))
            End Get
        End Property

        'DataMode
        <DisplayName("Data mode")>
        <Browsable(False)>
        <Category("Network")>
        <DefaultValue(0)>
        <ValueRepresentation(ValueRepresentation.AsNumeric)>
        Public ReadOnly Property DataMode As GenericProperty(Of ModbusNetworkSerialDataMode)
            Get
                Return DirectCast(Properties("DataMode"), GenericProperty(Of ModbusNetworkSerialDataMode))
            End Get
        End Property

        Public Overrides ReadOnly Property SummarizedObjectIdentification As String
            Get
                ' Always empty, so this resource adds no summary identification text.
                Return String.Empty
            End Get
        End Property

        ''' <summary>
        ''' Every access calls CreatePorts, which builds the list only on the first call, so callers
        ''' never see a null list.
        ''' </summary>
        Private Shared ReadOnly Property Ports As List(Of PropertyEnumMember)
            Get
                CreatePorts()
                Return m_Ports
            End Get
        End Property

        ''' <summary>
        ''' Same lazy build as Ports; keys are "COM1" to "COM3".
        ''' </summary>
        Private Shared ReadOnly Property PortsNames As Dictionary(Of String, PropertyEnumMember)
            Get
                CreatePorts()
                Return m_PortsNames
            End Get
        End Property
#End Region

#Region "Constructors"
        Public Sub New(index As Integer)
            MyBase.New(index)
        End Sub

        ''' <summary>
        ''' Deserialization constructor that lets the base restore stored state.
        ''' </summary>
        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub
#End Region

        ''' <summary>
        ''' Allow you to compare current resource in project with platform template file.      
        ''' </summary>
        ''' <param name="platform">Represents platform specification.</param>
        ''' <returns>False if that device not supported by the platform, true otherwise</returns>
        Public Shared Function IsSupportedByPlatform(platform As IPPlatform) As Boolean
            Return platform.DeviceTemplate.IsComponentSupported("ModbusRS485Network")
        End Function

        ''' <summary>
        ''' Initialize the properties of the resource
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()
            ' Inserted at the position of ObjectDescription so the name comes just before it; this
            ' needs the base call above to have added ObjectDescription already.
            Properties.Insert(Properties.IndexOf(ObjectDescription), New ReflectionMemberProperty(Of String)(Me, NameOf(ObjectName), "Name"))
            Properties.Add(New GenericProperty(Of String)(Me, NameOf(Port)))
            Properties.Add(New GenericProperty(Of String)(Me, NameOf(PortName)))
            Properties.Add(New GenericProperty(Of ModbusNetworkSerialSpeed)(Me, NameOf(Speed)))
            Properties.Add(New GenericProperty(Of ModbusNetworkSerialParity)(Me, NameOf(Parity)))
            Properties.Add(New GenericProperty(Of ModbusNetworkSerialDataBits)(Me, NameOf(DataBits)))
            Properties.Add(New GenericProperty(Of ModbusNetworkSerialStopBits)(Me, NameOf(StopBits)))
            Properties.Add(New GenericProperty(Of ModbusNetworkSerialDataMode)(Me, NameOf(DataMode)))

            ' Resetting the name clears it to an empty string.
            ObjectName.PropertyResetValue = String.Empty
        End Sub

        Protected Overrides Sub OnResourcePropertyChanged(e As ResourcePropertyChangedEventArgs)
            MyBase.OnResourcePropertyChanged(e)
            'Synchronize Port and PortName values.
            If e.Property Is PortName Then
                ' Keeps the persisted Port string matched to the label the user just picked.
                UpdatePortValue()
            End If
        End Sub

        Public Overrides Sub ValidateProperty(prop As ObjectProperty)
            MyBase.ValidateProperty(prop)
            ' Synchronize Port and PortName values.            
            If prop Is PortName Then
                ' Covers values committed through validation as well as through change events.
                UpdatePortValue()
            End If
        End Sub

        ''' <summary>
        ''' Triggered when the loading of the application is completed.
        ''' </summary>
        ''' <param name="context"></param>
        Protected Overrides Sub OnDeserializationProcessCompleted(context As DeserializationStreamingContext)
            MyBase.OnDeserializationProcessCompleted(context)

            'Change the default name after migration from previous versions.
            If String.Equals(ObjectName.Value, "Onboard RS-485") Then
                ' Replaces the old default name with the current display name and saves it, so
                ' migrated projects show the new wording.
                ObjectName.Value = GetDefaultNameToDisplay()
                ObjectName.Save()
            End If

            ' Port is the stored value, so PortName is derived from it; for example Port "COM2"
            ' gives "ECY-RS485 Module Port 1".
            UpdatePortName()
        End Sub

        Public Overrides Sub ValidateConfiguration(platform As Platforms.Platform)
            MyBase.ValidateConfiguration(platform)

            ' When the minimum and maximum indexes are equal only one port is possible, so the
            ' choice is made read-only; otherwise it is editable again.
            If GetMaxPortIndex() - GetMinPortIndex() = 0 Then
                PortName.AddAttribute(New ReadOnlyAttribute(True))
            Else
                PortName.AddAttribute(New ReadOnlyAttribute(False))
            End If

            ' Two resources of this type on the same COM string make the configuration invalid
            ' with error severity.
            If IsPortAlreadyInUse() Then
                Throw New InvalidConfigurationException($"More than one {ResourceManager.GetResourceDisplayName(Me.GetType())} are sharing the same port.", Nothing, ErrorSeverity.Error)
            End If
        End Sub

#Region "Port Methods"
        ' Set PortValue from PortName property
        Private Sub UpdatePortValue()
            If PortName IsNot Nothing Then
                ' Example: "On-Board RS-485 Port" has numeric value 0, which yields "COM1".
                Port.Value = GetPortValue(PortName.Value)
                Port.Save()
            End If
        End Sub

        ' Set PortName from PortValue property
        Private Sub UpdatePortName()
            If Port IsNot Nothing Then
                PortName.Value = GetPortName(Port.Value)
                PortName.Save()
            End If
        End Sub

        ' Factory ports list.
        Private Shared Sub CreatePorts()
            ' Runs the build only once; later calls find the list already set and return at once.
            If m_Ports Is Nothing Then
                m_Ports = New List(Of PropertyEnumMember)
                For counter As Integer = 0 To MaxRs485Ports
                    If counter = 0 Then
                        m_Ports.Add(New PropertyEnumMember(counter, OnBoardDeviceName))
                    Else
                        ' For counter 2 this gives "ECY-RS485 Module Port 2", stored under key
                        ' "COM3".
                        m_Ports.Add(New PropertyEnumMember(counter, $"ECY-RS485 Module Port {counter}"))
                    End If

                    ' The key is one above the index, matching the COM string GetPortValue
                    ' produces, so the two lookups are inverses.
                    m_PortsNames.Add($"COM{(counter + 1)}", m_Ports(counter))
                Next
            End If
        End Sub

        Protected Function GetPorts() As List(Of PropertyEnumMember)
            Dim portList As New List(Of PropertyEnumMember)

            ' Platform indexes are used directly as positions in Ports, so they must lie between 0
            ' and MaxRs485Ports; for example min 0 and max 1 offer the on-board port and Module
            ' Port 1.
            For machineIndex As Integer = GetMinPortIndex() To GetMaxPortIndex()
                portList.Add(Ports(machineIndex))
            Next
            Return portList
        End Function

        Private Function GetMinPortIndex() As Integer
            If ResourceManager IsNot Nothing AndAlso ResourceManager.Project.DevicePlatform IsNot Nothing Then
                Return ResourceManager.Project.DevicePlatform.GetResourceMinimumIndex(Me.GetType())
            Else
                ' With no project platform, the range starts at the on-board port.
                Return 0
            End If
        End Function

        Private Function GetMaxPortIndex() As Integer
            If ResourceManager IsNot Nothing AndAlso ResourceManager.Project.DevicePlatform IsNot Nothing Then
                Return ResourceManager.Project.DevicePlatform.GetResourceMaximumIndex(Me.GetType())
            Else
                ' With no project platform, every built port up to index 2 is offered.
                Return MaxRs485Ports
            End If
        End Function

        Private Function GetPortValue(selectedName As String) As String
            ' The name is matched exactly, so it must be one of the labels built by CreatePorts.
            Dim portValue As PropertyEnumMember = Ports.Find(Function(member) String.Equals(member.Name, selectedName))
            ' NumericValue is shifted by one to turn the zero-based index into the COM number.
            Return $"COM{(portValue.NumericValue + 1.0R)}"
        End Function

        Public Shared Function GetPortName(portValue As String) As String
            ' Uses the dictionary indexer, so a string that is not one of "COM1" to "COM3" throws
            ' KeyNotFoundException.
            Return PortsNames(portValue).Name
        End Function

        Public Function IsPortAlreadyInUse() As Boolean
            ' Collects all resources of this type and drops this instance by reference, so a
            ' resource never conflicts with itself.
            Dim modbusDevicesOnSamePort As List(Of IPModbusRS485NetworkResource) = ResourceManager.GetResources(Of IPModbusRS485NetworkResource)(True).FindAll(Function(res) Not res Is Me)
            ' True when any of the other resources has exactly the same Port string.
            Return modbusDevicesOnSamePort.OrderBy(Function(res) res.Port.Value).FirstOrDefault(Function(otherDevice) otherDevice.Port.Value = Port.Value) IsNot Nothing
        End Function
#End Region

    End Class
End Namespace
