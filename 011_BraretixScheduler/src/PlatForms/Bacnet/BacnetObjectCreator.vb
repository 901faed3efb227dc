' Connects the generic scheduler object creator to BACnet devices. It builds BACnet schedule and
' calendar models and picks a device template from the device's model id. It moves the scheduler's
' binary image to and from the device file whose id SchedulerDimension supplies. Writes go through
' a segmented file write and then a private-data request, each followed by a wait for asynchronous
' configuration processing. Schedules are also stored as UTF-8 XML files through the device's
' database file service.
Option Strict Off
Option Explicit On

Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.Platforms.Bacnet
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Bacnet.Services
Imports Braretix.Network.Data.Services
Imports Braretix.Scheduler.Model.Data.Bacnet
Imports Braretix.Scheduler.UI


Namespace PlatForms.Bacnet

    Public Class BacnetObjectCreator
        Inherits ObjectCreator

        ''' <summary>
        ''' The device whose schedules and calendars are handled.
        ''' </summary>
        Public Shadows Property Device As IDevice
            Get
                ' Shadows the base property only to make the setter Protected; the value itself
                ' lives in the base class.
                Return MyBase.Device
            End Get
            Protected Set(value As IDevice)
                MyBase.Device = value
            End Set
        End Property

        ''' <summary>
        ''' This variable is used to create binary array, or to load Schedule and CalendarAttribute object
        ''' </summary>
        Public Shadows Property SchedulerDimension As BacnetSchedulerDimension
            Get
                ' The base stores the dimension under its general type, so this cast throws if a
                ' different dimension type was assigned through the base class.
                Return CType(MyBase.SchedulerDimension, BacnetSchedulerDimension)
            End Get
            Set(value As BacnetSchedulerDimension)
                MyBase.SchedulerDimension = value
            End Set
        End Property

        Public Overrides Sub AddCalendar(index As Integer)
            ' The index is used both as the collection key and as the new model's own index.
            Calendars.Add(index, New BacnetCalendar(index))
        End Sub

        Public Overrides Sub AddSchedule(index As Integer)
            Schedules.Add(index, New BacnetSchedule(index))
        End Sub

        Protected Overrides Function GetDeviceTemplate() As DeviceTemplate
            ' The live information service takes precedence over the database record; if neither
            ' service exists, the template is looked up with an empty model id.
            Dim service = Device.GetService(Of IDeviceInformationService)()
            Dim databaseInfo = Device.GetService(Of IDatabaseDeviceInformationService)
            Dim modelid As String = String.Empty
            If service IsNot Nothing Then
                modelid = service.ModelId
            ElseIf databaseInfo IsNot Nothing Then
                modelid = databaseInfo.ModelId
            End If
            Return BacnetDeviceTemplateManager.Instance.GetTemplateForModelType(modelid)
        End Function

        ''' <inheritdoc/>
        Friend Overrides Function GetObjectInstance(Of T)(ParamArray args As Object()) As T
            ' Instance creation for this platform is delegated to BacnetDataManager with the same
            ' argument list.
            Return BacnetDataManager.GetInstance(Of T)(args)
        End Function

        Public Overrides Function GetOccupancyList() As EnumEditorList
            Return BacnetPlatForm.GetOccupancy()
        End Function

        Public Sub New(value As IDevice)
            MyBase.New(value)
        End Sub

        ''' <inheritdoc/>
        Public Overrides Function GetAtributeNumericValueName() As String
            Return "bacnetNumeric"
        End Function

        Public Overrides Function IsDeviceOnline(refresh As Boolean) As Boolean
            ' Without a device the answer is False. With refresh set, the state is refreshed
            ' before it is read; otherwise the last known state is used. OnlineInError still
            ' counts as online.
            If Device Is Nothing Then
                Return False
            End If

            Dim result As Boolean = False
            Dim service = Device.GetService(Of IBacnetService)()


            If refresh Then
                service.RefreshState()
            End If

            Select Case service.State
                Case DeviceStatus.Online, DeviceStatus.OnlineInError
                    result = True

            End Select
            Return result
        End Function

        ''' <inheritdoc/>
        Public Overrides Sub WriteBinaryArrayToDevice(value As Byte(), offset As Integer)
            ' Without a device nothing is written and no error is raised.
            If Device Is Nothing Then
                Exit Sub
            End If

            Dim BacnetService = Device.GetService(Of IBacnetService)()
            Dim file As DeviceFile = BacnetService.GetObject(Of DeviceFile)(SchedulerDimension.FileId)
            Dim fileHelper As BacnetDeviceFileWriteSegmentationHelper = New BacnetDeviceFileWriteSegmentationHelper(Device)
            fileHelper.WriteFile(file, offset, True, value)

            ' The first wait lets the device finish processing the file write before the
            ' private-data request is sent. The method then waits again, so it returns only after
            ' both waits have ended.
            BacnetAsyncConfigurationManager.WaitForConfigurationToBeProcessed(Device)

            BacnetService.SendPrivateData(1, New Byte() {})

            BacnetAsyncConfigurationManager.WaitForConfigurationToBeProcessed(Device)

        End Sub

        ''' <inheritdoc/>
        Public Overrides Function ReadBinaryArrayFromDevice(offset As Integer, length As Integer) As Byte()
            ' Returns Nothing both when there is no device and when the read throws.
            ' GetScheduleVisibleByte and GetCalendarVisibleByte treat Nothing as a failed read.
            If Device Is Nothing Then
                Return Nothing

            End If
            Dim file As DeviceFile = Device.GetService(Of IBacnetService)().GetObject(Of DeviceFile)(SchedulerDimension.FileId)


            Try

                Return file.ReadFile(offset, length, True)
            Catch e As Exception
                ' The exception is logged with the device name and not rethrown.
                Logger.Error(String.Format("An error was occurred while receiving data from the device '{0}'", Device.Name), e)
            End Try
            Return Nothing
        End Function

        Public Function GetScheduleVisibleByte(index As Integer) As Byte
            ' A failed read yields Nothing, and then the hidden marker is returned, as for an
            ' offline device.
            Dim data As Byte() = ReadBinaryArrayFromDevice(SchedulerDimension.GetScheduleVisibleByteOffset(index), 1)
            If data Is Nothing Then Return BacnetSchedule.BacnetObjectTypeHidden
            Return data(0)
        End Function

        Public Function GetCalendarVisibleByte(index As Integer) As Byte
            ' Reads the single byte at this calendar's offset. A failed read yields 255 rather
            ' than the schedule's hidden marker.
            Dim data As Byte() = ReadBinaryArrayFromDevice(SchedulerDimension.GetCalendarVisibleByteOffset(index), 1)
            If data Is Nothing Then Return &HFF
            Return data(0)
        End Function

        ''' <inheritdoc/>
        Public Overrides Sub ReadSchedulesFromDatabase()

            ' Slots without a database file are skipped, so existing models for them are left as
            ' they are. DatabaseLoaded is set even when no file was found.
            For i As Integer = 0 To SchedulerDimension.MaxNumberOfSchedules - 1
                If Device.GetService(Of IDatabaseFileService)().FileExists(Device, Me.GetScheduleDatabaseName(i)) Then
                    If Not Schedules.ContainsKey(i) Then
                        AddSchedule(i)
                    End If
                    ReadScheduleFromDatabase(Schedules(i))
                End If
            Next

            Schedules.DatabaseLoaded = True
        End Sub

        ''' <inheritdoc/>
        Public Overrides Sub ReadScheduleFromDatabase(value As Braretix.Scheduler.Model.Data.Schedule)
            ' A missing schedule or missing file returns early and leaves the schedule's
            ' DatabaseLoaded flag unchanged.
            If value Is Nothing Then Return
            Dim service = Device.GetService(Of IDatabaseFileService)()
            If Not service.FileExists(Device, Me.GetScheduleDatabaseName(value.Index)) Then Return

            value.LoadXml(ReadXmlFromDatabase(Me.GetScheduleDatabaseName(value.Index)), False, False)
            value.DatabaseLoaded = True
        End Sub

        Public Overrides Sub WriteXmlToDatabase(xml As String, name As String)
            Dim service = Device.GetService(Of IDatabaseFileService)()
            ' UTF-8 here matches the decoding in ReadXmlFromDatabase, so stored XML round-trips.
            service.WriteFile(Device, name, System.Text.Encoding.UTF8.GetBytes(xml))
        End Sub

        Public Overrides Function ReadXmlFromDatabase(name As String) As String
            ' A missing file reads as an empty string rather than raising an error.
            If Not Device.GetService(Of IDatabaseFileService)().FileExists(Device, name) Then Return String.Empty

            Return System.Text.Encoding.UTF8.GetString(Device.GetService(Of IDatabaseFileService)().ReadFile(Device, name))

        End Function

    End Class
End Namespace
