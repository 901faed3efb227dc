' Packages device file entries into one zip archive and sends it to the IP platform's device. All
' WriteEntries overloads lead to the list overload, which compresses through CompressEntries. It
' then uses the device's file service when one is available and BACnet file writes otherwise.
' Shared helpers find a DeviceFileComponent from a type's ResourceConfigurationInfoAttribute or
' from a component name in the device template.
Imports System.IO
Imports System.IO.Compression
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Gpl.Model.Logging
Imports NLog
Imports Braretix.Shared.Tools
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet

Namespace Platforms.IP
Public Class IPDeviceFileEntryWriter
  ''' <summary>
  ''' Instance number of the BACnet File object, used both for the size property and for the write
  ''' of the file content.
  ''' </summary>
  Private Const BacnetFileObjectIdentifier As Integer = 1

  Private m_Platform As IPPlatform
  Private m_Logger As Logger = LogManager.GetLogger(LoggerNameProvider.Configuration & ".IP")

  Public ReadOnly Property Platform As IPPlatform
    Get
      Return m_Platform
    End Get
  End Property

  Public Sub New(platform As IPPlatform)
    m_Platform = platform
  End Sub

  Public Shared Function CompressEntries(deviceFileEntries As List(Of IDeviceFileEntry)) As Byte()
    Dim compressedData As Byte()

    Dim projectZipEntries As List(Of IZipEntry) = New List(Of IZipEntry)
    For Each entry As IDeviceFileEntry In deviceFileEntries
      Dim entryPath As String
      ' Entries flagged for update go into the archive under the same path with a .update
      ' extension; for example, Config\Main.xml becomes Config\Main.update.
      If (entry.UseUpdateFile) Then
        entryPath = Path.ChangeExtension(entry.FilePath, ".update")
      Else
        entryPath = entry.FilePath
      End If
      Dim projectZipEntry As ZipEntry = New ZipEntry(entryPath, entry.Stream)
      projectZipEntries.Add(projectZipEntry)
    Next

    ' Compress project data before sending it to the remote device. Will be extracted before use.
    Using memStream As MemoryStream = New MemoryStream
      ZipCompressionTools.CompressStreams(projectZipEntries, memStream, CompressionLevel.Optimal)
      compressedData = memStream.ToArray
    End Using

    ' Dispose of project zip entries
    deviceFileEntries.ForEach(Sub(entry)
                                entry.Stream.Dispose()
                              End Sub)

    Return compressedData
  End Function

  Public Sub WriteEntry(entry As IDeviceFileEntry)

    Dim entries As New List(Of IDeviceFileEntry)
    entries.Add(entry)
    WriteEntries(entries)
  End Sub

  Public Sub WriteEntries(provider As IDeviceFileEntryProvider)
    WriteEntries(provider.ProvideDeviceFileEntriesToWrite)
  End Sub

  Public Sub WriteEntries(providers As List(Of IDeviceFileEntryProvider))
    Dim entries As New List(Of IDeviceFileEntry)
    For Each provider In providers
      entries.AddRange(provider.ProvideDeviceFileEntriesToWrite())
    Next
    WriteEntries(entries)
  End Sub

  Public Sub WriteEntries(entries As List(Of IDeviceFileEntry))
    ' An empty list sends nothing, so no empty archive reaches the device.
    If (entries.Count = 0) Then
      ' Nothing to write
      Return
    End If

    ' Compress entries to be sent
    Dim compressedData As Byte() = CompressEntries(entries)

    m_Logger.Info($"Sending program and configuration update file, size={compressedData.Length:0,0} bytes.")
    ' Finally write the compressed data using the device file service or the bacnet service.
    Dim fileService As Network.Data.Services.IFileService = Platform.Device.GetService(Of Network.Data.Services.IFileService)()
    ' The file service is used whenever the device offers one; the BACnet path is used only when
    ' it does not.
    If (Not fileService Is Nothing) Then
      WriteEntriesThroughFileService(compressedData)
    Else
      WriteEntriesThroughBacnetService(compressedData)
    End If
  End Sub

  Private Sub WriteEntriesThroughBacnetService(compressedData As Byte())
    Dim bacService As Network.Data.Bacnet.Services.IBacnetService = Platform.Device.GetService(Of Network.Data.Bacnet.Services.IBacnetService)()

    ' The compressed length is written to the FileSize property of File object 1 before the
    ' content write, which targets the same object.
    Dim dataLengthObjectId As New ObjectIdentifier(ObjectType.FILE, BacnetFileObjectIdentifier)
    ' Write file size property before writing device file.
    bacService.WriteObjectProperty(dataLengthObjectId, PropertyIdentifier.FileSize, CUInt(compressedData.Length))

    bacService.WriteDeviceFile(BacnetFileObjectIdentifier, 0, True, compressedData)
  End Sub

  Private Sub WriteEntriesThroughFileService(compressedData As Byte())
    ' The device template must define a component named FullConfig as a DeviceFileComponent; its
    ' FilePath supplies only the folder, base name and extension.
    Dim fileComponent As DeviceFileComponent = CType(Platform.DeviceTemplate.GetComponent("FullConfig"), DeviceFileComponent)
    Dim updateFilePath As String = fileComponent.FilePath
    Dim fileExt As String = Path.GetExtension(updateFilePath)

    ' create a unique file name as under WinCE, a file will not be updated if it
    ' already exists
    updateFilePath = Path.ChangeExtension(updateFilePath, String.Empty)
    ' Example: \Flash\full.zip becomes \Flash\full. once the extension is cleared (the dot stays),
    ' then gains 32 hex GUID digits and .zip again, giving \Flash\full.<32 hex digits>.zip.
    updateFilePath &= Guid.NewGuid.ToString("N")
    updateFilePath &= fileExt

    Platform.Device.GetService(Of Network.Data.Services.IFileService)().WriteFile(updateFilePath, compressedData)
  End Sub

  Public Shared Function GetDeviceFileComponentFromObject(platform As IPPlatform, obj As Object) As DeviceFileComponent
    Return GetDeviceFileComponentFromObjectType(platform, obj.GetType)
  End Function

  Public Shared Function GetDeviceFileComponentFromObjectType(platform As IPPlatform, objType As Type) As DeviceFileComponent
    ' Attributes are looked up with inheritance, and only the first
    ' ResourceConfigurationInfoAttribute found is read; a missing attribute or an empty
    ' ComponentName returns Nothing.
    If (Not objType.IsDefined(GetType(ResourceConfigurationInfoAttribute), True)) Then Return Nothing

    Dim configInfo As ResourceConfigurationInfoAttribute = CType(objType.GetCustomAttributes(GetType(ResourceConfigurationInfoAttribute), True)(0), ResourceConfigurationInfoAttribute)
    If (String.IsNullOrEmpty(configInfo.ComponentName)) Then Return Nothing

    Return GetDeviceFileComponentFromName(platform, configInfo.ComponentName)
  End Function

  Public Shared Function GetDeviceFileComponentFromName(platform As IPPlatform, componentName As String) As DeviceFileComponent
    ' Nothing is returned when the template lacks the component or holds a component of another
    ' kind.
    Dim component As DeviceTemplateComponent = platform.DeviceTemplate.GetComponent(componentName)
    If (component Is Nothing) Then Return Nothing
    If (Not TypeOf (component) Is DeviceFileComponent) Then Return Nothing
    Return CType(component, DeviceFileComponent)
  End Function

End Class
End Namespace
