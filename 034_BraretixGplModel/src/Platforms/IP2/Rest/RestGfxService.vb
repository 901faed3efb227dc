' Sends GFX operations to a device over REST, with API version 2, under "services/gfx". It reads
' the stored configurations, resets persistent data, clears program values and reads trend-log
' history. It also exposes part of IFileService. Each method fetches the owner's
' IRestCommunicationService at call time, and the constructor installs the GFX error handler on
' that same service. The file operations wrap every failure in an IO.FileNotFoundException that
' keeps the original exception as its inner exception.
Imports Braretix.Gpl.Model.Platforms.IP.Rest
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Rest.Enumerations
Imports Braretix.Network.Data.Rest.Requests
Imports Braretix.Network.Data.Rest.Requests.V2
Imports Braretix.Network.Data.Rest.Requests.V2.History
Imports Braretix.Network.Data.Rest.Services
Imports Braretix.Network.Data.Rest.Services.V2.History
Imports Braretix.Network.Data.Services
Imports Newtonsoft.Json.Linq

Namespace Platforms.IP2.Rest
  ''' <summary>
  ''' Wrapper class for the REST GFX service.
  ''' </summary>
  Public Class RestGfxService
    Implements IService, IFileService

    Private Const RestAPIVersion As UInteger = 2
    Private Const RestAPIServicePath As String = "services/gfx"

#Region "Construction"
    ''' <summary>
    ''' Default constructor.
    ''' </summary>
    ''' <param name="owner">The network object owning this service.</param>
    Public Sub New(owner As INetworkObject)
      m_Owner = owner

      ' The error handler is set only when the owner already offers the REST service. The methods
      ' below fetch the service again on each call and expect it to be present.
      Dim restSvc = Me.Owner.GetService(Of IRestCommunicationService)()
      If restSvc IsNot Nothing Then
        restSvc.RequestErrorHandler = GfxRestRequestErrorHandler.Instance
      End If
    End Sub
#End Region

#Region "IService"
    ''' <summary>
    ''' Gets the network object that owns this service.
    ''' </summary>
    Public ReadOnly Property Owner As INetworkObject Implements IService.Owner
      Get
        Return m_Owner
      End Get
    End Property
#End Region

