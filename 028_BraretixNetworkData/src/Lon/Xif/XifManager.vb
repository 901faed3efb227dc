' Holds one LonWorks XML source, which is read from a file or given as text, and creates the
' builders that generate output from it. Each builder and the firmware manager receives this
' instance, and the lists and tables below are exposed through read-only properties, so helpers
' holding the manager work on the same collections. The expected order is: construct, then
' LoadXmlSource or LoadXmlTemplate, then MakeFileNames, then Build. The builders exist only if the
' source text was non-empty at construction, and Clear, LoadXmlSource, LoadXmlTemplate and Build
' all rely on them.
Imports System.IO
Imports Braretix.Shared.Runtime

Namespace Lon.Xif
Public Class XifManager

#Region "Private constants and variables members"

    Private Const MaxTest As Boolean = True
    Private m_XifFile As XifFile
    Private m_XifBuilder As XifBuilder
    Private m_ShortStackDevBuilder As ShortStackDevBuilder
    Private m_XmlFilePath As String
    Private m_FirmwareXmlBuilder As XmlFirmwareManager
    ''' <summary>
    ''' These collections are created once and never replaced. Callers holding a reference from the
    ''' properties see every later change, and Clear empties them in place.
    ''' </summary>
    Private m_LonMarkObjects As New List(Of LonMarkObject)
    Private m_NetworkVariables As New List(Of NetworkVariable)
    Private m_ConfigurationProperties As New List(Of ConfigurationProperty)
    Private m_MessageTags As New List(Of MessageTag)
    Private m_NvTable As New Dictionary(Of String, TableNetworkVariable)
    Private m_CpTable As New Dictionary(Of String, TableConfigurationProperty)
    ''' <summary>
    ''' Set to True by LoadXmlSource only after ReadSourceXml succeeds. A failed read leaves the
    ''' previous value.
    ''' </summary>
    Private m_LoadedFromFirmwareXml As Boolean = False
    Private m_XifFileName As String
    Private m_XmlTemplateFileName As String
    Private m_XmlFirmwareFileName As String
    Private m_CFileName As String
    Private m_HFileName As String
    Private m_SourceName As String
    Private m_LoadedFromFile As Boolean = True
    ''' <summary>
    ''' Raw XML text. It stays Nothing when the path given to LoadXmlFromFile is empty or the file
    ''' does not exist, and in that case InitializeData creates no builders.
    ''' </summary>
    Private m_XmlSource As String

#End Region

