Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Gpl.Model.Platforms.IP2.DeviceTemplates
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Services
Imports Braretix.Network.Data.Rest
Imports Braretix.Network.Data.Rest.Services.V2.IP

Namespace Platforms.IP2
    ''' <summary>
    ''' Interacts with the compilation information of an IP2 platform.
    ''' </summary>
    Public Class IP2DeviceInformationHelper

        ''' <summary>
        ''' Instance id given to the IP2Program that RefreshCompilationInformation builds, so the
        ''' compilation details always come from this one program instance.
        ''' </summary>
        Private Const ProgramObjectInstanceId As Integer = 1

        ''' <summary>
        ''' Stores the last compilation date of the program.
        ''' </summary>
        Private m_LastCompilationDate As Date

        ''' <summary>
        ''' Stores the name of the last user that made a compilation of the program.
        ''' </summary>
        Private m_LastCompilationUser As String

        ''' <summary>
        ''' Stores the name of the computer that made the last compilation of the program.
        ''' </summary>
        Private m_LastCompilationComputerName As String

        ''' <summary>
        ''' Stores a value that determines if compilation information has been initialized.
        ''' </summary>
        Private m_CompilationInformationInitialized As Boolean

        ''' <summary>
        ''' Stores a value that determines if device information has been initialized.
        ''' </summary>
        Private m_DeviceInformationInitialized As Boolean

        ''' <summary>
        ''' Gets the platform that this program info is attached to.
        ''' </summary>
        Public ReadOnly Property Platform As IP2Platform

        ''' <summary>
        ''' Gets the last compilation date of the program on the device.
        ''' </summary>
        Public ReadOnly Property LastCompilationDate As Date
            Get
                ' All three compilation properties share this flag, so reading any one of them
                ' fills all three. The flag is set only after the refresh returns, so a failed
                ' refresh is retried on the next read. After that, the values change only when
                ' RefreshCompilationInformation is called again.
                If Not m_CompilationInformationInitialized Then
                    RefreshCompilationInformation()

                    m_CompilationInformationInitialized = True
                End If

                Return m_LastCompilationDate
            End Get
        End Property

        ''' <summary>
        ''' Gets the name of the last user that made a compilation of the program found in the device.
        ''' </summary>
        Public ReadOnly Property LastCompilationUser As String
            Get
                If Not m_CompilationInformationInitialized Then
                    RefreshCompilationInformation()

                    m_CompilationInformationInitialized = True
                End If

                Return m_LastCompilationUser
            End Get
        End Property

        ''' <summary>
        ''' Gets the name of the computer that made the last compilation of the program found in the device.
        ''' </summary>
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
        ''' Gets the name of the device configured on the device.
        ''' </summary>
        Public ReadOnly Property DeviceName As String
            Get
                ' The flag is set even when RefreshDeviceInformation finds no
                ' RestDeviceInformationService and does nothing, so later reads do not retry the
                ' refresh.
                If Not m_DeviceInformationInitialized Then
                    RefreshDeviceInformation()

                    m_DeviceInformationInitialized = True
                End If

                ' Name, model and host id come through the IDeviceInformationService interface. OS
                ' version, device instance, framework version, interfaces, extensions and packages
                ' come from RestDeviceInformationService.
                Return Platform.Device.GetService(Of IDeviceInformationService)().DeviceName
            End Get
        End Property

        ''' <summary>
        ''' Gets the name of the model of the device.
        ''' </summary>
        Public ReadOnly Property DeviceModelName As String
            Get
                If Not m_DeviceInformationInitialized Then
                    RefreshDeviceInformation()

                    m_DeviceInformationInitialized = True
                End If

                Return Platform.Device.GetService(Of IDeviceInformationService)().ModelName
            End Get
        End Property

        ''' <summary>
        ''' Gets the host ID of the device.
        ''' </summary>
        Public ReadOnly Property HostId As String
            Get
                If Not m_DeviceInformationInitialized Then
                    RefreshDeviceInformation()

                    m_DeviceInformationInitialized = True
                End If

                Return Platform.Device.GetService(Of IDeviceInformationService)().HostId
            End Get
        End Property

        ''' <summary>
        ''' Gets the OS version of the device.
        ''' </summary>
        Public ReadOnly Property OsVersion As String
            Get
                If Not m_DeviceInformationInitialized Then
                    RefreshDeviceInformation()

                    m_DeviceInformationInitialized = True
                End If

                Return Platform.Device.GetService(Of RestDeviceInformationService)()?.OsVersion
            End Get
        End Property

        ''' <summary>
        ''' Gets the device instance of the device.
        ''' </summary>
        Public ReadOnly Property DeviceInstance As Integer
            Get
                If Not m_DeviceInformationInitialized Then
                    RefreshDeviceInformation()

                    m_DeviceInformationInitialized = True
                End If

                Return (Platform.Device.GetService(Of RestDeviceInformationService)()?.DeviceInstance).GetValueOrDefault()
            End Get
        End Property

        ''' <summary>
        ''' Gets the framework version of the device.
        ''' </summary>
        Public ReadOnly Property FrameworkVersion As String
            Get
                If Not m_DeviceInformationInitialized Then
                    RefreshDeviceInformation()

                    m_DeviceInformationInitialized = True
                End If

                Return Platform.Device.GetService(Of RestDeviceInformationService)()?.FrameworkVersion
            End Get
        End Property

        ''' <summary>
        ''' Gets the list of network interfaces of the device.
        ''' </summary>
        Public ReadOnly Property NetworkInterfaces As List(Of NetworkInterfaceInfo)
            Get
                ' The service is checked before the refresh, so a device without the REST service
                ' returns Nothing and leaves the flag unset.
                Dim informationService = Platform.Device.GetService(Of RestDeviceInformationService)()
                If informationService Is Nothing Then
                    Return Nothing
                End If

                If Not m_DeviceInformationInitialized Then
                    RefreshDeviceInformation()

                    m_DeviceInformationInitialized = True
                End If

                Return informationService.NetworkInterfaces
            End Get
        End Property

        ''' <summary>
        ''' Gets the list of device extensions of the device.
        ''' </summary>
        Public ReadOnly Property DeviceExtensions As List(Of ModuleExtensionInfo)
            Get
                Dim informationService = Platform.Device.GetService(Of RestDeviceInformationService)()
                If informationService Is Nothing Then
                    Return Nothing
                End If

                If Not m_DeviceInformationInitialized Then
                    RefreshDeviceInformation()

                    m_DeviceInformationInitialized = True
                End If

                Return informationService.DeviceExtensions
            End Get
        End Property

        ''' <summary>
        ''' Gets the list of packages installed on the device.
        ''' </summary>
        Public ReadOnly Property InstalledPackages As List(Of PackageInfo)
            Get
                ' This never triggers a refresh. It returns whatever the service currently holds,
                ' or Nothing when the device has no REST service.
                Return Platform.Device.GetService(Of RestDeviceInformationService)()?.InstalledPackages
            End Get
        End Property

        ''' <summary>
        ''' Creates a new <see cref="IP2DeviceInformationHelper"/> instance.
        ''' </summary>
        ''' <param name="platform">The platform to create the <see cref="IP2Program"/> instance with.</param>
        Public Sub New(platform As IP2Platform)
            ' The backing field of the auto property is assigned only here, so the helper stays
            ' bound to one platform.
            _Platform = platform
        End Sub

        ''' <summary>
        ''' Refreshes the compilation information of the program.
        ''' </summary>
        Public Sub RefreshCompilationInformation()
            ' The program is built without a project or compilation output because it is used only
            ' to read. The read throws InvalidOperationException for an offline device. Any
            ' exception propagates and leaves the previous values in place.
            Dim program = New IP2Program(ProgramObjectInstanceId, Platform)
            Dim compilationInfo = program.GetCompilationInformation()

            ' Holds the default Date value when the device response has no usable upload date.
            m_LastCompilationDate = compilationInfo.UploadDate
            m_LastCompilationUser = compilationInfo.UserName
            m_LastCompilationComputerName = compilationInfo.ComputerName
        End Sub

        ''' <summary>
        ''' Refreshes the device information.
        ''' </summary>
        Public Sub RefreshDeviceInformation()
            Dim informationService = Platform.Device.GetService(Of RestDeviceInformationService)()
            If informationService Is Nothing Then
                Return
            End If

            ' Requirements are reset before the service rereads the device. If RefreshInformation
            ' throws, they stay reset.
            Platform.DeviceRequirementManager.ResetRequirements()
            informationService.RefreshInformation()
        End Sub

        ''' <summary>
        ''' Starts the Device Extensions discovery procedure.
        ''' </summary>
        Public Sub StartDeviceExtensionsDiscovery()
            Dim informationService = Platform.Device.GetService(Of RestDeviceInformationService)()
            ' Returns silently while a discovery is already running, so a second discovery is
            ' never started on top of it.
            If informationService Is Nothing OrElse informationService.IsDiscoveringExtensions() Then
                Return
            End If

            informationService.DiscoverExtensions()
        End Sub

        ''' <summary>
        ''' Gets a boolean value that determines if Device Extensions are being discovered.
        ''' </summary>
        Public Function IsDiscoveringDeviceExtensions() As Boolean

            Dim informationService = Platform.Device.GetService(Of RestDeviceInformationService)()
            If informationService Is Nothing Then
                ' A device without the REST service is reported as not discovering.
                Return False
            End If

            Return informationService.IsDiscoveringExtensions()
        End Function

        ''' <summary>
        ''' Refreshes the device extensions information of the device.
        ''' </summary>
        Public Sub RefreshDeviceExtensions()
            Dim informationService = Platform.Device.GetService(Of RestDeviceInformationService)()
            If informationService Is Nothing Then
                Return
            End If

            informationService.RefreshExtensionInformation()
        End Sub

        ''' <summary>
        ''' Gets the name of the Device Extension object specified by <paramref name="info"/>.
        ''' </summary>
        ''' <param name="info">The <see cref="DeviceExtensionInfo"/> to get the name of.</param>
        ''' <returns>The name or <see cref="String.Empty"/> if no name was found.</returns>
        Public Function GetDeviceExtensionName(info As DeviceExtensionInfo) As String
            ' IP/IO modules are checked first. When a module matches, the template lookup is
            ' skipped, and an unknown model number yields String.Empty.
            Dim ipioModuleInfo = BacnetIPIOModuleManager.GetModuleFromModelType(info.ModelType, info.ModelNumber)
            If ipioModuleInfo IsNot Nothing Then
                Dim ipioModuleModel = ipioModuleInfo.Models.FirstOrDefault(Function(model) model.ModelNumber = info.ModelNumber)

                Return If(ipioModuleModel IsNot Nothing, ipioModuleModel.ModelName, String.Empty)
            End If

            ' The template lookup uses only the model type; the model number is used to pick the
            ' extension name from the component.
            Dim template = IP2DeviceTemplateManager.Instance.GetTemplateForModelType(info.ModelType)
            If template IsNot Nothing Then
                Dim componentInformation = CType(template.GetComponent(GetType(DeviceInformationComponent)), DeviceInformationComponent)
                If componentInformation IsNot Nothing Then
                    Return componentInformation.GetExtensionNameByType(info.ModelNumber)
                End If
            End If

            ' Reached when no template exists for the model type or the template has no
            ' DeviceInformationComponent.
            Return String.Empty
        End Function

    End Class
End Namespace
