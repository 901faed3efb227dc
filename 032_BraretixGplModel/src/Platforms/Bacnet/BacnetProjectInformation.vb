' Keeps a BACnet device's project size plus its backup and compilation details, and moves them to
' and from the device's code backup file, which is found through the platform's code backup memory
' map entry. The file starts with an 8-byte little-endian header holding the project size and then
' the XML length, followed by that many bytes of an Info XML element. Each setter raises a changed
' flag for its group. ReadFromDevice fills only groups without a local change. WriteToDevice reads
' first when nothing has been read yet, so untouched values go back as the device had them, and
' clears all flags after a successful write.
Imports System.IO
Imports System.Xml
Imports NLog
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Bacnet.Services
Imports Braretix.Shared.Tools
Imports Braretix.Shared.Xml

Namespace Platforms.Bacnet

    Public Class BacnetProjectInformation
        Inherits ProjectInformation

#Region " Constants "

        ''' <summary>
        ''' Equals the header length: four bytes of project size and four bytes of XML length.
        ''' </summary>
        Public Const InformationSize As Int32 = 8
        Private Const InformationStartPosition As Int32 = 0

#End Region ' Constants

#Region " Members "

        Private m_ProjectSize As Int32
        ''' <summary>
        ''' Set by the ProjectSize setter and cleared after a successful write; while it is set,
        ''' ReadFromDevice keeps the local size instead of the device value.
        ''' </summary>
        Private m_ProjectSizeChanged As Boolean
        Private m_BackupDate As Date
        Private m_BackupUser As String
        Private m_BackupComputerName As String
        ''' <summary>
        ''' One flag covers all three backup fields, so changing any one of them keeps
        ''' ReadFromDevice from replacing all three.
        ''' </summary>
        Private m_BackupInfoChanged As Boolean
        Private m_CompilationDate As Date
        Private m_CompilationUser As String
        Private m_CompilationComputerName As String
        ''' <summary>
        ''' Same grouping as the backup flag, for the three compilation fields.
        ''' </summary>
        Private m_CompilationInfoChanged As Boolean
        Private m_Platform As BacnetPlatform

        ''' <summary>
        ''' Becomes True only once ReadFromDevice gets past the header length check; an early return
        ''' or a failure leaves it False, so the next WriteToDevice reads again.
        ''' </summary>
        Private m_HasBeenRead As Boolean
#End Region ' Members

