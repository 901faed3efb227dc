Imports System.Xml
Imports Braretix.Network.Data.Lon
Imports Braretix.Shared.Tools
Imports Braretix.Shared.Xml
Imports NLog

Namespace Platforms.NeuronChip
    Public Class NeuronChipProjectInformation
        Inherits ProjectInformation

#Region " Constants"

        Public Const InformationSize As Integer = 8
        Private Const InformationStartPosition As Integer = 8

#End Region

#Region " Members "

        Private m_ProjectSize As Integer
        Private m_ProjectSizeChanged As Boolean

        Private m_BackupDate As DateTime
        Private m_BackupUser As String
        Private m_BackupComputerName As String
        Private m_BackupInfoChanged As Boolean

        Private m_CompilationDate As DateTime
        Private m_CompilationUser As String
        Private m_CompilationComputerName As String
        Private m_CompilationInfoChanged As Boolean

        Private m_Platform As NeuronChipPlatform
        Private m_HasBeenRead As Boolean

#End Region

#Region " Properties "

        Public Overrides Property ProjectSize() As Integer
            Get
                Return m_ProjectSize
            End Get
            Set(ByVal value As Integer)
                m_ProjectSize = value
                m_ProjectSizeChanged = True
            End Set
        End Property

        Public Overrides ReadOnly Property TotalSize() As Integer
            Get
                Return InformationSize
            End Get
        End Property

        Public Overrides Property BackupDate() As Date
            Get
                Return m_BackupDate
            End Get
            Set(ByVal value As Date)
                m_BackupDate = value
                m_BackupInfoChanged = True
            End Set
        End Property

        Public Overrides Property BackupUser() As String
            Get
                Return m_BackupUser
            End Get
            Set(ByVal value As String)
                m_BackupUser = value
                m_BackupInfoChanged = True
            End Set
        End Property

        Public Overrides Property BackupComputerName() As String
            Get
                Return m_BackupComputerName
            End Get
            Set(ByVal value As String)
                m_BackupComputerName = value
                m_BackupInfoChanged = True
            End Set
        End Property

        Public Overrides Property CompilationDate() As Date
            Get
                Return m_CompilationDate
            End Get
            Set(ByVal value As Date)
                m_CompilationDate = value
                m_CompilationInfoChanged = True
            End Set
        End Property

        Public Overrides Property CompilationUser() As String
            Get
                Return m_CompilationUser
            End Get
            Set(ByVal value As String)
                m_CompilationUser = value
                m_CompilationInfoChanged = True
            End Set
        End Property

        Public Overrides Property CompilationComputerName() As String
            Get
                Return m_CompilationComputerName
            End Get
            Set(ByVal value As String)
                m_CompilationComputerName = value
                m_CompilationInfoChanged = True
            End Set
        End Property

