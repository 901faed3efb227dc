Imports Braretix.Shared

Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Gpl.Model.Platforms.ShortStack.DeviceTemplates
Imports Braretix.Network.Data.Lon
Imports Braretix.Shared.Tools
Imports NLog
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Xml
Imports Braretix.Shared.Xml

Namespace Platforms.ShortStack

''' <summary>
''' Keeps project size, backup details and compilation details in the device's code backup file,
''' accessed through the LON FTP service.
''' </summary>
Public Class ShortStackProjectInformation
    Inherits ProjectInformation

    ''' <summary>
    ''' The platform information
    ''' </summary>
    Private m_Platform As ShortStackPlatform

    ''' <summary>
    ''' Gets or sets the project size.
    ''' </summary>
    ''' <value>The project size.</value>
    Public Overrides Property ProjectSize() As Integer
        Get
            Return (m_ProjectSize)
        End Get
        Set(ByVal value As Integer)
            m_ProjectSize = value
            ' The Changed flags stop ReadFromDevice from overwriting local edits. They are cleared
            ' only after a successful WriteToDevice.
            m_ProjectSizeChanged = True
        End Set
    End Property

    ''' <summary>
    ''' Gets the total size occupied by platform-specific project information.
    ''' </summary>
    ''' <value>The total size.</value>
    Public Overrides ReadOnly Property TotalSize() As Integer
        Get
            ' Covers only the 8-byte header, not the XML that follows it.
            Return (InformationSize)
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the date when the project was last downloaded to a device, as recorded in the device.
    ''' </summary>
    Public Overrides Property BackupDate() As Date
        Get
            Return (m_BackupDate)
        End Get
        Set(ByVal value As Date)
            m_BackupDate = value
            m_BackupInfoChanged = True
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the user who downloded the project to a device, as recorded in the device.
    ''' </summary>
    Public Overrides Property BackupUser() As String
        Get
            Return (m_BackupUser)
        End Get
        Set(ByVal value As String)
            m_BackupUser = value
            m_BackupInfoChanged = True
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the computer from which the project was downloaded to a device, as recorded in the device.
    ''' </summary>
    Public Overrides Property BackupComputerName() As String
        Get
            Return (m_BackupComputerName)
        End Get
        Set(ByVal value As String)
            m_BackupComputerName = value
            m_BackupInfoChanged = True
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the date when the project was last compiled, as recorded in the device.
    ''' </summary>
    Public Overrides Property CompilationDate() As Date
        Get
            Return (m_CompilationDate)
        End Get
        Set(ByVal value As Date)
            m_CompilationDate = value
            m_CompilationInfoChanged = True
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the user who last compiled the project, as recorded in the device.
    ''' </summary>
    Public Overrides Property CompilationUser() As String
        Get
            Return (m_CompilationUser)
        End Get
        Set(ByVal value As String)
            m_CompilationUser = value
            m_CompilationInfoChanged = True
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the computer from which the project was last compiled, as recorded in the device.
    ''' </summary>
    Public Overrides Property CompilationComputerName() As String
        Get
            Return (m_CompilationComputerName)
        End Get
        Set(ByVal value As String)
            m_CompilationComputerName = value
            m_CompilationInfoChanged = True
        End Set
    End Property

    ''' <summary>
    ''' Initializes a new instance of the <see cref="ShortStackProjectInformation"/> class.
    ''' </summary>
    ''' <param name="platform">The platform.</param>
    Public Sub New(ByVal platform As ShortStackPlatform)
        m_Platform = platform
    End Sub

    ''' <summary>
    ''' Writes the project information to the device.
    ''' </summary>
    ''' <param name="project">The project.</param>
    Public Overrides Sub WriteToDevice(ByVal project As Project)
        ' Reading first fills the fields not edited locally with the device's values, so they are
        ' written back unchanged rather than as defaults.
        If Not m_HasBeenRead Then
            Me.ReadFromDevice()
        End If

        LogManager.GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.NeuronChipProjectInformation_WriteToDevice_WriteInfo)
        ' File layout: bytes 0-3 hold the project size and bytes 4-7 the XML length, both
        ' little-endian, and the XML starts at byte 8. A size of 5000 with 300 bytes of XML writes
        ' 308 bytes.
        Dim ProjectInfoData As New List(Of Byte)
        ProjectInfoData.AddRange(BinaryConverter.GetBytes(m_ProjectSize, Endianness.LittleEndian))
        Try
            Dim Entry As MemoryMapEntry
            Using XmlInfoStream As MemoryStream = New System.IO.MemoryStream()
                ' A null encoding makes XmlTextWriter emit UTF-8.
                Using Writer As XmlTextWriter = New XmlTextWriter(XmlInfoStream, Nothing)
                    Writer.WriteStartElement("Info")
                    ' Dates are stored through ToBinary so that Date.FromBinary restores both the
                    ' value and its Kind.
                    XmlTools.WriteValueAsElement("BD", Writer, m_BackupDate.ToBinary)
                    XmlTools.WriteValueAsElement("BU", Writer, m_BackupUser)
                    XmlTools.WriteValueAsElement("BC", Writer, m_BackupComputerName)
                    XmlTools.WriteValueAsElement("CD", Writer, m_CompilationDate.ToBinary)
                    XmlTools.WriteValueAsElement("CU", Writer, m_CompilationUser)
                    XmlTools.WriteValueAsElement("CC", Writer, m_CompilationComputerName)
                    Writer.WriteEndElement()
                    ' Flush first, or Length would miss XML still held in the writer's buffer.
                    Writer.Flush()
                    ' GetBuffer returns the whole internal buffer. Trimming Capacity to Length
                    ' stops unused trailing bytes from being appended after the XML.
                    XmlInfoStream.Capacity = CInt(XmlInfoStream.Length)
                    ProjectInfoData.AddRange(BinaryConverter.GetBytes(CInt(XmlInfoStream.Length), Endianness.LittleEndian))
                    ProjectInfoData.AddRange(XmlInfoStream.GetBuffer)
                End Using
            End Using

            Entry = m_Platform.GetCodeBackupMemoryMapEntry
            ' The file is written from offset 0, the same offset ReadFromDevice reads from.
            m_Platform.Device.GetService(Of ILonService).WriteFtpFile(Entry.FileId, 0, ProjectInfoData.ToArray)
            Me.WriteProgramProperties(project)

            LogManager.GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.NeuronChipProjectInformation_WriteToDevice_WriteSucceeded)
            ' If either write fails, the flags stay set and the exception is rethrown after
            ' logging.
            m_ProjectSizeChanged = False
            m_BackupInfoChanged = False
            m_CompilationInfoChanged = False
        Catch e As Exception
            LogManager.GetLogger("PlatformTraceSource").Error(My.Resources.Model_Strings.NeuronChipProjectInformation_WriteToDevice_WriteFailed)

            Throw
        End Try

    End Sub
    ''' <summary>
    ''' Writes the program properties to the device.
    ''' </summary>
    ''' <param name="project">The project.</param>
    Private Sub WriteProgramProperties(ByVal project As Project)

        ' Write program properties
        Dim ProgramEntry As MemoryMapEntry = CType(m_Platform.DeviceTemplate.GetComponent(GetType(MemoryMapComponent)), MemoryMapComponent).GetEntry("ProgramProperties")
        Dim ProgramData As Byte() = Me.GetProgramPropertiesBinaryData(project)
        m_Platform.Device.GetService(Of ILonService).WriteFtpFile(ProgramEntry.FileId, ProgramEntry.FileOffset, ProgramData)

    End Sub

    ''' <summary>
    ''' Gets the buffer containing the program properties as binary data.
    ''' </summary>
    Public Function GetProgramPropertiesBinaryData(ByVal project As Project) As Byte()
        ' The 42-byte layout is: bytes 0-30 hold the ASCII name, zero-padded; 31 major; 32 minor;
        ' 33-34 build, big-endian; 35-36 year, big-endian; 37-41 month, day, hour, minute, second.
        Dim InfoBuffer As Byte() = New Byte(41) {}

        ' Program name.
        Dim ProgramName As String = project.Name.Substring(0, Math.Min(project.Name.Length, 31))
        ' ASCII gives one byte per character, so at most 31 bytes are produced. Non-ASCII
        ' characters become '?'.
        Dim ProgramNameBuffer As Byte() = System.Text.ASCIIEncoding.ASCII.GetBytes(ProgramName)
        Array.Copy(ProgramNameBuffer, InfoBuffer, ProgramNameBuffer.Length)

        ' Program version
        Dim Major As Integer = 1
        Dim Minor As Integer = 0
        Dim Build As Integer = 0

        ' The pattern is not anchored and takes the first digit run. "2.10.345" gives 2, 10, 345
        ' and "3" gives 3, 0, 0. "12345" gives 123, 45, 0, and a string without digits keeps 1, 0,
        ' 0.
        Dim VersionExpression As String = "(?<Major>\d{1,3})\.?(?<Minor>\d{1,3})?\.?(?<Build>\d{1,5})?"
        Dim VersionString As String = project.Version
        If VersionString Is Nothing Then VersionString = "1.0" ' old projects where Version is not set

        Dim VersionMatch As Match = Regex.Match(VersionString, VersionExpression)

        If VersionMatch.Groups("Major").Success Then Major = Math.Min(CInt(VersionMatch.Groups("Major").Value), 255)
        If VersionMatch.Groups("Minor").Success Then Minor = Math.Min(CInt(VersionMatch.Groups("Minor").Value), 255)
        If VersionMatch.Groups("Build").Success Then Build = Math.Min(CInt(VersionMatch.Groups("Build").Value), 65535)

        InfoBuffer(31) = CByte(Major)
        InfoBuffer(32) = CByte(Minor)
        InfoBuffer(33) = CByte((Build >> 8) And &HFF)
        InfoBuffer(34) = CByte(Build And &HFF)

        ' Date
        BinaryConverter.PutBytes(CShort(DateTime.Now.Year), InfoBuffer, 35, Endianness.BigEndian)
        InfoBuffer(37) = CByte(DateTime.Now.Month)
        InfoBuffer(38) = CByte(DateTime.Now.Day)
        InfoBuffer(39) = CByte(DateTime.Now.Hour)
        InfoBuffer(40) = CByte(DateTime.Now.Minute)
        InfoBuffer(41) = CByte(DateTime.Now.Second)

        Return InfoBuffer

    End Function

    ''' <summary>
    ''' Updates the project size only.
    ''' </summary>
    Public Overrides Sub UpdateProjectSize()
        Dim Entry As MemoryMapEntry = m_Platform.GetCodeBackupMemoryMapEntry
        ' Only the first four bytes, the project size, are used. The backup and compilation fields
        ' are untouched.
        Dim data As Byte() = m_Platform.Device.GetService(Of ILonService).ReadFtpFile(Entry.FileId, 0, InformationSize)
        m_ProjectSize = BinaryConverter.ToInt32(data, 0, Endianness.LittleEndian)
    End Sub

    ''' <summary>
    ''' Reads the project information from the device.
    ''' </summary>
    Public Overrides Sub ReadFromDevice()
        LogManager.GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.NeuronChipProjectInformation_ReadFromDevice_ReadInfo)
        Try
            Dim Entry As MemoryMapEntry = m_Platform.GetCodeBackupMemoryMapEntry
            Dim Service As ILonService = m_Platform.Device.GetService(Of ILonService)
            Dim data As Byte() = Service.ReadFtpFile(Entry.FileId, 0, InformationSize)
            ' A project size set locally but not yet written is kept.
            If Not (m_ProjectSizeChanged) Then
                m_ProjectSize = BinaryConverter.ToInt32(data, 0, Endianness.LittleEndian)
            End If
            Dim XmlInfoLength As Integer = BinaryConverter.ToInt32(data, 4, Endianness.LittleEndian)
            ' The length must be 1 to 1016 (1024 minus the 8-byte header). Anything else, such as
            ' an uninitialised file, returns without setting m_HasBeenRead, so the next write
            ' reads again.
            If XmlInfoLength <= 0 OrElse XmlInfoLength > (1024 - InformationSize) Then

                Return
            End If
            ' The XML starts right after the 8-byte header.
            data = Service.ReadFtpFile(Entry.FileId, InformationSize, XmlInfoLength)
            ' Parse errors are swallowed. The header values are kept, fields read before the
            ' failure keep their new values, and the read still counts as successful.
            Try
                Using XmlInfoStream As MemoryStream = New System.IO.MemoryStream()
                    XmlInfoStream.Write(data, 0, data.Length)
                    XmlInfoStream.Seek(0, SeekOrigin.Begin)
                    Dim XmlInfoDoc As XmlDocument = New XmlDocument()
                    XmlInfoDoc.Load(XmlInfoStream)
                    ' Selects the root Info element written by WriteToDevice.
                    Dim InfoNode As XmlNode = XmlInfoDoc.SelectSingleNode("child::Info")
                    If Not (m_BackupInfoChanged) Then
                        m_BackupDate = Date.FromBinary(CLng(XmlTools.GetElementValue("BD", InfoNode)))
                        m_BackupUser = XmlTools.GetElementValue("BU", InfoNode)
                        m_BackupComputerName = XmlTools.GetElementValue("BC", InfoNode)
                    End If
                    If Not (m_CompilationInfoChanged) Then
                        m_CompilationDate = Date.FromBinary(CLng(XmlTools.GetElementValue("CD", InfoNode)))
                        m_CompilationUser = XmlTools.GetElementValue("CU", InfoNode)
                        m_CompilationComputerName = XmlTools.GetElementValue("CC", InfoNode)
                    End If
                End Using
            Catch e As Exception
            End Try

            LogManager.GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.NeuronChipProjectInformation_ReadFromDevice_ReadSucceeded)
            m_HasBeenRead = True
        Catch e As Exception
            LogManager.GetLogger("PlatformTraceSource").Error(My.Resources.Model_Strings.NeuronChipProjectInformation_ReadFromDevice_ReadFailed)

            Throw
        End Try

    End Sub

    ''' <summary>
    ''' The size occupied by the project information on the device-side.
    ''' </summary>
    Public Const InformationSize As Integer = 8

    ''' <summary>
    ''' The start position for the project information in the code backup file.
    ''' </summary>
    Private Const InformationStartPosition As Integer = 0

    Private m_ProjectSize As Integer
    Private m_ProjectSizeChanged As Boolean
    Private m_BackupDate As Date
    Private m_BackupUser As String
    Private m_BackupComputerName As String
    Private m_BackupInfoChanged As Boolean
    Private m_CompilationDate As Date
    Private m_CompilationUser As String
    Private m_CompilationComputerName As String
    Private m_CompilationInfoChanged As Boolean
    Private m_HasBeenRead As Boolean

End Class

End Namespace