#Region " Public properties "

        Public Overrides Property ProjectSize As Int32
            Get
                Return m_ProjectSize
            End Get
            Set(value As Int32)
                m_ProjectSize = value
                m_ProjectSizeChanged = True
            End Set
        End Property

        ''' <summary>
        ''' Reports only the header size; the XML payload that follows it is not counted.
        ''' </summary>
        Public Overrides ReadOnly Property TotalSize As Int32
            Get
                Return InformationSize
            End Get
        End Property

        Public Overrides Property BackupDate As Date
            Get
                Return m_BackupDate
            End Get
            Set(value As Date)
                m_BackupDate = value
                m_BackupInfoChanged = True
            End Set
        End Property

        Public Overrides Property BackupUser As String
            Get
                Return m_BackupUser
            End Get
            Set(value As String)
                m_BackupUser = value
                m_BackupInfoChanged = True
            End Set
        End Property

        Public Overrides Property BackupComputerName As String
            Get
                Return m_BackupComputerName
            End Get
            Set(value As String)
                m_BackupComputerName = value
                m_BackupInfoChanged = True
            End Set
        End Property

        Public Overrides Property CompilationDate As Date
            Get
                Return m_CompilationDate
            End Get
            Set(value As Date)
                m_CompilationDate = value
                m_CompilationInfoChanged = True
            End Set
        End Property

        Public Overrides Property CompilationUser As String
            Get
                Return m_CompilationUser
            End Get
            Set(value As String)
                m_CompilationUser = value
                m_CompilationInfoChanged = True
            End Set
        End Property

        Public Overrides Property CompilationComputerName As String
            Get
                Return m_CompilationComputerName
            End Get
            Set(value As String)
                m_CompilationComputerName = value
                m_CompilationInfoChanged = True
            End Set
        End Property

#End Region ' Public properties

#Region " Constructors "

        Public Sub New(platform As BacnetPlatform)
            MyBase.New()
            Me.m_Platform = platform

        End Sub

#End Region ' Constructors

#Region " Methods "

        ''' <summary>
        ''' Write the project information to the device
        ''' </summary>
        ''' <param name="project"></param>
        Public Overrides Sub WriteToDevice(project As Project)

            ' Reading first loads the device's values into every group with no local change, so
            ' the write below does not replace them with empty defaults.
            If Not m_HasBeenRead Then
                ReadFromDevice()
            End If

            LogManager.GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.NeuronChipProjectInformation_WriteToDevice_WriteInfo)

            Dim FullData As List(Of Byte) = New List(Of Byte)

            ' The header comes first; for example, a size of 1234 (0x4D2) becomes the bytes D2 04
            ' 00 00.
            FullData.AddRange(BinaryConverter.GetBytes(m_ProjectSize, Endianness.LittleEndian))

            Try
                Dim backupDeviceFileMapentry As MemoryMapEntry

                Using backupMemstream As New MemoryStream()

                    Using writer As New XmlTextWriter(backupMemstream, Nothing)
                        writer.WriteStartElement("Info")
                        ' Dates are stored as the Int64 from ToBinary so that ReadFromDevice can
                        ' restore them, kind included, with Date.FromBinary.
                        XmlTools.WriteValueAsElement("BD", writer, m_BackupDate.ToBinary)
                        XmlTools.WriteValueAsElement("BU", writer, m_BackupUser)
                        XmlTools.WriteValueAsElement("BC", writer, m_BackupComputerName)
                        XmlTools.WriteValueAsElement("CD", writer, m_CompilationDate.ToBinary)
                        XmlTools.WriteValueAsElement("CU", writer, m_CompilationUser)
                        XmlTools.WriteValueAsElement("CC", writer, m_CompilationComputerName)
                        writer.WriteEndElement()
                        writer.Flush()

                        ' GetBuffer returns the whole internal buffer, including unused capacity;
                        ' trimming Capacity to Length makes it return only the written XML, so the
                        ' length prefix matches the payload. For 200 XML bytes, the length field
                        ' is C8 00 00 00 and 8 + 200 bytes are written.
                        backupMemstream.Capacity = CType(backupMemstream.Length, Integer)

                        FullData.AddRange(BinaryConverter.GetBytes(CInt(backupMemstream.Length), Endianness.LittleEndian))
                        FullData.AddRange(backupMemstream.GetBuffer())
                    End Using
                End Using

                ' The file id comes from the same code backup entry that both read methods use,
                ' and the write starts at offset 0, replacing the header and the XML as one block.
                backupDeviceFileMapentry = Me.m_Platform.GetCodeBackupMemoryMapEntry()

                Dim service As IBacnetService = Me.m_Platform.Device.GetService(Of IBacnetService)()
                Dim deviceFile As DeviceFile = service.GetObject(Of DeviceFile)(backupDeviceFileMapentry.FileId)

                ' Write the information into the backup file.
                deviceFile.WriteFile(0, True, FullData.ToArray())

                LogManager.GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.NeuronChipProjectInformation_WriteToDevice_WriteSucceeded)

                ' The flags are cleared only after the write succeeds; on failure they stay set,
                ' and the exception is logged and rethrown.
                m_ProjectSizeChanged = False
                m_BackupInfoChanged = False
                m_CompilationInfoChanged = False

            Catch ex As Exception
                LogManager.GetLogger("PlatformTraceSource").Error(My.Resources.Model_Strings.NeuronChipProjectInformation_WriteToDevice_WriteFailed)
                Throw
            End Try

        End Sub

        ''' <summary>
        ''' Updates the project size with the current value
        ''' </summary>
        Public Overrides Sub UpdateProjectSize()

            ' Refreshes only the project size from the first four header bytes. It ignores the
            ' changed flag and does not clear it, so a size set locally is overwritten.
            Dim backupDeviceFileMapentry As MemoryMapEntry = Me.m_Platform.GetCodeBackupMemoryMapEntry()

            Dim service As IBacnetService = Me.m_Platform.Device.GetService(Of IBacnetService)()
            Dim deviceFile As DeviceFile = service.GetObject(Of DeviceFile)(backupDeviceFileMapentry.FileId)

            Dim firstRegion As Byte() = deviceFile.ReadFile(0, 8, True)

            m_ProjectSize = BinaryConverter.ToInt32(firstRegion, 0, Endianness.LittleEndian)

        End Sub

        ''' <summary>
        ''' Reads the project information from the device
        ''' </summary>
        Public Overrides Sub ReadFromDevice()
            LogManager.GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.NeuronChipProjectInformation_ReadFromDevice_ReadInfo)

            Try
                ' Read the code backup area from the content map.
                Dim backupDeviceFileMapentry As MemoryMapEntry = Me.m_Platform.GetCodeBackupMemoryMapEntry()

                Dim service As IBacnetService = Me.m_Platform.Device.GetService(Of IBacnetService)()
                Dim deviceFile As DeviceFile = service.GetObject(Of DeviceFile)(backupDeviceFileMapentry.FileId)

                Dim firstRegion As Byte() = deviceFile.ReadFile(0, 8, True)

                If Not m_ProjectSizeChanged Then
                    m_ProjectSize = BinaryConverter.ToInt32(firstRegion, 0, Endianness.LittleEndian)
                End If

                ' The second header field gives the number of XML bytes stored right after the
                ' header, starting at offset 8.
                Dim currentBackupInformationLength As Int32 = BinaryConverter.ToInt32(firstRegion, 4, Endianness.LittleEndian)

                ' A length outside 1 to 1016 means there is no usable info. The method then
                ' returns without touching the backup or compilation fields and without marking
                ' the information as read.
                If currentBackupInformationLength <= 0 OrElse currentBackupInformationLength > 1016 Then
                    Return
                End If

                firstRegion = deviceFile.ReadFile(8, currentBackupInformationLength, True)

                ' XML errors are swallowed here: a missing or malformed payload leaves the current
                ' fields unchanged, yet the read still counts as done.
                Try
                    Using currentStorage As New System.IO.MemoryStream()
                        currentStorage.Write(firstRegion, 0, firstRegion.Length)
                        currentStorage.Seek(0, SeekOrigin.Begin)

                        Dim currentDocument As New XmlDocument()
                        currentDocument.Load(currentStorage)

                        'Read all the System information
                        Dim infoNode As XmlNode = currentDocument.SelectSingleNode("child::Info")

                        ' Each group is replaced as a whole, and only if none of its properties
                        ' was set locally.
                        If Not m_BackupInfoChanged Then
                            m_BackupDate = Date.FromBinary(CType(XmlTools.GetElementValue("BD", infoNode), Int64))
                            m_BackupUser = XmlTools.GetElementValue("BU", infoNode)
                            m_BackupComputerName = XmlTools.GetElementValue("BC", infoNode)
                        End If

                        If Not m_CompilationInfoChanged Then
                            m_CompilationDate = Date.FromBinary(CType(XmlTools.GetElementValue("CD", infoNode), Int64))
                            m_CompilationUser = XmlTools.GetElementValue("CU", infoNode)
                            m_CompilationComputerName = XmlTools.GetElementValue("CC", infoNode)
                        End If
                    End Using

                Catch ex As Exception
                    'Not worth displaying error
                End Try
                LogManager.GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.NeuronChipProjectInformation_ReadFromDevice_ReadSucceeded)
                m_HasBeenRead = True
            Catch ex As Exception
                LogManager.GetLogger("PlatformTraceSource").Error(My.Resources.Model_Strings.NeuronChipProjectInformation_ReadFromDevice_ReadFailed)
                Throw
            End Try
        End Sub

#End Region ' Methods


    End Class
End Namespace