#End Region

        Public Sub New(ByVal platform As NeuronChipPlatform)
            MyBase.New()

            m_Platform = platform

        End Sub

        Public Overrides Sub WriteToDevice(ByVal project As Project)
            If Not m_HasBeenRead Then
                ReadFromDevice()
            End If

            LogManager.GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.NeuronChipProjectInformation_WriteToDevice_WriteInfo)

            Dim ftpValues As New List(Of Byte)
            ftpValues.AddRange(BinaryConverter.GetBytes(m_ProjectSize, Endianness.LittleEndian))

            Try
                Using xmlStream As New IO.MemoryStream
                    Using writer As New XmlTextWriter(xmlStream, Nothing)
                        writer.WriteStartElement("Info")
                        XmlTools.WriteValueAsElement("BD", writer, m_BackupDate.ToBinary)
                        XmlTools.WriteValueAsElement("BU", writer, m_BackupUser)
                        XmlTools.WriteValueAsElement("BC", writer, m_BackupComputerName)
                        XmlTools.WriteValueAsElement("CD", writer, m_CompilationDate.ToBinary)
                        XmlTools.WriteValueAsElement("CU", writer, m_CompilationUser)
                        XmlTools.WriteValueAsElement("CC", writer, m_CompilationComputerName)
                        writer.WriteEndElement()

                        writer.Flush()

                        xmlStream.Capacity = CInt(xmlStream.Length)

                        ftpValues.AddRange(BinaryConverter.GetBytes(CInt(xmlStream.Length), Endianness.LittleEndian))
                        ftpValues.AddRange(xmlStream.GetBuffer)
                    End Using
                End Using

                Dim ft As New FileTransfer
                ft.FileIndex = 13
                ft.Data = ftpValues.ToArray
                ft.StartPosition = InformationStartPosition
                m_Platform.Device.WriteFtpFile(ft)

                LogManager.GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.NeuronChipProjectInformation_WriteToDevice_WriteSucceeded)


                m_ProjectSizeChanged = False
                m_BackupInfoChanged = False
                m_CompilationInfoChanged = False

            Catch ex As Exception
                LogManager.GetLogger("PlatformTraceSource").Error(My.Resources.Model_Strings.NeuronChipProjectInformation_WriteToDevice_WriteFailed)
                Throw
            End Try
        End Sub

        Public Overrides Sub UpdateProjectSize()
            Dim ft As New FileTransfer
            ft.FileIndex = 13
            ft.ReadBufferLength = InformationSize
            ft.StartPosition = InformationStartPosition
            m_Platform.Device.ReadFtpFile(ft)
            Dim data As Byte() = ft.Data

            m_ProjectSize = BinaryConverter.ToInt32(data, 0, Endianness.LittleEndian)
        End Sub

        Public Overrides Sub ReadFromDevice()
            LogManager.GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.NeuronChipProjectInformation_ReadFromDevice_ReadInfo)

            Try
                Dim ft As New FileTransfer
                ft.FileIndex = 13
                ft.ReadBufferLength = InformationSize
                ft.StartPosition = InformationStartPosition
                m_Platform.Device.ReadFtpFile(ft)
                Dim data As Byte() = ft.Data

                If Not m_ProjectSizeChanged Then
                    m_ProjectSize = BinaryConverter.ToInt32(data, 0, Endianness.LittleEndian)
                End If

                Dim xmlLength As Integer = BinaryConverter.ToInt32(data, 4, Endianness.LittleEndian)

                If xmlLength < 0 OrElse xmlLength > 1008 Then
                    Exit Sub
                End If
                ft.ReadBufferLength = xmlLength
                ft.StartPosition = InformationStartPosition + 8
                m_Platform.Device.ReadFtpFile(ft)
                data = ft.Data

                Try
                    Using xmlStream As New IO.MemoryStream
                        xmlStream.Write(data, 0, data.Length)
                        xmlStream.Seek(0, IO.SeekOrigin.Begin)

                        Dim doc As New XmlDocument
                        doc.XmlResolver = Nothing
                        doc.Load(xmlStream)

                        Dim infoNode As XmlNode = doc.SelectSingleNode("child::Info")
                        If Not m_BackupInfoChanged Then
                            m_BackupDate = DateTime.FromBinary(CLng(XmlTools.GetElementValue("BD", infoNode)))
                            m_BackupUser = XmlTools.GetElementValue("BU", infoNode)
                            m_BackupComputerName = XmlTools.GetElementValue("BC", infoNode)
                        End If
                        If Not m_CompilationInfoChanged Then
                            m_CompilationDate = DateTime.FromBinary(CLng(XmlTools.GetElementValue("CD", infoNode)))
                            m_CompilationUser = XmlTools.GetElementValue("CU", infoNode)
                            m_CompilationComputerName = XmlTools.GetElementValue("CC", infoNode)
                        End If
                    End Using
                Catch ex As Exception

                End Try

                LogManager.GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.NeuronChipProjectInformation_ReadFromDevice_ReadSucceeded)
                m_HasBeenRead = True

            Catch ex As Exception
                LogManager.GetLogger("PlatformTraceSource").Error(My.Resources.Model_Strings.NeuronChipProjectInformation_ReadFromDevice_ReadFailed)
                Throw
            End Try
        End Sub

    End Class
End Namespace
