Imports System.IO
Imports System.Xml
Imports Braretix.Gpl.Info.Odm
Imports Braretix.Shared.Tools

Namespace Platforms.IP
''' <summary>
''' Decides once, in the constructor, whether the stored project and the device project disagree.
''' The result cannot be re-evaluated later.
''' </summary>
Public Class ProjectConflictManager
  Private m_Platform As IPPlatform
  Private m_DatabaseProject As Project
  Private m_DatabaseProjectProperties As ProjectProperties
  Private m_DeviceProjectProperties As ProjectProperties
  Private m_ConflictDetected As Boolean
  Private m_ProjectData As Byte()
  Private m_ResolvedProject As Project

#Region " Properties "
  Public ReadOnly Property Platform As IPPlatform
    Get
      Return m_Platform
    End Get
  End Property
  Public ReadOnly Property DatabaseProject As Project
    Get
      Return m_DatabaseProject
    End Get
  End Property
  Public ReadOnly Property DatabaseProjectProperties As ProjectProperties
    Get
      Return m_DatabaseProjectProperties
    End Get
  End Property
  Public ReadOnly Property DeviceProjectProperties As ProjectProperties
    Get
      Return m_DeviceProjectProperties
    End Get
  End Property
  Public ReadOnly Property ResolvedProject As Project
    Get
      Return m_ResolvedProject
    End Get
  End Property
  Public ReadOnly Property ConflictDetected As Boolean
    Get
      Return m_ConflictDetected
    End Get
  End Property
#End Region

  Public Sub New(platform As IPPlatform,
                 databaseProject As Project)
    m_Platform = platform
    m_DatabaseProject = databaseProject

    ' Read project properties from database and device.
    ReadProperties()

    ' Detect a potential conflict
    DetectConflict()
  End Sub

  ''' <summary>
  ''' Device properties start as the same object as the database properties. When the device is not
  ''' read, there is no file service, the device is the root, it is offline, the file is missing or
  ''' it holds no ProjectInfo entry; the comparison then finds no conflict.
  ''' </summary>
  Private Sub ReadProperties()
    ' Read Database project
    m_DatabaseProjectProperties = DatabaseProject.Properties

    ' Set default Device project properties and content
    m_DeviceProjectProperties = m_DatabaseProjectProperties

    ' Read Device project
    If (Not Platform.Device.GetService(Of Network.Data.Services.IFileService)() Is Nothing AndAlso
       Not Platform.Device Is Platform.Device.GetRoot) AndAlso (
       Platform.DeviceIsOnline) Then
      Dim fileService As Network.Data.Services.IFileService = Platform.Device.GetService(Of Network.Data.Services.IFileService)()
      ' Only FileNotFoundException is absorbed. Any other read, unzip or XML error escapes the
      ' constructor.
      Try
        ' Read project data from device
        m_ProjectData = fileService.ReadFile(Platform.GetProjectDeviceFilePath)
        ' Extract project properties from project data
        Using memStream As MemoryStream = New MemoryStream(m_ProjectData)
          Dim streams As List(Of IZipEntry) = ZipCompressionTools.DecompressStreams(memStream)

          ' The entry name is matched ignoring case.
          Dim infoEntry As ZipEntry = streams.Find(Function(x As ZipEntry) String.Compare(x.Name, "Info\ProjectInfo.xml", True) = 0)
          If (Not infoEntry Is Nothing) Then
            Dim infoDocument = New XmlDocument()
            infoDocument.Load(infoEntry.Stream)
            m_DeviceProjectProperties = ProjectProperties.FromXml(infoDocument.OuterXml)
          End If
        End Using
      Catch ex As FileNotFoundException
      End Try
    End If
  End Sub

  ''' <summary>
  ''' Any one difference sets the flag, and nothing clears it. The time test uses the absolute gap,
  ''' so either side may be newer: 3 s apart passes, 6 s apart is a conflict.
  ''' </summary>
  Private Sub DetectConflict()
    ' The potential conflicts detected with project properties are:
    '  A) Difference between last modification dates (threshold 5s)
    '  B) User difference
    '  C) Computer difference (could be too harsh)
    If (Math.Abs(DatabaseProjectProperties.LastModificationDate.Subtract(DeviceProjectProperties.LastModificationDate).TotalSeconds) > 5) Then
      m_ConflictDetected = True
    End If
    If (DatabaseProjectProperties.LastModificationBy <> DeviceProjectProperties.LastModificationBy) Then
      m_ConflictDetected = True
    End If
    If (m_DatabaseProjectProperties.LastModificationComputerName <> m_DeviceProjectProperties.LastModificationComputerName) Then
      m_ConflictDetected = True
    End If
  End Sub

  ''' <summary>
  ''' Does nothing without a conflict, so ResolvedProject then stays Nothing.
  ''' </summary>
  Public Sub ResolveConflict(useDeviceProject As Boolean, backupPath As String)
    If (ConflictDetected) Then
      ' Backup files
      If (Not String.IsNullOrEmpty(backupPath)) Then
        ' In case of a conflict we have saved both project files for later analysis (in case user changes his mind).
        If (Not Directory.Exists(backupPath)) Then Directory.CreateDirectory(backupPath)
        ' Colons are replaced because Windows file names cannot contain them. Each name calls
        ' DateTime.Now separately, so the two stamps may differ.
        BackupProjectData(Path.Combine(backupPath, "DatabaseProject" & DateTime.Now.ToString("s").Replace(":", ".") & OdmInfo.ProjectSaveExtension), ReadProjectDataFromDatabase)
        ' This reads the device again instead of reusing m_ProjectData.
        BackupProjectData(Path.Combine(backupPath, "DeviceProject" & DateTime.Now.ToString("s").Replace(":", ".") & OdmInfo.ProjectSaveExtension), ReadProjectDataFromDevice)
      End If
      ' Resolve conflict
      If (useDeviceProject) Then
        ' A conflict means the device properties were read, which requires m_ProjectData to hold
        ' the device archive.
        Using memStream As MemoryStream = New MemoryStream(m_ProjectData)
          m_ResolvedProject = Project.FromStream(memStream)
        End Using
      Else
        ' Default behavior is database project
        m_ResolvedProject = DatabaseProject
      End If
    End If
  End Sub

  ''' <summary>
  ''' Swallows every error and returns Nothing, which makes BackupProjectData skip that file.
  ''' </summary>
  Private Function ReadProjectDataFromDatabase() As Byte()
    Dim databaseProjectData As Byte() = Nothing
    Try
      databaseProjectData = m_Platform.ReadProjectDataFromDatabase
    Catch ex As Exception
      ' If an error occurs, it means that project cannot be read from database.
    End Try
    Return databaseProjectData
  End Function

  ''' <summary>
  ''' Swallows every error and returns Nothing, which makes BackupProjectData skip that file.
  ''' </summary>
  Private Function ReadProjectDataFromDevice() As Byte()
    Dim projectData As Byte() = Nothing
    Try
      projectData = m_Platform.ReadProjectDataFromDevice
    Catch ex As Exception
      ' If an error occurs, it means that project cannot be read from device.
    End Try
    Return projectData
  End Function

  Private Sub BackupProjectData(path As String, projectData As Byte())
    ' Nothing means the read failed, and no backup file is written.
    If (Not projectData Is Nothing) Then
      File.WriteAllBytes(path, projectData)
    End If
  End Sub

End Class
End Namespace
