' Reads and caches information about the connected IP device. Compilation details come from the
' program descriptor file stored on the device, and identity and network fields come from its
' device information service. Two flags make each group refresh only once, on its first read. The
' compilation properties call RefreshCompilationInformation, and the device properties call
' RefreshDeviceInformation without extension discovery. After that, values stay as loaded until a
' caller runs a Refresh method directly. The network-related properties need the REST
' implementation of the service; with any other implementation they return Nothing or 0.
' GetDeviceExtensionName turns an extension's model type and number into a display name.
Namespace Platforms.IP
  Public Class IPDeviceInformationHelper

#Region "Private Members"

    ''' <summary>
    ''' RefreshCompilationInformation fills this instance number into the Program file path, so it
    ''' always reads the descriptor of program 1.
    ''' </summary>
    Private Const ProgramObjectInstanceId As Integer = 1

    ''' <summary>
    ''' These three fields are set only by RefreshCompilationInformation. They keep their default
    ''' values if there is no file service, the file is missing, or the Compilation element is
    ''' absent. The date also stays at its default when its element is empty.
    ''' </summary>
    Private m_LastCompilationDate As Date
    Private m_LastCompilationUser As String
    Private m_LastCompilationComputerName As String

    ''' <summary>
    ''' The flag is set after the first lazy refresh even when that refresh returned early on a
    ''' missing file. This stops the file from being read again on every property access. Only an
    ''' explicit RefreshCompilationInformation call re-reads it.
    ''' </summary>
    Private m_CompilationInformationInitialized As Boolean
    ''' <summary>
    ''' This flag is shared by all device properties, so the first one read refreshes the service
    ''' for all of them. The three properties that return early on a non-REST service do not set it.
    ''' </summary>
    Private m_DeviceInformationInitialized As Boolean

#End Region

