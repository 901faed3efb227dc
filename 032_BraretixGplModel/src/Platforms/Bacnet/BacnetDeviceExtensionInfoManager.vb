Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Gpl.Model.Platforms.Common
Imports Braretix.Network.Data.Bacnet.Services
Imports Braretix.Shared.Tools
Imports System.IO
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet.BcpProtocol.FieldBus

Namespace Platforms.Bacnet
    ''' <summary>
    ''' Lists the extension modules attached to the device. It uses the per-type private service 22
    ''' when the device answers it, and the legacy service 20 otherwise.
    ''' </summary>
    Public Class BacnetDeviceExtensionInfoManager
        Inherits DeviceExtensionInfoManager

#Region " Constructors "

        ''' <summary>
        ''' Constructor
        ''' </summary>
        ''' <param name="platform"></param>
        Public Sub New(platform As BacnetPlatform)
            MyBase.New(platform)
        End Sub

#End Region ' Constructors

#Region " Methods "

        ''' <summary>
        ''' Gets the extensions data from the device.
        ''' </summary>
        ''' <returns></returns>
        Public Overrides Function GetAllDeviceExtensionInfo() As List(Of DeviceExtensionInfo)

            ' Results follow the order of the type queries below, and a type with no modules adds
            ' nothing. Each call probes the device once before reading.
            Dim allDeviceExtension As List(Of DeviceExtensionInfo) = New List(Of DeviceExtensionInfo)

            ' Get device extension information
            ' NOTE: for old firmware, revision for extension will not provided.
            If SupportsDeviceDataByTypeService() Then
                ' R850 and up
                Dim remoteIOExtensions As List(Of DeviceExtensionInfo) = InternalGetDeviceExtensionsInfo(DeviceExtensionType.RemoteIO)
                If remoteIOExtensions IsNot Nothing Then
                    allDeviceExtension.AddRange(remoteIOExtensions)
                End If

                Dim comSensorExtensions As List(Of DeviceExtensionInfo) = InternalGetDeviceExtensionsInfo(DeviceExtensionType.ComSensor)
                If comSensorExtensions IsNot Nothing Then
                    allDeviceExtension.AddRange(comSensorExtensions)
                End If

                Dim multiSensorExtension As List(Of DeviceExtensionInfo) = InternalGetDeviceExtensionsInfo(DeviceExtensionType.MultiSensor)
                If multiSensorExtension IsNot Nothing Then
                    allDeviceExtension.AddRange(multiSensorExtension)
                End If

                Dim lightAndSunblind As List(Of DeviceExtensionInfo) = InternalGetDeviceExtensionsInfo(DeviceExtensionType.LightAndSunblind)
                If lightAndSunblind IsNot Nothing Then
                    allDeviceExtension.AddRange(lightAndSunblind)
                End If

                Dim displayX50 As List(Of DeviceExtensionInfo) = InternalGetDeviceExtensionsInfo(DeviceExtensionType.DisplayX50)
                If displayX50 IsNot Nothing Then
                    allDeviceExtension.AddRange(displayX50)
                End If

                Dim genericExtension As List(Of DeviceExtensionInfo) = InternalGetDeviceExtensionsInfo(DeviceExtensionType.GenericExtension)

                If genericExtension IsNot Nothing Then
                    allDeviceExtension.AddRange(genericExtension)
                End If
            Else
                ' Old firmware (<R850). 
                Dim moduleInfoList As List(Of DeviceExtensionInfo) = InternalGetDeviceExtensionsInfo(CType(-1, DeviceExtensionType))

                If moduleInfoList IsNot Nothing Then
                    allDeviceExtension.AddRange(moduleInfoList)
                End If
            End If

            Return allDeviceExtension
        End Function

        ''' <summary>
        ''' Gets the extensions by type from the device.
        ''' </summary>
        ''' <param name="extensionType">Then extension type to retrieve</param>
        ''' <returns>List of information related to extensions of a specific type</returns>
        Public Overrides Function GetDeviceExtensionInfo(extensionType As DeviceExtensionType) As List(Of DeviceExtensionInfo)
            Return InternalGetDeviceExtensionsInfo(extensionType)
        End Function

        ''' <summary>
        ''' Deserializes the devicesextension into DeviceExtensionInfo objects
        ''' </summary>
        ''' <param name="extensionType">The extension type to read</param>
        ''' <returns>A list of DeviceExtensionInfo related to the extensiontype queries</returns>
        Private Function InternalGetDeviceExtensionsInfo(extensionType As DeviceExtensionType) As List(Of DeviceExtensionInfo)

            Dim deviceExtensionData = GetDeviceExtensionData(extensionType)

            ' Nothing means the device reported no modules of this type, and callers skip it.
            If deviceExtensionData Is Nothing Then Return Nothing

            ' One record is ExtensionsInfoByteSize bytes. Offsets: 0 availability, 1-12 hardware
            ' id, 13-20 model type, 21 major, 22 minor, 23-24 build, 25-26 revision, 27 device
            ' type.
            Dim deviceExtensionsData As Byte() = New Byte(ExtensionsInfoByteSize - 1) {}
            Dim noOfExtensions As Integer

            Dim previousExtensionModelType As String = String.Empty

            Dim allDeviceExtension As List(Of DeviceExtensionInfo) = New List(Of DeviceExtensionInfo)
            ' Parse the data from the buffer
            Using stream As MemoryStream = New MemoryStream(deviceExtensionData.ToArray())
                ' Each pass reads one record. The typed path only appends responses of exactly one
                ' record length.
                While (stream.Read(deviceExtensionsData, 0, deviceExtensionsData.Length) > 0)
                    Dim device As DeviceExtensionInfo = New DeviceExtensionInfo()
                    device.IsDeviceAvailable = Convert.ToBoolean(deviceExtensionsData(0))

                    ' The hardware id and model type bytes are reversed before conversion to text.
                    Dim hardwareIdentifierData As Byte() = ArrayTools.GetRange(deviceExtensionsData, 1, 12)
                    Array.Reverse(hardwareIdentifierData)
                    device.HardwareIdentifier = ArrayTools.ConvertByteArrayToString(hardwareIdentifierData, String.Empty, 16)

                    Dim modelTypeData As Byte() = ArrayTools.GetRange(deviceExtensionsData, 13, 8)
                    Array.Reverse(modelTypeData)
                    device.ModelType = ArrayTools.ConvertByteArrayToString(modelTypeData, String.Empty, 16)

                    ' Zero padding widens each one- or two-byte field to the 4 bytes ToInt32
                    ' reads.
                    device.MajorNumber = BinaryConverter.ToInt32(New Byte() {deviceExtensionsData(21), 0, 0, 0})
                    device.MinorNumber = BinaryConverter.ToInt32(New Byte() {deviceExtensionsData(22), 0, 0, 0})
                    device.BuildNumber = BinaryConverter.ToInt32(New Byte() {deviceExtensionsData(23), deviceExtensionsData(24), 0, 0})
                    device.RevisionNumber = BinaryConverter.ToInt32(New Byte() {deviceExtensionsData(25), deviceExtensionsData(26), 0, 0})

                    device.DeviceType = BinaryConverter.ToInt32(New Byte() {deviceExtensionsData(27), 0, 0, 0})

                    Dim deviceTemplate As DeviceTemplate = Nothing

                    ' Name stays unset when the model type has no template or the template lacks
                    ' the information component.
                    deviceTemplate = BacnetDeviceTemplateManager.Instance.GetTemplateForModelType(device.ModelType)

                    If deviceTemplate IsNot Nothing Then
                        Dim component As DeviceInformationComponent = CType(deviceTemplate.GetComponent(GetType(DeviceInformationComponent)), DeviceInformationComponent)
                        If component IsNot Nothing Then
                            device.Name = component.GetExtensionNameByType(device.DeviceType)
                        End If
                    End If

                    ' This only applies to firmware below R800
                    If LegacyService Then
                        ' In legacy mode the index restarts at 1 whenever a non-empty model type
                        ' differs from the previous one, and records with the empty model type
                        ' continue the current count. Example: model types A, A, B give indexes 1,
                        ' 2, 1. Otherwise indexes run 1, 2, 3 across the whole list.
                        If device.ModelType <> EmptyModelType Then
                            If device.ModelType <> previousExtensionModelType Then

                                previousExtensionModelType = device.ModelType
                                noOfExtensions = 0

                            End If
                        End If
                    End If

                    ' Increment for the next iteration
                    noOfExtensions = noOfExtensions + 1

                    ' Setting the index 
                    device.Index = noOfExtensions
                    allDeviceExtension.Add(device)
                End While
                stream.Close()
            End Using

            Return allDeviceExtension
        End Function

        ''' <summary>
        ''' Gets the device extension data according to its module/device type. 
        ''' If reqested data is for firmware &lt; R850, retreive legacy data using FF (BACNET PRIVATE SERVICE 20).
        ''' If requested data for firmware &gt;= R850, retreive module information of a specific module type using FF (BACNET PRIVATE SERVICE 22).
        ''' </summary>
        ''' <param name="extensionType"></param>
        ''' <returns></returns>
        Private Function GetDeviceExtensionData(extensionType As DeviceExtensionType) As List(Of Byte)
            ' Holds the raw records end to end; InternalGetDeviceExtensionsInfo splits them later.
            Dim deviceData As List(Of Byte) = New List(Of Byte)()

            Dim getDevicesData As Byte()
            Dim bacnetService As IBacnetService = Me.Platform.Device.GetService(Of IBacnetService)()

            ' Special case for R800 to maintain R800 backward compatibility
            If extensionType = CType(-1, DeviceExtensionType) Then
                ' -1 selects legacy service 20 with an empty payload, one request for all modules.
                ' LegacyService is set here, before the records are parsed, and this class only
                ' ever sets it to True.
                LegacyService = True
                getDevicesData = bacnetService.SendPrivateData(20, New Byte() {})
                deviceData.AddRange(getDevicesData)
            Else
                ' Retreiving the modules of specific extension
                Dim numberOfDevices As Integer = GetNumberOfSupportedDeviceExtension(extensionType)
                ' With no supported modules of this type, Nothing tells callers to skip it.
                If numberOfDevices = 0 Then Return Nothing
                ' For every device module of same type
                For iii As Integer = 0 To numberOfDevices - 1
                    ' A module answering with the services error SNV_INVALID_FUNC is skipped and
                    ' the loop goes on; any other exception propagates.
                    Try
                        ' The payload is the type and the zero-based module index, one byte each,
                        ' so both must fit in 0-255.
                        getDevicesData = bacnetService.SendPrivateData(22, New Byte() {CByte(extensionType), CByte(iii)})
                        ' Responses of any other length are dropped, which keeps the buffer a
                        ' whole number of records.
                        If getDevicesData.Length = ExtensionsInfoByteSize Then
                            deviceData.AddRange(getDevicesData)
                        End If
                    Catch ex As FieldBusTransactionException When ex.ErrorClass = ErrorClass.Services And
                            ex.ErrorCode = ErrorCode.ServiceRequestDenied
                    End Try
                Next
            End If
            Return deviceData
        End Function

        ''' <summary>
        ''' Check if the device supports the get module information by type service (F 22).
        ''' </summary>
        ''' <returns></returns>
        Private Function SupportsDeviceDataByTypeService() As Boolean
            ' Read device information
            Dim service As IBacnetService = Me.Platform.Device.GetService(Of IBacnetService)()

            ' Probes with type 0 and index 0. Any exception or a reply of the wrong length means
            ' the device is treated as legacy.
            Try
                ' Send sample private data to device. 
                Dim deviceByTypeData As Byte() = service.SendPrivateData(22, New Byte(1) {})
                ' If length is proper, device supports the service.
                If deviceByTypeData.Length = ExtensionsInfoByteSize Then
                    Return True
                End If
            Catch ex As Exception

            End Try
            Return False
        End Function

#End Region ' Methods


    End Class
End Namespace