#Region "Public properties (get/set)"

    Public Property XifFileName() As String
        Get
            Return m_XifFileName
        End Get
        Set(ByVal value As String)
            m_XifFileName = value
        End Set
    End Property

    Public Property XmlFirmwareFileName() As String
        Get
            Return m_XmlFirmwareFileName
        End Get
        Set(ByVal value As String)
            m_XmlFirmwareFileName = value
        End Set
    End Property

    Public Property XmlTemplateFileName() As String
        Get
            Return m_XmlTemplateFileName
        End Get
        Set(ByVal value As String)
            m_XmlTemplateFileName = value
        End Set
    End Property

    Public Property CFileName() As String
        Get
            Return m_CFileName
        End Get
        Set(ByVal value As String)
            m_CFileName = value
        End Set
    End Property

    Public Property HFileName() As String
        Get
            Return m_HFileName
        End Get
        Set(ByVal value As String)
            m_HFileName = value
        End Set
    End Property

    Public Property LoadedFromFirmwareXml() As Boolean
        Get
            Return m_LoadedFromFirmwareXml
        End Get
        Set(ByVal value As Boolean)
            m_LoadedFromFirmwareXml = value
        End Set
    End Property

    Public ReadOnly Property MessageTags() As List(Of MessageTag)
        Get
            Return m_MessageTags
        End Get
    End Property

    Public ReadOnly Property LonMarkObjects() As List(Of LonMarkObject)
        Get
            Return m_LonMarkObjects
        End Get
    End Property

    Public ReadOnly Property NetworkVariables() As List(Of NetworkVariable)
        Get
            Return m_NetworkVariables
        End Get
    End Property

    Public ReadOnly Property ConfigurationProperties() As List(Of ConfigurationProperty)
        Get
            Return m_ConfigurationProperties
        End Get
    End Property

    Public ReadOnly Property NvTable() As Dictionary(Of String, TableNetworkVariable)
        Get
            Return m_NvTable
        End Get
    End Property

    Public ReadOnly Property CpTable() As Dictionary(Of String, TableConfigurationProperty)
        Get
            Return m_CpTable
        End Get
    End Property

    Public Property FirmwareXmlBuilder() As XmlFirmwareManager
        Get
            Return m_FirmwareXmlBuilder
        End Get
        Set(ByVal value As XmlFirmwareManager)
            m_FirmwareXmlBuilder = value
        End Set
    End Property

    Public Property XmlFilePath() As String
        Get
            Return m_XmlFilePath
        End Get
        Set(ByVal value As String)
            m_XmlFilePath = value
        End Set
    End Property

    Public Property XifFile() As XifFile
        Get
            Return m_XifFile
        End Get
        Set(ByVal value As XifFile)
            m_XifFile = value
        End Set
    End Property

    Public Property XifBuilder() As XifBuilder
        Get
            Return m_XifBuilder
        End Get
        Set(ByVal value As XifBuilder)
            m_XifBuilder = value
        End Set
    End Property

    Public Property ShortStackDevBuilder() As ShortStackDevBuilder
        Get
            Return m_ShortStackDevBuilder
        End Get
        Set(ByVal value As ShortStackDevBuilder)
            m_ShortStackDevBuilder = value
        End Set
    End Property

    Public ReadOnly Property XmlSource() As String
        Get
            Return m_XmlSource
        End Get
    End Property

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Reads the file at the given path and always initializes with sorting enabled.
    ''' </summary>
    Sub New(ByVal xmlFilePath As String)
        Me.XmlFilePath = xmlFilePath
        LoadXmlFromFile(Me.XmlFilePath)
        InitializeData(True)
    End Sub

    ''' <summary>
    ''' With loadXml True, xml is the XML text itself. Otherwise it is treated as a file path and
    ''' read from disk, and a missing file leaves XmlSource empty.
    ''' </summary>
    Sub New(ByVal xml As String, loadXml As Boolean, sorting As Boolean)

        If loadXml Then
            m_XmlSource = xml
        Else
            XmlFilePath = xml
            LoadXmlFromFile(XmlFilePath)
        End If
        InitializeData(sorting)
    End Sub


#End Region

#Region "Public methods"

    Private Sub InitializeData(sorting As Boolean)
        ' Without source text no builders are created, so XifBuilder, XifFile,
        ' ShortStackDevBuilder and FirmwareXmlBuilder stay Nothing.
        If String.IsNullOrEmpty(XmlSource) Then Return

        ' The builders are created together, and only on the first call. A later call keeps the
        ' existing instances and ignores the new sorting value.
        If XifBuilder Is Nothing Then
            XifBuilder = New XifBuilder(Me, sorting)
            XifFile = New XifFile()
            ShortStackDevBuilder = New ShortStackDevBuilder(Me)
            FirmwareXmlBuilder = New XmlFirmwareManager(Me)

        End If
    End Sub

    Private Sub LoadXmlFromFile(path As String)
        ' An empty path or a missing file returns silently and leaves m_XmlSource unchanged, so
        ' the caller gets no error here.
        If (String.IsNullOrEmpty(path)) Then Return
        If Not File.Exists(path) Then
            Return
        End If
        m_XmlSource = File.ReadAllText(path)
    End Sub

    ''' <summary>
    ''' Empties the collections and resets the builders, but keeps the same instances, so the
    ''' manager can be reused without reconstruction.
    ''' </summary>
    Public Sub Clear()
        ConfigurationProperties.Clear()
        NvTable.Clear()
        LonMarkObjects.Clear()
        NetworkVariables.Clear()
        CpTable.Clear()
        XifFile.Clear()
        XifBuilder.Clear()
        ShortStackDevBuilder.Clear()
    End Sub

    ''' <summary>
    ''' this loads the source xml file supplied in fileName
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub LoadXmlSource(fileName As String)
        ' Any exception, including the one thrown when the read fails, is logged through
        ' ErrorManager and not rethrown. A caller can detect failure only through
        ' LoadedFromFirmwareXml or the log.
        Try

            If Not FirmwareXmlBuilder.ReadSourceXml(fileName) Then
                Throw New Exception(String.Format("Failed to load the xml file '{0}'", fileName))
            End If
            LoadedFromFirmwareXml = True
            ' Replaces the contents of the builder's LonMark object list and the XIF file's
            ' message tag list with this manager's lists. The copies are separate list instances.
            FillObject(Of LonMarkObject)(LonMarkObjects, XifBuilder.LonMarkObjects)
            FillObject(Of MessageTag)(MessageTags, XifFile.MessageTags)

            ' These run after the source is read, so the encoded input and output buffer sizes
            ' reflect the XifFile values at that point.
            ShortStackDevBuilder.AppOutputBufferSize = Tools.BufferSizeEncoding(XifFile.ApplicationOutputBufferSize)
            ShortStackDevBuilder.AppInputBufferSize = Tools.BufferSizeEncoding(XifFile.ApplicationInputBufferSize)
        Catch ex As Exception
            ErrorManager.LogError(New Exception(String.Format("An error occurred while reading xml file '{0}'. The error was:", fileName), ex))
        End Try
    End Sub

    Public Function LoadXmlTemplate() As Boolean
        ' Passes the in-memory XML text, not a file path, together with an empty second argument,
        ' and returns the builder's success flag.
        Return XifBuilder.ReadXmlTemplateFile(XmlSource, String.Empty)
    End Function

    ''' <summary>
    ''' Clears target before copying, so repeated loads do not duplicate entries. Elements are added
    ''' in source order, and if source and target were the same list the result would be empty.
    ''' </summary>
    Private Sub FillObject(Of T)(ByVal source As List(Of T), ByVal target As List(Of T))
        target.Clear()
        For Each obj As T In source
            target.Add(obj)

        Next
    End Sub

    ''' <summary>
    ''' For example, proj\Dev.xml gives proj\Dev_Fmw.Xml, proj\Dev_Gfx.Xml,
    ''' proj\ShortStackDev_Dev.c, proj\ShortStackDev_Dev.h and proj\Dev.xif. A name with no
    ''' directory gives bare file names, which resolve against the current directory.
    ''' </summary>
    Public Function MakeFileNames(ByVal xmlFileName As String) As Boolean
        If String.IsNullOrEmpty(xmlFileName) Then Return False

        Dim filePrefix As String
        Dim directory As String = Path.GetDirectoryName(xmlFileName)
        filePrefix = Path.GetFileNameWithoutExtension(xmlFileName)
        XmlFirmwareFileName = Path.Combine(directory, filePrefix & "_Fmw.Xml")
        XmlTemplateFileName = Path.Combine(directory, filePrefix & "_Gfx.Xml")
        CFileName = Path.Combine(directory, String.Format("ShortStackDev_{0}.c", filePrefix))
        HFileName = Path.Combine(directory, String.Format("ShortStackDev_{0}.h", filePrefix))
        XifFileName = Path.Combine(directory, filePrefix & ".xif")
        Return True
    End Function

    Public Sub Build()

        ' All three texts are generated before any file is written, so an exception during
        ' generation leaves every output untouched.
        Dim cData As Byte() = System.Text.Encoding.UTF8.GetBytes(ShortStackDevBuilder.BuildShortStackDevCFile())
        Dim hData As Byte()
        Dim xifData As Byte() = System.Text.Encoding.UTF8.GetBytes(XifBuilder.BuildXifFile())
        hData = System.Text.Encoding.UTF8.GetBytes(ShortStackDevBuilder.BuildShortStackDevHFile())

        ' Each output is skipped when its name is empty. The names stay empty until MakeFileNames
        ' runs or the properties are set.
        If Not String.IsNullOrEmpty(CFileName) Then
            SaveFile(cData, CFileName)
        End If
        If Not String.IsNullOrEmpty(HFileName) Then
            SaveFile(hData, HFileName)
        End If
        If Not String.IsNullOrEmpty(XifFileName) Then
            SaveFile(xifData, XifFileName)
        End If
        If Not String.IsNullOrEmpty(XmlFirmwareFileName) Then
            FirmwareXmlBuilder.WriteFirmwareXml(XmlFirmwareFileName)
        End If
        ' The template builder runs last, after the XIF file has been saved, and is given that XIF
        ' path. It therefore needs both names set.
        If Not String.IsNullOrEmpty(XmlTemplateFileName) AndAlso Not String.IsNullOrEmpty(XifFileName) Then
            Dim xb As New XmlTemplateBuilder(XifFileName, XmlTemplateFileName)
            xb.WriteAXSlotNames = False
            xb.Build()
        End If
    End Sub

    Private Function SaveFile(ByVal data As Byte(), ByVal filename As String) As Boolean
        ' Open the existent file or create a new file.
        Dim fileAccess As FileAccess
        ' CreateNew is used for a new file, and an existing file is opened with Truncate, which
        ' needs write access, so its old contents are discarded before writing.
        Dim filemode As FileMode = System.IO.FileMode.CreateNew
        fileAccess = FileAccess.Write

        If File.Exists(filename) Then
            filemode = FileMode.Truncate
            fileAccess = FileAccess.ReadWrite
        End If

        ' IO exceptions are not caught here and pass up through Build. The method returns True
        ' whenever it completes.
        Using fs As New System.IO.FileStream(filename, filemode, fileAccess)
            fs.Write(data, 0, data.Length)
            fs.Close()
        End Using
        Return True
    End Function


#End Region

End Class
End Namespace