#Region "Public Properties"
    Private _Platform As IPPlatform
    Public ReadOnly Property Platform As IPPlatform
      Get
        Return _Platform
      End Get
    End Property

    ''' <summary>
    ''' The three compilation properties share one flag, so reading any of them loads all three
    ''' values from a single file read.
    ''' </summary>
    Public ReadOnly Property LastCompilationDate As Date
      Get
        If Not m_CompilationInformationInitialized Then
          RefreshCompilationInformation()
          m_CompilationInformationInitialized = True
        End If
        Return m_LastCompilationDate
      End Get
    End Property

    Public ReadOnly Property LastCompilationUser As String
      Get
        If Not m_CompilationInformationInitialized Then
          RefreshCompilationInformation()
          m_CompilationInformationInitialized = True
        End If
        Return m_LastCompilationUser
      End Get
    End Property

    Public ReadOnly Property LastCompilationComputerName As String
      Get
        If Not m_CompilationInformationInitialized Then
          RefreshCompilationInformation()
          m_CompilationInformationInitialized = True
        End If
        Return m_LastCompilationComputerName
      End Get
    End Property

    ''' <summary>
    ''' This property and the next three refresh the service once on first access. Each read after
    ''' that takes the value straight from the service, so it shows whatever the service last loaded
    ''' rather than a copy kept here.
    ''' </summary>
    Public ReadOnly Property DeviceName As String
      Get
        If Not m_DeviceInformationInitialized Then
          RefreshDeviceInformation(discoverExtensions:=False)
          m_DeviceInformationInitialized = True
        End If
        Return Platform.Device.GetService(Of Network.Data.Services.IDeviceInformationService)().DeviceName
      End Get
    End Property
    Public ReadOnly Property DeviceModelName As String
      Get
        If Not m_DeviceInformationInitialized Then
          RefreshDeviceInformation(discoverExtensions:=False)
          m_DeviceInformationInitialized = True
        End If
        Return Platform.Device.GetService(Of Network.Data.Services.IDeviceInformationService)().ModelName
      End Get
    End Property
    Public ReadOnly Property HostId As String
      Get
        If Not m_DeviceInformationInitialized Then
          RefreshDeviceInformation(discoverExtensions:=False)
          m_DeviceInformationInitialized = True
        End If
        Return Platform.Device.GetService(Of Network.Data.Services.IDeviceInformationService)().HostId
      End Get
    End Property
    Public ReadOnly Property DeviceVersion As Version
      Get
        If Not m_DeviceInformationInitialized Then
          RefreshDeviceInformation(discoverExtensions:=False)
          m_DeviceInformationInitialized = True
        End If
        Return Platform.Device.GetService(Of Network.Data.Services.IDeviceInformationService)().SoftwareVersion
      End Get
    End Property
    ''' <summary>
    ''' This and the properties below first check that the service is the REST implementation. If it
    ''' is not, they return 0 or Nothing without refreshing and without setting the flag.
    ''' </summary>
    Public ReadOnly Property DeviceInstance As Integer
      Get
        Dim deviceInfoSvc As Network.Data.Rest.Services.V1.IP.RestDeviceInformationService = TryCast(Platform.Device.GetService(Of Network.Data.Services.IDeviceInformationService)(),
                                                                                                        Network.Data.Rest.Services.V1.IP.RestDeviceInformationService)
        If deviceInfoSvc Is Nothing Then
          Return 0
        Else
          If Not m_DeviceInformationInitialized Then
            RefreshDeviceInformation(discoverExtensions:=False)
            m_DeviceInformationInitialized = True
          End If
          Return deviceInfoSvc.DeviceInstance
        End If
      End Get
    End Property
    Public ReadOnly Property DeviceIPAddress As Net.IPAddress
      Get
        Dim deviceInfoSvc As Network.Data.Rest.Services.V1.IP.RestDeviceInformationService = TryCast(Platform.Device.GetService(Of Network.Data.Services.IDeviceInformationService)(),
                                                                                                        Network.Data.Rest.Services.V1.IP.RestDeviceInformationService)
        If deviceInfoSvc Is Nothing Then
          Return Nothing
        Else
          If Not m_DeviceInformationInitialized Then
            RefreshDeviceInformation(discoverExtensions:=False)
            m_DeviceInformationInitialized = True
          End If
          Return deviceInfoSvc.IPAddress
        End If
      End Get
    End Property
    Public ReadOnly Property DeviceMacAddress As String
      Get
        Dim deviceInfoSvc As Network.Data.Rest.Services.V1.IP.RestDeviceInformationService = TryCast(Platform.Device.GetService(Of Network.Data.Services.IDeviceInformationService)(),
                                                                                                        Network.Data.Rest.Services.V1.IP.RestDeviceInformationService)
        If deviceInfoSvc Is Nothing Then
          Return Nothing
        Else
          If Not m_DeviceInformationInitialized Then
            RefreshDeviceInformation(discoverExtensions:=False)
            m_DeviceInformationInitialized = True
          End If
          Return deviceInfoSvc.MacAddress
        End If
      End Get
    End Property
    Public ReadOnly Property DevicePrimaryWiFiIPAddress As Net.IPAddress
      Get
        Dim deviceInfoSvc As Network.Data.Rest.Services.V1.IP.RestDeviceInformationService = TryCast(Platform.Device.GetService(Of Network.Data.Services.IDeviceInformationService)(),
                                                                                                        Network.Data.Rest.Services.V1.IP.RestDeviceInformationService)
        If deviceInfoSvc Is Nothing Then
          Return Nothing
        Else
          If Not m_DeviceInformationInitialized Then
            RefreshDeviceInformation(discoverExtensions:=False)
            m_DeviceInformationInitialized = True
          End If
          Return deviceInfoSvc.PrimaryWiFiIPAddress
        End If
      End Get
    End Property
    Public ReadOnly Property DevicePrimaryWiFiMacAddress As String
      Get
        Dim deviceInfoSvc As Network.Data.Rest.Services.V1.IP.RestDeviceInformationService = TryCast(Platform.Device.GetService(Of Network.Data.Services.IDeviceInformationService)(),
                                                                                                        Network.Data.Rest.Services.V1.IP.RestDeviceInformationService)
        If deviceInfoSvc Is Nothing Then
          Return Nothing
        Else
          If Not m_DeviceInformationInitialized Then
            RefreshDeviceInformation(discoverExtensions:=False)
            m_DeviceInformationInitialized = True
          End If
          Return deviceInfoSvc.PrimaryWiFiMacAddress
        End If
      End Get
    End Property
    ''' <summary>
    ''' The lazy refresh here never starts extension discovery. A caller that wants discovery to run
    ''' before this list is read must call RefreshDeviceInformation(True) itself.
    ''' </summary>
    Public ReadOnly Property DeviceExtensions As Generic.List(Of Network.Data.Services.DeviceExtensionInfo)
      Get
        Dim deviceInfoSvc As Network.Data.Rest.Services.V1.IP.RestDeviceInformationService = TryCast(Platform.Device.GetService(Of Network.Data.Services.IDeviceInformationService)(),
                                                                                                        Network.Data.Rest.Services.V1.IP.RestDeviceInformationService)
        If deviceInfoSvc Is Nothing Then
          Return Nothing
        Else
          If Not m_DeviceInformationInitialized Then
            RefreshDeviceInformation(discoverExtensions:=False)
            m_DeviceInformationInitialized = True
          End If
          Return deviceInfoSvc.DeviceExtensions
        End If
      End Get
    End Property
#End Region

    Public Sub New(platform As IPPlatform)
      _Platform = platform
    End Sub

    ''' <summary>
    ''' Reads the program descriptor from the device and pulls the compilation details out of it.
    ''' The whole step is skipped when the device has no file service. A missing file is ignored and
    ''' leaves the fields as they were, while any other read or parse error propagates to the
    ''' caller.
    ''' </summary>
    Public Sub RefreshCompilationInformation()
      If Me.Platform.Device.GetService(Of Network.Data.Services.IFileService)() IsNot Nothing Then
        Dim parameters As New Dictionary(Of Platforms.Common.DeviceTemplates.DeviceFileComponentFormatParameter, String)
        parameters.Add(Platforms.Common.DeviceTemplates.DeviceFileComponentFormatParameter.ProgramInstance, ProgramObjectInstanceId)
        ' The path pattern comes from the template's Program component, formatted with
        ' ProgramInstance set to ProgramObjectInstanceId.
        Dim path As String = Platforms.Common.DeviceTemplates.DeviceFileComponent.FormatParameters(DirectCast(Me.Platform.DeviceTemplate.GetComponent("Program"), Platforms.Common.DeviceTemplates.DeviceFileComponent).FilePath, parameters)
        Dim raw As Byte()
        Try
          raw = Me.Platform.Device.GetService(Of Network.Data.Services.IFileService)().ReadFile(path)
        Catch ex As IO.FileNotFoundException
          'Ignore this exception. This case happens when we read a file that does not exist
          Return
        End Try

        ' The bytes are copied into a stream for XmlDocument.Load. The Seek back to the start is
        ' needed because writing leaves the position at the end, and Load would then find no
        ' content.
        Using ms As New IO.MemoryStream()
          ms.Write(raw, 0, raw.Length)
          ms.Seek(0, IO.SeekOrigin.Begin)

          ' Load XML
          Dim doc As New System.Xml.XmlDocument()
          ' With no resolver, the document does not fetch external DTDs or entities named in the
          ' file read from the device.
          doc.XmlResolver = Nothing
          doc.Load(ms)

          ' Parse description
          Dim compilationNode As Xml.XmlNode = doc.SelectSingleNode("Program/Compilation")
          ' Expects the layout that IPProgram writes: a Program root holding a Compilation element
          ' with Date, User and ComputerName children.
          If compilationNode IsNot Nothing Then
            Dim str As String = [Shared].Xml.XmlTools.GetElementValue("Date", compilationNode)
            If Not String.IsNullOrEmpty(str) Then
              ' The date is written in round-trip "O" format by IPProgramInformation and parsed
              ' here with the invariant culture. A string that does not parse makes Date.Parse
              ' throw a FormatException out of this method.
              m_LastCompilationDate = Date.Parse(str, Globalization.CultureInfo.InvariantCulture)
            End If
            m_LastCompilationUser = [Shared].Xml.XmlTools.GetElementValue("User", compilationNode)
            m_LastCompilationComputerName = [Shared].Xml.XmlTools.GetElementValue("ComputerName", compilationNode)
          End If

        End Using
      End If
    End Sub
    ''' <summary>
    ''' Works only when the service is the REST implementation; otherwise nothing happens. With
    ''' discovery on, it starts discovery and waits 500 ms. It then polls every 500 ms, at most 10
    ''' times, while discovery is still running, so it blocks for up to 500 + 10 × 500 = 5500 ms.
    ''' The information refresh runs whether or not discovery finished.
    ''' </summary>
    Public Sub RefreshDeviceInformation(discoverExtensions As Boolean)
      Dim deviceInfoSvc As Network.Data.Rest.Services.V1.IP.RestDeviceInformationService = TryCast(Platform.Device.GetService(Of Network.Data.Services.IDeviceInformationService)(),
                                                                                                        Network.Data.Rest.Services.V1.IP.RestDeviceInformationService)
      If Not deviceInfoSvc Is Nothing Then
        If discoverExtensions Then
          deviceInfoSvc.DiscoverExtensions()
          Threading.Thread.Sleep(500)
          Dim loopCount As Integer = 10
          While loopCount > 0 AndAlso deviceInfoSvc.IsDiscoveringExtensions()
            Threading.Thread.Sleep(500)
            loopCount -= 1
          End While
        End If

        deviceInfoSvc.RefreshInformation()
      End If
    End Sub

    ''' <summary>
    ''' First looks the extension up among the BACnet IP IO modules by model type and number. If a
    ''' module is found, it returns the name of that module's model with the same number, or an
    ''' empty string. If no module is found, it falls back to the device template for the model type
    ''' and asks that template's information component for the name. It returns an empty string
    ''' whenever a lookup finds nothing.
    ''' </summary>
    Public Function GetDeviceExtensionName(info As Network.Data.Services.DeviceExtensionInfo) As String
      Dim moduleInfo As Configuration.IP.BacnetIPIOModuleInfo = Configuration.IP.BacnetIPIOModuleManager.GetModuleFromModelType(info.ModelType, info.ModelNumber)
      If moduleInfo IsNot Nothing Then
        ' If several models share the number, the first one in the module's list wins.
        Dim modelInfo As Configuration.IP.BacnetIPIOModuleModelInfo = moduleInfo.Models.FirstOrDefault(Function(model As Configuration.IP.BacnetIPIOModuleModelInfo)
                                                                                                         Return model.ModelNumber = info.ModelNumber
                                                                                                       End Function)
        If modelInfo IsNot Nothing Then
          Return modelInfo.ModelName
        Else
          Return String.Empty
        End If
      Else
        Dim devTemplate As Platforms.Common.DeviceTemplates.DeviceTemplate = IPDeviceTemplateManager.Instance.GetTemplateForModelType(info.ModelType)
        If devTemplate IsNot Nothing Then
          Dim devInfoCmp As Platforms.Common.DeviceTemplates.DeviceInformationComponent = DirectCast(devTemplate.GetComponent(GetType(Platforms.Common.DeviceTemplates.DeviceInformationComponent)), Platforms.Common.DeviceTemplates.DeviceInformationComponent)
          If devInfoCmp IsNot Nothing Then
            Return devInfoCmp.GetExtensionNameByType(info.ModelNumber)
          Else
            Return String.Empty
          End If
        Else
          Return String.Empty
        End If
      End If
    End Function
  End Class
End Namespace
