' Moves scheduler data between the model and a BACnet device through one device file, chosen by
' SchedulerDimension.FileId, and builds BACnet model objects by reflection. The constructor
' registers the new manager as the shared Instance, which BacnetSchedule uses to reach the device
' and the layout. Writes go through a segmentation helper and are followed by a private-data
' message, with a wait for the device after each step. Reads return Nothing when there is no
' device or the read fails, and the visible-byte helpers turn that into a hidden marker. Online
' checks use the state reported by the device's BACnet service.
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Bacnet.Services
Imports Braretix.Scheduler.PlatForms.Bacnet
Imports Braretix.Scheduler.Tool
Imports Braretix.Scheduler.UI.Enums

Namespace Model.Data.Bacnet
    Public Class BacnetDataManager
        Inherits DataManager
        ''' <summary>
        ''' Sent as the first argument of SendPrivateData after every file write.
        ''' </summary>
        Const FileIndex As Long = 1
        ''' <summary>
        ''' Narrows the base SchedulerDimension to the BACnet layout; the CType throws
        ''' InvalidCastException if the base holds a different type.
        ''' </summary>
        Public Shadows Property SchedulerDimension() As BacnetSchedulerDimension
            Get
                Return CType(MyBase.SchedulerDimension, BacnetSchedulerDimension)
            End Get
            Set(ByVal value As BacnetSchedulerDimension)
                MyBase.SchedulerDimension = value
            End Set
        End Property

        Public Shadows Property Device As IDevice
            Get
                Return MyBase.Device
            End Get
            Set(value As IDevice)
                MyBase.Device = value
            End Set
        End Property

        Public Sub New(ByVal device As IDevice, ByVal dateFormat As String)
            MyBase.New(device, dateFormat)
            ' Makes this manager the one reached through DataManager.Instance; a manager
            ' constructed later replaces it.
            Instance = Me
        End Sub

        Friend Overrides Function GetObjectInstance(Of T)(ByVal ParamArray args() As Object) As T
            Return GetInstance(Of T)(args)
        End Function

        ''' <summary>
        ''' Scans T's own attributes for a TypeAttribute and creates its BacnetType, with args
        ''' chosen as constructor arguments. The first attribute that constructs without error wins.
        ''' A failure is logged and the next attribute is tried. If no attribute works, the default
        ''' of T is returned.
        ''' </summary>
        Friend Overloads Shared Function GetInstance(Of T)(ByVal args() As Object) As T
            Dim objAttributes() As Object = GetType(T).GetCustomAttributes(False)
            For Each objAttribute In objAttributes
                If TypeOf objAttribute Is Enums.TypeAttribute Then
                    Dim attribute As Enums.TypeAttribute = CType(objAttribute, Enums.TypeAttribute)
                    Try
                        Return CType(Activator.CreateInstance(attribute.BacnetType, args), T)
                    Catch ex As Exception
                        Logger.Error("", ex)
                    End Try
                End If
            Next
            Return Nothing
        End Function

        Public Overrides Function GetAtributeNumericValueName() As String
            Return "bacnetNumeric"
        End Function

        ''' <summary>
        ''' Reads the one byte after a schedule's name on the device, which holds its object type or
        ''' the hidden marker. A failed read gives the hidden marker, as an offline device does.
        ''' </summary>
        Public Function GetScheduleVisibleByte(ByVal index As Integer) As Byte
            Dim buffer() As Byte = ReadBinaryArrayFromDevice(SchedulerDimension.GetScheduleVisibleByteOffset(index), 1)
            If buffer Is Nothing Then Return BacnetSchedule.BacnetObjectTypeHidden
            Return buffer(0)
        End Function

        ''' <summary>
        ''' Calendar counterpart of GetScheduleVisibleByte; a failed read gives &amp;HFF, the same
        ''' value as BacnetObjectTypeHidden.
        ''' </summary>
        Public Function GetCalendarVisibleByte(ByVal index As Integer) As Byte
            Dim buffer() As Byte = ReadBinaryArrayFromDevice(SchedulerDimension.GetCalendarVisibleByteOffset(index), 1)
            If buffer Is Nothing Then Return &HFF
            Return buffer(0)
        End Function

        ''' <summary>
        ''' Writes value at offset in the device file in segments, waits for the device, then sends
        ''' a private-data message with FileIndex and an empty payload, and waits again. With no
        ''' device it returns without writing.
        ''' </summary>
        Public Overrides Sub WriteBinaryArrayToDevice(ByVal value() As Byte, ByVal offset As Integer)
            If (Device Is Nothing) Then Return
            Dim service As IBacnetService = Device.GetService(Of IBacnetService)()
            Dim deviceFile As DeviceFile = service.GetObject(Of DeviceFile)(SchedulerDimension.FileId)
            Dim fileSegmentationHelper As BacnetDeviceFileWriteSegmentationHelper = New BacnetDeviceFileWriteSegmentationHelper(Device)
            fileSegmentationHelper.WriteFile(deviceFile, offset, True, value)
            ' The private-data message goes out only after this wait returns, so it follows the
            ' processed file write.
            BacnetAsyncConfigurationManager.WaitForConfigurationToBeProcessed(Device)
            service.SendPrivateData(FileIndex, New Byte() {})
            BacnetAsyncConfigurationManager.WaitForConfigurationToBeProcessed(Device)
        End Sub

        ''' <summary>
        ''' Returns length bytes from offset in the device file. An exception is logged with the
        ''' device name and turned into Nothing, so callers must treat Nothing as a failed read.
        ''' </summary>
        Public Overrides Function ReadBinaryArrayFromDevice(ByVal offset As Integer, ByVal length As Integer) As Byte()
            If (Device Is Nothing) Then Return Nothing
            Dim deviceFile As DeviceFile = Device.GetService(Of IBacnetService)().GetObject(Of DeviceFile)(SchedulerDimension.FileId)
            Try
                Return deviceFile.ReadFile(offset, length, True)
            Catch ex As Exception
                Logger.Error(String.Format("An error was occurred while receiving data from the device '{0}'", Device.Name), ex)
            End Try
            Return Nothing
        End Function

        ''' <summary>
        ''' Counts Online and Initializing as online and every other state as offline. A device with
        ''' no BACnet service is offline. With fresh set, the state is refreshed before it is read.
        ''' </summary>
        Private Function IsDeviceConfigOnline(ByVal device As IDevice, ByVal fresh As Boolean) As Boolean
            Dim onLine As Boolean = False

            ' Verify if service started.
            Dim service As IBacnetService = device.GetService(Of IBacnetService)()
            If service Is Nothing Then Return False

            Dim state As String = String.Empty

            If fresh Then
                service.RefreshState()
            End If


            Select Case service.State
                Case DeviceStatus.Online, DeviceStatus.Initializing
                    onLine = True
                Case Else

            End Select

            Return onLine
        End Function

        ''' <summary>
        ''' A manager with no device is never online.
        ''' </summary>
        Public Overrides Function IsDeviceOnline(ByVal fresh As Boolean) As Boolean
            ' Precondition.
            If Device Is Nothing Then
                Return False
            End If

            Return IsDeviceConfigOnline(Device, fresh)

        End Function

    End Class
End Namespace