#Region "Methods"
    ''' <summary>
    ''' Reads the different device configurations stored in the device.
    ''' </summary>
    ''' <returns>A list of device configuration info contained in the device.</returns>
    Public Function ReadConfigurations() As List(Of GfxServiceDeviceConfigurationInfo)
      ' Each top-level property of the JSON response becomes one entry, holding the property name
      ' and the value's JSON text. For example, {"main": {...}, "backup": {...}} yields two
      ' entries named main and backup.
      Dim configurations = New List(Of GfxServiceDeviceConfigurationInfo)

      Dim req = New GenericPostRequest()
      req.ResourcePath = $"{RestAPIServicePath}/configuration/read"
      req.ApiVersions = {RestAPIVersion}
      Dim res = Me.Owner.GetService(Of IRestCommunicationService)().SendRequest(req)
      Dim response = JObject.Parse(res.Content)
      For Each result In response.Children().OfType(Of JProperty)()
        configurations.Add(New GfxServiceDeviceConfigurationInfo(result.Name, result.Value.ToString()))
      Next

      Return configurations
    End Function

    ''' <summary>
    ''' Programatic Reset of Persistent initial values in the device
    ''' </summary>
    Public Sub ResetPersistency()
      Dim req = New GenericPostRequest()
      req.ResourcePath = $"{RestAPIServicePath}/programs/reinitialize-persistency"
      req.ApiVersions = {RestAPIVersion}

      Me.Owner.GetService(Of IRestCommunicationService)().SendRequest(req)
    End Sub

    ''' <summary>
    ''' Reset Persistent initial values of the specified Program value in the device
    ''' </summary>
    Public Sub ResetPersistentValue(programId As Integer, valueIndex As Integer)
      ' For programId 3 and valueIndex 5 this posts to
      ' services/gfx/programs/3/reset-persistent-data with the body {"indexes": [5]}. The doubled
      ' braces in the format string escape to literal braces.
      Dim req = New GenericJsonBodyPostRequest()
      req.ResourcePath = String.Format("{0}/programs/{1}/reset-persistent-data", RestAPIServicePath, programId)
      req.ApiVersions = {RestAPIVersion}
      req.BodyJson = String.Format("{{""indexes"": [{0}]}}", valueIndex)

      Me.Owner.GetService(Of IRestCommunicationService)().SendRequest(req)
    End Sub

    ''' <summary>
    ''' Clear Values and overrides of Program objects in the device
    ''' </summary>
    Public Sub ClearObjectValuesAndOverrides()
      Dim req = New GenericPostRequest()
      req.ResourcePath = $"{RestAPIServicePath}/programs/clear-values"
      req.ApiVersions = {RestAPIVersion}

      Me.Owner.GetService(Of IRestCommunicationService)().SendRequest(req)
    End Sub

    Public Function GetTrendLogHistoryName(id As Integer) As String

      ' The raw response content is parsed as a JSON object, and SelectToken with True throws when
      ' no "$value" token is present.
      Dim history = Me.Owner.GetService(Of IRestCommunicationService)().SendGetRequest(Of List(Of String))($"services/bacnet/local/objects/trend-logs/{id}/history", 2)
      Dim response = JObject.Parse(history.Content)
      Return response.SelectToken("$value", True).ToString()

    End Function

    Public Function GetTrendLogRecords(historyName As String, minDate As DateTime, maxDate As DateTime, maxRecordCount As Integer, dataOnly As Boolean, descendingOrder As Boolean) As List(Of IP2TrendLogRecord)
      Dim resultList = New List(Of IP2TrendLogRecord)()
      Dim req = New RestReadHistoryRequest("bacnet")
      ' Of the trailing arguments, only maxRecordCount reaches the request, along with the history
      ' name and the date range.
      req.ParametersJson = RestReadHistoryHelper.GetHistoryRequestParametersJson(historyName, minDate, maxDate, maxRecordCount)

      ' The format is the following
      ' {
      '      "columns": [ {column description object}, {...} ],
      '      "rows": [ [row columns values] ],
      '      "metadata": [ {misc info} ]
      ' }
      Dim reqResult = Me.Owner.GetService(Of IRestCommunicationService)().SendRequest(req)
      Dim dataRoot As JToken = JObject.Parse(reqResult.Content)
      Dim columns = DirectCast(dataRoot.SelectToken("columns", True), JArray)
      Dim rows = DirectCast(dataRoot.SelectToken("rows", True), JArray)
      ' Both indexes default to 0, so a column that is not found by name is read from the first
      ' column instead.
      Dim timeStampColumnIndex = 0
      Dim valueColumnIndex = 0

      ' Need to find the time stamp column index and value column index
      For index = 0 To columns.Count - 1
        ' Column names are matched without regard to case, and a column without a name makes
        ' SelectToken throw.
        Dim name = columns(index).SelectToken("name", True).ToString()
        If String.Equals(name, "timestamp", StringComparison.InvariantCultureIgnoreCase) Then
          timeStampColumnIndex = index
        ElseIf String.Equals(name, "value", StringComparison.InvariantCultureIgnoreCase) Then
          valueColumnIndex = index
        End If
      Next

      ' Reading the actual rows
      For Each row As JArray In rows.OfType(Of JArray)()
        Try
          ' The device timestamp is converted to local time before it is stored.
          Dim timeStamp = CType(row(timeStampColumnIndex), DateTime).ToLocalTime()
          Dim value = CType(row(valueColumnIndex), Single)

          resultList.Add(New IP2TrendLogRecord() With {.TimeStamp = timeStamp, .Value = value})
        Catch
        End Try
      Next

      Return resultList
    End Function

#End Region

#Region "IFileService (partial implementation)"
    ''' <summary>
    ''' Splits the path into folder and file name, so "logs\run.bin" sends Path "logs" and FileName
    ''' "run.bin". Any failure is rethrown as a FileNotFoundException that carries the path.
    ''' </summary>
    Private Sub WriteFile(filePath As String, data() As Byte) Implements IFileService.WriteFile
      Dim req = New V2.WriteFileRequest(RestAPIServicePath)
      req.Data = data
      req.Path = IO.Path.GetDirectoryName(filePath)
      req.FileName = IO.Path.GetFileName(filePath)

      Try
        ' Version 2 API does not indicate that file creation was successful.
        Me.Owner.GetService(Of IRestCommunicationService)().SendRequest(req)
      Catch restException As RestRequestException
        Throw New IO.FileNotFoundException("Unable to write to the specified file.", filePath, restException)
      Catch ex As Exception
        Throw New IO.FileNotFoundException("Unable to write to the specified file.", filePath, ex)
      End Try
    End Sub

    ''' <summary>
    ''' Writing at an offset is not available through this service.
    ''' </summary>
    Private Sub WriteFile(filePath As String, data() As Byte, startPosition As Integer) Implements IFileService.WriteFile
      Throw New NotSupportedException()
    End Sub

    Private Function ReadFile(filePath As String) As Byte() Implements IFileService.ReadFile
      Dim req = New V2.ReadFileRequest(RestAPIServicePath)
      req.Path = IO.Path.GetDirectoryName(filePath)
      req.FileName = IO.Path.GetFileName(filePath)

      Try
        Dim res = Me.Owner.GetService(Of IRestCommunicationService)().SendRequest(req)
        ' The FileNotFoundException thrown here is caught by the general Catch below and wrapped
        ' again, so callers see "Unable to read the specified file." with this exception as the
        ' inner one.
        If res.StatusCode = Net.HttpStatusCode.NotFound Then
          Throw New IO.FileNotFoundException("The specified file does not exist.", filePath)
        End If

        Return res.RawBytes
      Catch restException As RestRequestException
        Throw New IO.FileNotFoundException("Unable to read the specified file.", filePath, restException)
      Catch ex As Exception
        Throw New IO.FileNotFoundException("Unable to read the specified file.", filePath, ex)
      End Try
    End Function

    ''' <summary>
    ''' Returns the raw response text for the folder; a NotFound status is wrapped the same way as
    ''' in ReadFile.
    ''' </summary>
    Private Function ListFolder(folderPath As String) As String Implements IFileService.ListFolder
      Dim req = New V2.ListFolderRequest(RestAPIServicePath)
      req.Path = folderPath

      Try
        Dim res = Me.Owner.GetService(Of IRestCommunicationService)().SendRequest(req)
        If res.StatusCode = Net.HttpStatusCode.NotFound Then
          Throw New IO.FileNotFoundException("The specified path does not exist.", folderPath)
        End If

        Return res.Content
      Catch restException As RestRequestException
        Throw New IO.FileNotFoundException("Unable to list the folder content.", folderPath, restException)
      Catch ex As Exception
        Throw New IO.FileNotFoundException("Unable to list the folder content.", folderPath, ex)
      End Try
    End Function

    Private Sub DeleteFile(filePath As String) Implements IFileService.DeleteFile
      Dim req = New V2.DeleteFileRequest(RestAPIServicePath)
      ' Unlike WriteFile and ReadFile, the full path is sent as Path without being split.
      req.Path = filePath

      Try
        Dim res = Me.Owner.GetService(Of IRestCommunicationService)().SendRequest(req)
        If res.StatusCode = Net.HttpStatusCode.NotFound Then
          Throw New IO.FileNotFoundException("The specified file does not exist.", filePath)
        End If
      Catch restException As RestRequestException
        Throw New IO.FileNotFoundException("Unable to delete the specified file.", filePath, restException)
      Catch ex As Exception
        Throw New IO.FileNotFoundException("Unable to delete the specified file.", filePath, ex)
      End Try
    End Sub

    ''' <summary>
    ''' Attempts every path even after failures, recording each failure message by path, so a
    ''' repeated path keeps only its last message. If anything failed, one exception is thrown with
    ''' the failures in its Data; an empty input throws nothing.
    ''' </summary>
    Private Sub DeleteFiles(filePaths As IEnumerable(Of String)) Implements IFileService.DeleteFiles
      Dim failedFilePaths = New Dictionary(Of String, String)
      For Each filePath In filePaths
        Try
          Me.DeleteFile(filePath)
        Catch ex As Exception
          failedFilePaths(filePath) = ex.Message
        End Try
      Next

      If failedFilePaths.Count <> 0 Then
        ' At least one file could not be deleted
        Dim ex = New IO.FileNotFoundException("Unable to delete some files on remote file system.")

        For Each fileEntry In failedFilePaths
          ex.Data.Add(fileEntry.Key, fileEntry.Value)
        Next

        Throw ex
      End If
    End Sub
#End Region

#Region "Private / protected variables"
    Private m_Owner As INetworkObject
#End Region
  End Class
End Namespace
