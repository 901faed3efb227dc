' Connects the scheduler's object model to a Lon device. Calendars and schedules are created as
' Lon types keyed by their index, and binary data goes through the device's Lon service as FTP
' file reads and writes on the dimension's FileId. Schedule XML is kept as UTF-8 files through the
' device's database file service. ReadSchedulesFromDatabase scans the schedule indexes, creates
' any missing schedule that has a stored file, and loads each through ReadScheduleFromDatabase,
' which reads via ReadXmlFromDatabase.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Gpl.Model.Platforms.ShortStack
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Services
Imports Braretix.Scheduler.Model.Data.Lon
Imports Braretix.Scheduler.UI

Namespace PlatForms.Lon
Public Class LonObjectCreator
    Inherits ObjectCreator

    ''' <summary>
    ''' Gets the platform device.
    ''' </summary>
    ''' <value>The platform device.</value>
    Public Shadows Property Device As IDevice
        Get
            Return MyBase.Device
        End Get
        Protected Set(value As IDevice)
            MyBase.Device = value
        End Set
    End Property

#Region "Abstract members implementation"

    ''' <summary>
    ''' Creates and adds in the <see cref="SchedulerDimension"/> a calendar.
    ''' </summary>
    ''' <param name="index">The index of the calendar.</param>
    Public Overrides Sub AddCalendar(ByVal index As Integer)
        ' The same index is both the collection key and the calendar's own index, so the two stay
        ' equal.
        MyBase.Calendars.Add(index, New Model.Data.Lon.LonCalendar(index))
    End Sub

    ''' <summary>
    ''' Creates and add in the <see cref="SchedulerDimension"/> a schedule.
    ''' </summary>
    ''' <param name="index">The index of the schedule.</param>
    Public Overrides Sub AddSchedule(ByVal index As Integer)
        MyBase.Schedules.Add(index, New Model.Data.Lon.LonSchedule(index))
    End Sub

    ''' <inheritdoc />
    Protected Overrides Function GetDeviceTemplate() As DeviceTemplate
        Dim service As ILonService = Me.Device.GetService(Of ILonService)()
        ' Templates are looked up by the string form of the device's program id;
        ' LonPlatForm.IsDeviceSupported treats a Nothing result from this manager as an
        ' unsupported device.
        Return ShortStackDeviceTemplateManager.Instance.GetTemplateForModelType(service.ProgramId.ToString())
    End Function

    ''' <inheritdoc />
    Friend Overrides Function GetObjectInstance(Of T)(ParamArray args() As Object) As T
        ' Generic objects come from LonDataManager's factory, so callers of the base class get
        ' Lon-specific instances.
        Return LonDataManager.GetInstance(Of T)(args)
    End Function

    ''' <inheritdoc />
    Public Overrides Function GetOccupancyList() As EnumEditorList
        Return LonPlatForm.GetOccupancy()
    End Function

#End Region

#Region ""

    ''' <summary>
    ''' Initializes a new instance of the <see cref="LonObjectCreator" /> class.
    ''' </summary>
    ''' <param name="value">The device where are objects resides.</param>
    Public Sub New(value As IDevice)
        MyBase.New(value)
    End Sub

    ''' <inheritdoc />
    Public Overrides Function GetAtributeNumericValueName() As String
        ' Counterpart of "bacnetNumeric" in the BACnet IP creator; it names the attribute that
        ' holds Lon numeric values.
        Return "lonNumeric"
    End Function

    ''' <summary>
    ''' Check if the current device is online.
    ''' </summary>
    ''' <returns><c>true</c> if the device is online, <c>false</c> if it is offline.</returns>
    Public Overrides Function IsDeviceOnline(ByVal refresh As Boolean) As Boolean
        If (Me.Device Is Nothing) Then
            Return False
        End If

        ' The try below covers both the refresh and the state read, so any exception from the
        ' device reports it as offline.
        Dim service As ILonService = Me.Device.GetService(Of ILonService)()

        Try
            If refresh Then
                service.RefreshState()
            End If

            ' Only the Configured state counts as online; every other state is treated as offline.
            Return service.State = DeviceState.Configured
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <inheritdoc />
    Public Overrides Sub WriteBinaryArrayToDevice(ByVal value() As Byte, ByVal offset As Integer)
        Dim service As ILonService = Me.Device.GetService(Of ILonService)()
        ' The offset is a position inside the single FTP file named by the dimension's FileId,
        ' which is the same file the read below uses.
        service.WriteFtpFile(SchedulerDimension.FileId, offset, value)
    End Sub

    ''' <inheritdoc />
    Public Overrides Function ReadBinaryArrayFromDevice(ByVal offset As Integer, ByVal length As Integer) As Byte()
        Dim service As ILonService = Me.Device.GetService(Of ILonService)()
        ' Reads length bytes starting at offset from the same FileId file that
        ' WriteBinaryArrayToDevice writes.
        Return service.ReadFtpFile(SchedulerDimension.FileId, offset, length)
    End Function

    ''' <inheritdoc />
    Public Overloads Overrides Sub ReadSchedulesFromDatabase()
        Dim service As IDatabaseFileService = Me.Device.GetService(Of IDatabaseFileService)()

        ' Indexes run from 0 to MaxNumberOfSchedules - 1; for example, a maximum of 8 scans 0 to
        ' 7.
        For i As Integer = 0 To SchedulerDimension.MaxNumberOfSchedules - 1
            If service.FileExists(Me.Device, GetScheduleDatabaseName(i)) Then
                ' A schedule is created only when it is absent, so schedules already in memory are
                ' reloaded rather than replaced.
                If Not Schedules.ContainsKey(i) Then
                    AddSchedule(i)
                End If

                ReadScheduleFromDatabase(Schedules(i))
            End If
        Next

        ' This is set after the scan even when no file was found, so an empty database still
        ' counts as loaded.
        Schedules.DatabaseLoaded = True
    End Sub

    ''' <inheritdoc />
    Public Overloads Overrides Sub ReadScheduleFromDatabase(ByVal value As Model.Data.Schedule)
        ' Nothing is ignored without error.
        If (value Is Nothing) Then
            Return
        End If

        If Me.Device.GetService(Of IDatabaseFileService)().FileExists(Me.Device, GetScheduleDatabaseName(value.Index)) Then
            ' DatabaseLoaded is set only when the file exists, so a schedule with nothing stored
            ' stays marked as not loaded.
            value.LoadXml(ReadXmlFromDatabase(GetScheduleDatabaseName(value.Index)), False, False)
            value.DatabaseLoaded = True
        End If
    End Sub

    ''' <inheritdoc />
    Public Overrides Sub WriteXmlToDatabase(xml As String, name As String)
        Dim service As IDatabaseFileService = Me.Device.GetService(Of IDatabaseFileService)()
        ' UTF-8 here matches the decoding in ReadXmlFromDatabase; an empty string writes an empty
        ' file rather than deleting it.
        service.WriteFile(Me.Device, name, System.Text.Encoding.UTF8.GetBytes(xml))
    End Sub

    ''' <inheritdoc />
    Public Overrides Function ReadXmlFromDatabase(name As String) As String
        Dim service As IDatabaseFileService = Me.Device.GetService(Of IDatabaseFileService)()

        ' A missing file yields an empty string instead of an exception.
        If Not service.FileExists(Me.Device, name) Then
            Return String.Empty
        Else
            Return System.Text.Encoding.UTF8.GetString(service.ReadFile(Me.Device, name))
        End If
    End Function

#End Region

End Class
End Namespace
