Imports System.Text
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Network.Data.Lon.Xif
Imports Braretix.Shared
Imports Braretix.Shared.Encryption
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Tools
Imports System.IO

Namespace Lon.Xif
''' <summary>
''' Class to build the shortstackdev file
''' </summary>
''' <remarks></remarks>
Public Class ShortStackDevBuilder
    ''' <summary>
    ''' The beginning section to define a new enum
    ''' </summary>
    ''' <remarks></remarks>
    Private Const EnumBegin As String = "LON_ENUM_BEGIN"
    ''' <summary>
    ''' The ending section to define a new enum
    ''' </summary>
    ''' <remarks></remarks>
    Private Const EnumEnd As String = "LON_ENUM_END"
    ''' <summary>
    ''' The beginning section to define a new structure
    ''' </summary>
    ''' <remarks></remarks>
    Private Const StructBegin As String = "LON_STRUCT_BEGIN"
    ''' <summary>
    ''' The ending section to define a new structure
    ''' </summary>
    ''' <remarks></remarks>
    Private Const StructEnd As String = "LON_STRUCT_END"

#Region "Include Files"
    ''' <summary>
    ''' The global header files to be included in any c file
    ''' </summary>
    ''' <remarks></remarks>
    Private ReadOnly GlobalIncludes() As String = New String() _
                                          {"stddef"}
    ''' <summary>
    ''' The local header files to be included in shortstackdev.h file
    ''' </summary>
    ''' <remarks></remarks>
    Private ReadOnly LocalIncludesInHFile() As String = New String() _
                                          {"Define", _
                                           "LonPlatform", _
                                           "LonNvTypes", _
                                           "LonCpTypes"}
    ''' <summary>
    ''' The local header files to be included in shortstackdev.c file
    ''' </summary>
    ''' <remarks></remarks>
    Private ReadOnly LocalIncludesInCFile() As String = New String() _
                                          {"Define", _
                                           "Config", _
                                           "ShortStackDev", _
                                           "ShortStackApi"}
#End Region
    ''' <summary>
    ''' The line template to be used when declaring a new struct or enum
    ''' </summary>
    ''' <remarks></remarks>
    Private Const TypeTemplate As String = "typedef TypeBegin(Name)NewLineOpenDefNewLineContentNewLineCloseDef TypeEnd(Name);NewLineNewLine"
    ''' <summary>
    ''' The line template to be used when declaring a new value in enum
    ''' </summary>
    ''' <remarks></remarks>
    Private Const EnumMemberTemplate As String = "NewLineTabName = Value"
    ''' <summary>
    ''' The line template to be used when declaring a new value in struct
    ''' </summary>
    ''' <remarks></remarks>
    Private Const StructMemberTemplate As String = "NewLineTabName Value; Comment"
    ''' <summary>
    ''' The HFile format notation
    ''' </summary>
    ''' <remarks></remarks>
    Private Const HFileFormat As String = "#include {0}{1}.h{2}{3}"

    ''' <summary>
    ''' Communication default parameters
    ''' </summary>
    ''' <remarks></remarks>
    Private ReadOnly CommunicationParameters() As Byte = {&H37, &H2E, &H16, &H9, &H1A, &H2B, 44, 0, 4, 0, 252, 0, 0, 0, 0, 0}
    ''' <summary>
    ''' The persistent nv header value.
    ''' Depending on the shortstack version. It cannot be less than 12
    ''' </summary>
    ''' <remarks></remarks>
    Private m_NvsPersistent As Integer = 12
    ''' <summary>
    ''' The m_NetworkVariables dictionary gather array variable definitions into one key.
    ''' It permits to access a variable by its name. If the variable is an array, use the base name as key.
    ''' The base name of [19] array yPointCalib is yPointCalib[]
    ''' </summary>
    ''' <remarks></remarks>
    Private m_NetworkVariables As New Dictionary(Of String, List(Of NetworkVariable))
    ''' <summary>
    ''' The m_ConfigurationProperties dictionary lists the configuration properties and their associated files
    ''' </summary>
    ''' <remarks></remarks>
    Private m_ConfigurationProperties As New Dictionary(Of Integer, List(Of ConfigurationProperty))
    ''' <summary>
    ''' Hold the length of the c file sections
    ''' </summary>
    ''' <remarks></remarks>
    Private m_Size() As Integer
    ''' <summary>
    ''' The si data array
    ''' </summary>
    ''' <remarks></remarks>
    Private m_SiData As Byte()
    ''' <summary>
    ''' The communication parameter array
    ''' </summary>
    ''' <remarks></remarks>
    Private m_AppData As Byte()
    ''' <summary>
    ''' The template array
    ''' </summary>
    ''' <remarks></remarks>
    Private m_TemplateData As Byte()
    ''' <summary>
    ''' Local C Header files.
    ''' This list will be displayed in the c file
    ''' </summary>
    ''' <remarks></remarks>
    Private m_LocalCHeaderFiles As New List(Of String)
    ''' <summary>
    ''' Global C header files
    ''' This list will be displayed in the c file
    ''' </summary>
    ''' <remarks></remarks>
    Private m_GlobalCHeaderFiles As New List(Of String)
    ''' <summary>
    ''' Local H Header Files.
    ''' This list will be displayed in the h file
    ''' </summary>
    ''' <remarks></remarks>
    Private m_LocalHHeaderFiles As New List(Of String)
    ''' <summary>
    ''' Global H Header Files
    ''' This list will be displayed in the h file
    ''' </summary>
    ''' <remarks></remarks>
    Private m_GlobalHHeaderFiles As New List(Of String)

    ''' <summary>
    ''' The XifManager instance to manage the settings of the xif file
    ''' </summary>
    ''' <remarks></remarks>
    Private m_XifManager As XifManager
    ''' <summary>
    ''' The h file's Line of the shortstackdev file
    ''' </summary>
    ''' <remarks></remarks>
    Private m_HFileLine As Line

    ''' <summary>
    ''' Gets the LonFile type
    ''' The key is the index of the file index.
    ''' </summary>
    ''' <remarks></remarks>
    Private m_FileTypes As New Dictionary(Of Integer, String)

    ''' <summary>
    ''' Gets the file definitions.
    ''' The first element identifies the file type (Template, ValueFile, program, backup...)
    ''' The Second element is the pointer of the file
    ''' The third element is the size of the file
    ''' </summary>
    ''' <remarks></remarks>
    Private m_FileDirectory As New List(Of String())
#Region "Property"
    Public ReadOnly Property FileTypes() As Dictionary(Of Integer, String)
        Get
            Return m_FileTypes
        End Get
    End Property
    Public ReadOnly Property FileDirectory() As List(Of String())
        Get
            Return m_FileDirectory
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the Line associated to the shortstack dev data
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property HFileLine() As Line
        Get
            Return m_HFileLine
        End Get
        Set(ByVal value As Line)
            m_HFileLine = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the XifManager instance
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property XifManager() As XifManager
        Get
            Return m_XifManager
        End Get
        Set(ByVal value As XifManager)
            m_XifManager = value
        End Set
    End Property
    Friend ReadOnly Property GlobalHHeaderFiles() As List(Of String)
        Get
            Return m_GlobalHHeaderFiles
        End Get
    End Property
    Friend ReadOnly Property LocalHHeaderFiles() As List(Of String)
        Get
            Return m_LocalHHeaderFiles
        End Get
    End Property

    Friend ReadOnly Property GlobalCHeaderFiles() As List(Of String)
        Get
            Return m_GlobalCHeaderFiles
        End Get
    End Property

    Friend ReadOnly Property LocalCHeaderFiles() As List(Of String)
        Get
            Return m_LocalCHeaderFiles
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the template data array
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Property TemplateData() As Byte()
        Get
            Return m_TemplateData
        End Get
        Set(ByVal value As Byte())
            m_TemplateData = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the Si data array
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Property SiData() As Byte()
        Get
            Return m_SiData
        End Get
        Set(ByVal value As Byte())
            m_SiData = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the Application data array
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Property AppData() As Byte()
        Get
            Return m_AppData
        End Get
        Set(ByVal value As Byte())
            m_AppData = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the arrays sizes
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Property Size() As Integer()
        Get
            Return m_Size
        End Get
        Set(ByVal value As Integer())
            m_Size = value
        End Set
    End Property

    ''' <summary>
    ''' Gets the cp list sort by file type
    ''' </summary>
    ''' <param name="index"></param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Default ReadOnly Property ConfigurationProperties( _
                       ByVal index As ConfigurationPropertyFileIndex) _
                         As List(Of ConfigurationProperty)
        Get
            Return m_ConfigurationProperties(index)
        End Get
    End Property

    ''' <summary>
    ''' Gets the dictionary of nv definitions sorted by their names
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property NetworkVariables() _
           As Dictionary(Of String, List(Of NetworkVariable))
        Get
            Return m_NetworkVariables
        End Get
    End Property
    ''' <summary>
    ''' Gets or sets the persistent nv number
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property NvsPersistent() As Integer
        Get
            Return m_NvsPersistent
        End Get
        Set(ByVal value As Integer)
            m_NvsPersistent = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets a boolean value that indicates whether a read only file is writable
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ReadOnlyFileWritable() As Boolean
        Get
            Return HFileLine.Value(6) > 0
        End Get
        Set(ByVal value As Boolean)
            HFileLine.Value(6) = IIf(value, 1, 0)
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the application initialization message size
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property AppInitMessageSize() As Integer
        Get
            Return CInt(HFileLine.Value(13))
        End Get
        Set(ByVal value As Integer)
            HFileLine.Value(13) = value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the maximum number of nv update in one message
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property InitMessageMaxNumber() As Integer
        Get
            Return CInt(HFileLine.Value(14))
        End Get
        Set(ByVal value As Integer)
            HFileLine.Value(14) = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the nv escape code
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property NvEscapeCode() As Integer
        Get
            Return CInt(HFileLine.Value(15))
        End Get
        Set(ByVal value As Integer)
            HFileLine.Value(15) = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets a boolean value that indicates whether the DMF is enabled
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property DmfEnabled() As Boolean
        Get
            Return HFileLine.Value(12) > 0
        End Get
        Set(ByVal value As Boolean)
            HFileLine.Value(12) = IIf(value, 1, 0)
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the file access Window Size
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property DmfAccessWindowSize() As Integer
        Get
            Return CInt(HFileLine.Value(11))
        End Get
        Set(ByVal value As Integer)
            HFileLine.Value(11) = value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets a boolean value that indicates whether the app messages are enabled
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property AppMessages() As Boolean
        Get
            Return HFileLine.Value(9) > 0
        End Get
        Set(ByVal value As Boolean)
            HFileLine.Value(9) = IIf(value, 1, 0)
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets a boolean value that indicates whether the utilities functions are enabled
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property UtilityFunctions() As Boolean
        Get
            Return HFileLine.Value(10) > 0
        End Get
        Set(ByVal value As Boolean)
            HFileLine.Value(10) = IIf(value, 1, 0)
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets a boolean value that indicates whether the query functions are enabled
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property QueryFunction() As Boolean
        Get
            Return HFileLine.Value(7) > 0
        End Get
        Set(ByVal value As Boolean)
            HFileLine.Value(7) = IIf(value, 1, 0)
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets a boolean value that indicates whether the update functions are enabled
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property UpdateFunction() As Boolean
        Get
            Return HFileLine.Value(8) > 0
        End Get
        Set(ByVal value As Boolean)
            HFileLine.Value(8) = IIf(value, 1, 0)
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the ISI enabled
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property IsiEnabled() As Byte
        Get
            Return CByte(HFileLine.Value(2))
        End Get
        Set(ByVal value As Byte)
            HFileLine.Value(2) = value And &H20
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the device signature
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Signature() As UInt16
        Get
            Return CUShort(HFileLine.Value(4))
        End Get
        Set(ByVal value As UInt16)
            HFileLine.Value(4) = value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the application outputbuffer size
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property AppOutputBufferSize() As Integer
        Get
            Return HFileLine.Value(0)
        End Get
        Set(ByVal value As Integer)
            HFileLine.Value(0) = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the application inputbuffer size
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property AppInputBufferSize() As Integer
        Get
            Return HFileLine.Value(1)
        End Get
        Set(ByVal value As Integer)
            HFileLine.Value(1) = value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the service pin timer
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ServicePinTimer() As Byte
        Get
            Return CByte(HFileLine.Value(3))
        End Get
        Set(ByVal value As Byte)
            HFileLine.Value(3) = value And &H1F
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the explicit address value
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ExplicitAddress() As Byte
        Get
            Return CByte(HFileLine.Value(5))
        End Get
        Set(ByVal value As Byte)
            HFileLine.Value(5) = value And &H20
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the device preferences
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Preferences() As Byte
        Get
            Return ExplicitAddress Or ServicePinTimer
        End Get
        Set(ByVal value As Byte)
            ExplicitAddress = value
            ServicePinTimer = value
        End Set
    End Property

#End Region

    Public Sub New(ByVal value As XifManager)
        Me.XifManager = value

        'This method will fill all the default shortstack header
        FillDefaultIncludesFiles()
        'This method will fill all the default file types
        SetDefaultFileTypes()
        'This method will fill all the lon file definitions
        SetDefaultFiles()
        HFileLine = New LineType(New LinkTypeAttribute(0, "Config", GetType(HFile)))
    End Sub

    Private Sub FillDefaultIncludesFiles()
        For Each item In GlobalIncludes
            GlobalCHeaderFiles.Add(item)
            GlobalHHeaderFiles.Add(item)
        Next
        For Each item In LocalIncludesInHFile
            LocalHHeaderFiles.Add(item)
        Next
        For Each item In LocalIncludesInCFile
            LocalCHeaderFiles.Add(item)
        Next
    End Sub

    Private Sub SetDefaultFileTypes()
        For Each item As LonFileType In [Enum].GetValues(GetType(LonFileType))
            FileTypes.Add(item, item.ToString)
        Next
    End Sub
    ''' <summary>
    ''' Sets the file definitions
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetDefaultFiles()
        'Add the template file
        FileDirectory.Add(New String() {"templateFile", _
                                        "sizeof(lonTemplateFile)", _
                                        LonFileType.LonTemplateFileType.ToString, _
                                        "lonTemplateFile"})

        'Add the variable read write file variable
        FileDirectory.Add(New String() {"rwValues", _
                                        "sizeof(LonWriteableValueFile)", _
                                        LonFileType.LonValueFileType.ToString, _
                                        "LON_RW_VALUE_FILE_BASE_ADDRESS"})

        'Add the variable read only file variable
        FileDirectory.Add(New String() {"roValues", _
                                        "sizeof(LonReadOnlyValueFile)", _
                                        LonFileType.LonValueFileType.ToString, _
                                        "&LonReadOnlyValueRamFile"})

        'Add the program variable
        FileDirectory.Add(New String() {"Program", _
                                        "sizeof(TGFXCodeConfiguration)", _
                                        LonFileType.LonProgramFileType.ToString, _
                                        "&(((TAllConfiguration*)CONFIGURATION_BASE_ADDRESS)->Program)"})

        'Add the configuration variable
        FileDirectory.Add(New String() {"ConfigFile", _
                                        "CONFIGURATION_SIZE", _
                                        LonFileType.LonConfigurationFileType.ToString, _
                                        "CONFIGURATION_BASE_ADDRESS"})
        'Add the backup variable
        FileDirectory.Add(New String() {"BackupFile", _
                                        "PRJT_BACKUP_SIZE", _
                                        LonFileType.LonBackupFileType.ToString, _
                                        "PRJT_BACKUP_BASE_ADDRESS"})
        'Add the Micro Server firmware variable
        FileDirectory.Add(New String() {"MnFirmware", _
                                        "UPDATE_FIRMWARE_SIZE", _
                                        LonFileType.LonFirmwareUpgradeFileType.ToString, _
                                        "UPDATE_FIRMWARE_BASE_ADDRESS"})

        'Add the ShortStack Product firmware variable
        FileDirectory.Add(New String() {"SSFirmware", _
                                        "SMART_FIRMWARE_SIZE", _
                                        LonFileType.LonFirmwareUpgradeFileType.ToString, _
                                        "SMART_FIRMWARE_BASE_ADDRESS"})

        'Add the x50 Product Firmware variable
        FileDirectory.Add(New String() {"x50Firmware", _
                                        "X50_FIRMWARE_SIZE", _
                                        LonFileType.LonFirmwareUpgradeFileType.ToString, _
                                        "X50_FIRMWARE_BASE_ADDRESS"})

        'Add the bitmap file variable
        FileDirectory.Add(New String() {"BitmapFile", _
                                        "X50_IMAGES_SIZE", _
                                        LonFileType.LonBitmapFileType.ToString, _
                                        "X50_IMAGES_BASE_ADDRESS"})
    End Sub

    Public Function BuildShortStackDevHFile() As String
        Try
            'Build the file with some standard defines
            Dim Content As String = GetFileStructure(GetFileHeaderComment("H"), _
                                                     "H", _
                                                      GlobalHHeaderFiles, _
                                                      LocalHHeaderFiles)

            'create the objects list with type information. 
            'For the device source xml file, the list must be taken from conf properties collection in the devicetypes.
            Dim ObjectList As String = String.Empty
            Dim AliasList = SearchAlias()

            ObjectList += WriteIndexes()

            ObjectList += GetVariableDefinitions()

            'write some utilities functions to give access to nv and msgtag helper functions
            ObjectList += GetUtilities()

            'write the enumerations and structures
            ObjectList += GetDescriptions()

            'Build the nv cp type list from the xifdocument
            ObjectList += GetObjectListWithTypeInfo(AliasList)

            ''''print macro helper.
            ObjectList += GetMacros()

            Return String.Format(Content, ObjectList)

        Catch ex As Exception
            ErrorManager.LogError(New Exception(String.Format("An error occurred while building h file. The error was:"), ex))
        End Try

        Return String.Empty
    End Function

    Private Function WriteIndexes() As String
        Dim Output As String = String.Empty

        Output += WriteVariableIndexes(GetNetworkVariableIndex)
        Output += GetMacro("LON_PERSISTENT_NVS", GetPersistentNvNumber, "")
        Output += WriteMessageTagIndices(GetMessageTagIndex)

        Return Output
    End Function

    Private Function GetObjectListWithTypeInfo(ByVal aliasList As Dictionary(Of String, List(Of ConfigurationProperty))) As String
        Dim Output As String = String.Empty

        Output += WriteVariables()
        Output += GetLonWriteableValueFile(aliasList)
        Output += GetLonReadOnlyValueFile(aliasList)
        Return Output
    End Function

    Private Function GetVariableDefinitions() As String
        Dim Output As String = String.Empty


        Signature = GetSignatures()

        Output += GetAppBufferSize()
        Output += GetIsiEnabled()
        Output += GetExplicitAddress()
        Output += GetProgramIdDefinition()
        Output += GetFunctionDefinition()
        Output += GetAppMessageDefinition()
        Output += GetWindowAccessSizeDefinition()

        Return Output
    End Function

    ''' <summary>
    ''' Gets the definitions of enum and struct
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetDescriptions() As String
        Dim Output As String = String.Empty

        'This method will give all the description of the lonnvdescription struct
        Output += GetNvDescription()

        Output += GetStructDescription()

        'This method will give all the extern declaration od the si, app, nv, mt tables
        Output += GetConstants()
        Return Output
    End Function

    Private Function GetPersistentNvNumber() As Integer
        Dim Count As Integer = 0
        Dim List As List(Of NetworkVariable)

        If XifManager.LoadedFromFirmwareXml Then
            List = XifManager.NetworkVariables
        Else
            List = XifManager.XifFile.NetworkVariables
        End If

        For Each nv In List
            If nv.IsConfigurationProperty Then
                Count += 1
            End If
        Next

        Return Count
    End Function
    ''' <summary>
    ''' Instantiates dictionary which stores the cp list that uses the same aliases
    ''' Used to sort the matching cp declaration files into a specific nci file
    ''' </summary>
    ''' <remarks></remarks>
    Private Function SearchAlias() As Dictionary(Of String, List(Of ConfigurationProperty))
        Dim AliasList As New Dictionary(Of String, List(Of ConfigurationProperty))

        For Each cp In XifManager.CpTable.Values

            If String.IsNullOrEmpty(cp.Alias) Then
                Continue For
            End If

            If AliasList.ContainsKey(cp.Alias) = False Then
                AliasList.Add(cp.Alias, New List(Of ConfigurationProperty))
            End If

            AliasList(cp.Alias).Add(cp)

        Next
        Return AliasList
    End Function

    ''' <summary>
    ''' Instantiates You must call fillsourcesdefinitions() first
    '''  You must call GetFetchCpReference() first
    ''' </summary>
    ''' <remarks></remarks>
    Public Function BuildShortStackDevCFile() As String
        Try
            'Builds the file with some standard defines
            Dim Content As String = GetFileStructure(GetFileHeaderComment("C"), _
                                                     "C", _
                                                     GlobalCHeaderFiles, _
                                                     LocalCHeaderFiles)

            Dim ShortStackData As String = String.Empty

            InitializeCFile()
            Dim NvValues As String = WriteDefaultValues()

            ShortStackData += NvValues

            'template data comes from cp declaration
            ShortStackData += GetTemplateFileData()

            ShortStackData += GetCFileDirectory()

            ShortStackData += GetSIDataTable()

            ShortStackData += GetAppInitData()

            ShortStackData += GetNvTable(NetworkVariables)

            ShortStackData += GetMtTable()

            ShortStackData += GetMothods()

            'Builds the full file with its header and data.
            Return String.Format(Content, ShortStackData)

        Catch ex As Exception
            ErrorManager.LogError(New Exception(String.Format("An error occurred while building c file. The error was:"), ex))
        End Try

        Return String.Empty
    End Function

    ''' <summary>
    ''' Instantiates You must call fillsourcesdefinitions() first
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitializeCFile()
        ''' Get all the network variables defined in the device
        FillNetworkVariables()

        'Gets the cp list sorted by file.
        'For the device architecture, the list contains the nci, rw, ro files because no structure has been built.
        'For the device source, the list is build upon each file
        FillConfigurationProperties()

        'This method will fill the m_size variable with the size of the definitions
        Size = GetFormatSize(NetworkVariables)
    End Sub

    Private Function WriteDefaultValues() As String
        Dim Output As String = String.Empty

        'This method will give the definitiosn of all the nv.
        Output += GetNetworkVariables(NetworkVariables)

        'This method will give the definitions of all the cp defined in the configuration and program file
        Output += GetWriteableCpDefaultValues(Me(ConfigurationPropertyFileIndex.ReadAndWrite))


        'This method will give the definitions of all the cp defined in the nci file. These cps have to stay in rom
        Output += GetReadOnlyCpDefaultValues(Me(ConfigurationPropertyFileIndex.ReadOnly))

        Return Output
    End Function

    ''' <summary>
    ''' Gets the file structure
    ''' </summary>
    ''' <param name="comment"></param>
    ''' <param name="ext"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetFileStructure(ByVal comment As String, _
                                      ByVal ext As String, _
                                      ByVal globalFiles As List(Of String), _
                                      ByVal localFiles As List(Of String)) As String

        Dim Content As String = "{5}#if !defined(DEFINED_SHORTSTACKDEV_{6}){0}" & _
                 "#define DEFINED_SHORTSTACKDEV_{6}{0}" & _
                 "{1}{2}{0}" & _
                 "#endif {3}{0}" & _
                 "{4}{0}"

        Return String.Format(Content, _
                             Environment.NewLine, _
                             WriteIncludedHFiles(globalFiles, localFiles), _
                             "{0}", _
                             GetLineComment(String.Format("defined(DEFINED_SHORTSTACKDEV_{0})", ext), 0), _
                             GetLineComment("end of file", 0), _
                             comment, _
                             ext)
    End Function

    ''' <summary>
    ''' Gets the file comment
    ''' </summary>
    ''' <param name="ext"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetFileHeaderComment(ByVal ext As String) As String
        Dim Comment As String = "/*                                                                           " & _
                                Environment.NewLine & _
                                " *   File: ShortStackDev.{3}                                                 " & _
                                Environment.NewLine & _
                                " *   Generated by Braretix Controls Interface Developer 1.0                   " & _
                                Environment.NewLine & _
                                " *                                                                           " & _
                                Environment.NewLine & _
                                " *   Created on {0}                                                          " & _
                                Environment.NewLine & _
                                " *   This file applies to the device with program ID {1}                     " & _
                                Environment.NewLine & _
                                " *                                                                           " & _
                                Environment.NewLine & _
                                " *   Copyright (c) {2}                                                       " & _
                                Environment.NewLine & _
                                " *   All rights reserved.                                                    " & _
                                Environment.NewLine & _
                                " *                                                                           " & _
                                Environment.NewLine & _
                                " *   This file is Example Software as defined in the Software                " & _
                                Environment.NewLine & _
                                " *   License Agreement that governs its use.                                 " & _
                                Environment.NewLine & _
                                " *                                                                           " & _
                                Environment.NewLine & _
                                " *   ECHELON MAKES NO REPRESENTATION, WARRANTY, OR CONDITION OF              " & _
                                Environment.NewLine & _
                                " *   ANY KIND, EXPRESS, IMPLIED, STATUTORY, OR OTHERWISE OR IN               " & _
                                Environment.NewLine & _
                                " *   ANY COMMUNICATION WITH YOU, INCLUDING, BUT NOT LIMITED TO,              " & _
                                Environment.NewLine & _
                                " *   ANY IMPLIED WARRANTIES OF MERCHANTABILITY, SATISFACTORY                 " & _
                                Environment.NewLine & _
                                " *   QUALITY, FITNESS FOR ANY PARTICULAR PURPOSE,                            " & _
                                Environment.NewLine & _
                                " *   NONINFRINGEMENT, AND THEIR EQUIVALENTS.                                 " & _
                                Environment.NewLine & _
                                " */                                                                          " & _
                                Environment.NewLine

        Return String.Format(Comment, _
                             DateTime.Now.ToString("ddd MMM dd HH:mm:ss yyyy"), _
                             XifManager.XifFile.ProgramId.ToString(FileScope.ManufacturerDeviceClassSubclassAndModel, True), _
                             "Braretix Controls Inc. " & DateTime.Now.ToString("yyyy"), _
                             ext.ToLower)
    End Function

    Private Function WriteIncludedHFiles(ByVal globalFiles As List(Of String), _
                                         ByVal localFiles As List(Of String)) As String
        Dim Output As String = String.Empty

        For Each item In globalFiles
            Output += String.Format(HFileFormat, "<", item, ">", Environment.NewLine)
        Next
        For Each item In localFiles
            Output += String.Format(HFileFormat, Chr(34), item, Chr(34), Environment.NewLine)
        Next

        Return String.Format("{0}{1}{0}", Environment.NewLine, Output)
    End Function

    ''' <summary>
    ''' Gets the var string
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function WriteVariableIndexes(ByVal items As Dictionary(Of String, String)) As String
        Dim Comment As String = "/*                                                                " & _
                         Environment.NewLine & _
                         " *  Enumeration: LonNvIndex                                        " & _
                         Environment.NewLine & _
                         " *  Network variable indices and count                             " & _
                         Environment.NewLine & _
                         " *                                                                 " & _
                         Environment.NewLine & _
                         " *  The NV index enumeration provides the index of a network       " & _
                         Environment.NewLine & _
                         " *  variable within the entire device. This index will most likely " & _
                         Environment.NewLine & _
                         " *  (but not necessarily) reflect the order of the NV declarations " & _
                         Environment.NewLine & _
                         " *  in this application. It will, however, always reflect the order" & _
                         Environment.NewLine & _
                         " *  in which the NV items were compiled by the NEURON C compiler.  " & _
                         Environment.NewLine & _
                         " */                                                                " & _
                         Environment.NewLine

        Return String.Format("{0}{1}", Comment, WriteEnumType("LonNvIndex", items, "LonNvCount"))
    End Function

    ''' <summary>
    ''' Gets the network variable index list
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetNetworkVariableIndex() As Dictionary(Of String, String)
        Dim Output As New Dictionary(Of String, String)
        Dim Index As Integer = 0
        Dim List As List(Of NetworkVariable)
        Dim Format As String
        For Each key In NetworkVariables.Keys
            List = NetworkVariables(key)

            If List Is Nothing OrElse List.Count = 0 Then
                Throw New Exception(String.Format("Nv list contains no member for the key {0}", key))
            End If
            'Get the typedef of the nv except for the array (using typedef suffix) and for the table (using custom number)
            Format = String.Format("LonNvIndex{0}", GetCapitalName(IIf(IsTreatedAsArray(List), key & "__{0}", key)))

            For counter = 0 To List.Count - 1
                Output.Add(String.Format(Format, counter + 1), Index)
                Index += 1
            Next
        Next

        Return Output
    End Function

    Private Function IsTreatedAsArray(ByVal list As List(Of NetworkVariable)) As Boolean
        If list.Count > 1 Then
            Return True
        Else
            Dim Nv = list(0)
            If Nv.Table IsNot Nothing Then
                Return Nv.Table.Array > 0
            End If
            If TypeOf (Nv) Is TableNetworkVariable Then
                Return CType(Nv, TableNetworkVariable).Array > 0
            End If
        End If
        Return False
    End Function

    Private Function GetMessageTagIndex() As Dictionary(Of String, String)
        Dim Output As New Dictionary(Of String, String)
        Dim Index As Integer = 0
        For Each item In XifManager.XifFile.MessageTags
            Output.Add(String.Format("LonMtIndex{0}", GetCapitalName(item.Name)), Index)
            Index += 1
        Next
        Return Output
    End Function

    ''' <summary>
    ''' Gets the message tag indices
    ''' </summary>
    ''' <param name="items"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function WriteMessageTagIndices(ByVal items As Dictionary(Of String, String)) As String
        Dim Comment As String = "/*                                                                   " & _
                         Environment.NewLine & _
                         " *  Enumeration: LonMtIndex                                          " & _
                         Environment.NewLine & _
                         " *  Message tag indices and count                                    " & _
                         Environment.NewLine & _
                         " *                                                                   " & _
                         Environment.NewLine & _
                         " *  The MT index enumeration provides the index of a message         " & _
                         Environment.NewLine & _
                         " *  tag within the device. A message tag is a virtual concept        " & _
                         Environment.NewLine & _
                         " *  and has no variable declaration on the ShortStack host therefore." & _
                         Environment.NewLine & _
                         " */                                                                  " & _
                         Environment.NewLine

        Return String.Format("{0}{1}", Comment, WriteEnumType("LonMtIndex", items, "LonMtCount"))
    End Function
    ''' <summary>
    ''' Gets the enum definition
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function WriteEnumType(ByVal name As String, ByVal items As Dictionary(Of String, String), ByVal ParamArray countName As String()) As String
        Dim EnumMember As String = Conversion(EnumMemberTemplate, _
                                        New String() _
                                    {"Tab", _
                                     "Name", _
                                     "Value", _
                                     "NewLine"}, _
                                     New String() _
                                    {"{0}", _
                                     "{1}", _
                                     "{2}", _
                                     "{3}"})
        Dim Content As String = String.Empty
        Dim Sep As String = String.Empty
        If Not items Is Nothing AndAlso _
           Not items.Count = 0 AndAlso _
           Not String.IsNullOrEmpty(name) Then
            'Max length
            Dim MaxLength As Integer = GetMaxSize(items.Keys)

            For Each Item In items.Keys
                Content += String.Format(EnumMember, _
                                         vbTab, _
                                         GetStringWithFixedLength(MaxLength, Item, " "c), _
                                         items(Item), _
                                         Sep)
                'Change the separator
                Sep = "," & Environment.NewLine
            Next

            If countName.Length > 0 Then
                Content += String.Format(EnumMember, _
                                         vbTab, _
                                         countName(0), _
                                         items.Count, _
                                         Sep)
            End If
        End If

        Return String.Format(GetTypeTemplate, _
                             name, _
                             Environment.NewLine, _
                             Content, _
                             "{", _
                             "}", _
                             EnumBegin, _
                             EnumEnd _
                             )
    End Function

    Private Function GetMaxSize(ByVal list As IEnumerable(Of String)) As Integer
        Dim Max As Integer = 0
        For Each item In list
            Max = Math.Max(Max, item.Length)

        Next

        Return Max
    End Function

    Private Function Conversion(ByVal base As String, ByVal word As String(), ByVal replaceString As String()) As String
        For counter = 0 To word.Length - 1
            base = base.Replace(word(counter), replaceString(counter))
        Next

        Return base
    End Function
    Public Sub Clear()
        GlobalCHeaderFiles.Clear()
        GlobalHHeaderFiles.Clear()

        LocalCHeaderFiles.Clear()
        LocalHHeaderFiles.Clear()

    End Sub
    ''' <summary>
    ''' Gets the typedef of the struct
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetStructDescription() As String

        Dim Comment As String = "/*                                                                " & _
                                Environment.NewLine & _
                                " *  Message Tag Table Type Definition                             " & _
                                Environment.NewLine & _
                                " *  See the declaration of the MT table for more details (if any) " & _
                                Environment.NewLine & _
                                " */                                                               " & _
                                Environment.NewLine

        Dim MsgTrg As String = "typedef LonBool LonMtDescription;"

        Dim LengthMember As String = String.Empty

        Dim MemberLength As Integer = "volatile void* const pData".Length + 1

        Dim DescriptionTemplate As String = "typedef struct{0}" & _
                                      "{1}{0}" & _
                                      "{2}{3}" & _
                                      "LonNvDescription;{0}"

        LengthMember += String.Format("{3}{0} {1}{2}", _
                                      GetStringWithFixedLength(MemberLength, "volatile void* const pData;", " "c), _
                                      GetLineComment("pointer to network variable data", 0), _
                                      Environment.NewLine, _
                                      vbTab)

        LengthMember += String.Format("{3}{0} {1}{2}", _
                                      GetStringWithFixedLength(MemberLength, "LonByte DeclaredSize;", " "c), _
                                      GetLineComment("declared, initial and maximum size", 0), _
                                      Environment.NewLine, _
                                      vbTab)

        LengthMember += String.Format("{3}{0} {1}{2}", _
                                      GetStringWithFixedLength(MemberLength, "LonByte Attributes;", " "c), _
                                      GetLineComment("See macro definitions above", 0), _
                                      Environment.NewLine, _
                                      vbTab)

        Dim StructItem As String = String.Format(DescriptionTemplate, _
                                                    Environment.NewLine, _
                                                    "{", _
                                                    LengthMember, _
                                                    "}")

        Return String.Format("{1}{0}{2}{0}{3}{0}{0}", Environment.NewLine, StructItem, Comment, MsgTrg)
    End Function
    ''' <summary>
    ''' Gets the extern declaration
    ''' 
    ''' Returns the prototypes of the access functions to the data of si, nv, mt, app
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetConstants() As String
        Dim Comment As String = "/*                                                                " & _
                                Environment.NewLine & _
                                " *  Prototypes for access functions:                              " & _
                                Environment.NewLine & _
                                " *  The functions are defined in ShortStackDev.c and used by the  " & _
                                Environment.NewLine & _
                                " *  ShortStack API to access data provided within ShortStackDev.c." & _
                                Environment.NewLine & _
                                " */                                                               " & _
                                Environment.NewLine
        Dim Output As String = String.Empty
        Output += String.Format("extern const {0}; {1}", "LonByte* LonGetSiData(unsigned* pLength)", Environment.NewLine)
        Output += String.Format("extern const {0}; {1}", "LonByte* LonGetAppInitData(void)", Environment.NewLine)
        Output += String.Format("extern const {0}; {1}", "LonNvDescription* const LonGetNvTable(void)", Environment.NewLine)
        Output += String.Format("extern const {0}; {1}", "LonMtDescription* const LonGetMtTable(void)", Environment.NewLine)

        Return String.Format("{0}{1}{2}", Comment, Output, Environment.NewLine)
    End Function

    Private Function WriteConstant(ByVal name As String, ByVal value As String, ByVal comment As String) As String
        Return String.Format("#define {0} {1} {2}", name, value, GetLineComment(comment, 0))
    End Function
    ''' <summary>
    ''' Gets the nv variable table
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function WriteVariables() As String
        Dim Comment As String = "/*" & Environment.NewLine & _
                                " *  Network Variables " & Environment.NewLine & _
                                " *  The device's network variables are being specified here." & Environment.NewLine & _
                                " *  Note that the actual network variables are being implemented" & Environment.NewLine & _
                                " *  in ShortStackDev.c. The following list of ""extern""" & Environment.NewLine & _
                                " *  specifications is provided to allow other C language modules" & Environment.NewLine & _
                                " *  access to these network variables." & Environment.NewLine & _
                                " */"
        Dim Variables As String = String.Empty
        Dim List As List(Of NetworkVariable)
        Dim Value As String
        Dim Typedef As String
        For Each key In NetworkVariables.Keys
            List = NetworkVariables(key)
            Dim Nv = List(0)

            Value = String.Format(String.Format("{0}{1}", key, IIf(IsTreatedAsArray(List), "[{0}]", "")), List.Count)

            Typedef = GetNvFormatName(Nv)

            If String.IsNullOrEmpty(Typedef) Then
                Throw New Exception(String.Format("the nv {0} don't have a default value type definition", Nv.Name))
            End If

            Comment += String.Format("{0}extern {1}{2} {3};", _
                                        Environment.NewLine, _
                                        IIf(Nv.Direction = NetworkVariableDirection.Input, "volatile ", ""), _
                                        Typedef, _
                                        Value)
        Next

        Return String.Format("{0}{1}{1}", Comment, Environment.NewLine)
    End Function

    Private Function GetNvFormatName(ByVal nv As NetworkVariable) As String
        Dim InfoFormat = GetNvFormatInfo(nv)
        If InfoFormat IsNot Nothing Then
            Return InfoFormat.TypeName
        End If

        Return String.Empty

    End Function

    Private Function GetNvFormatInfo(ByVal nv As NetworkVariable) As TypeFormatInfo


        If nv.IsConfigurationProperty Then
            Return nv.ConfigurationProperty.Format
        Else

            If nv.ChangeableType Then
                If nv.Table IsNot Nothing Then
                    Return nv.Table.DefaultValueFormat
                End If
                If TypeOf (nv) Is TableNetworkVariable Then
                    Return CType(nv, TableNetworkVariable).DefaultValueFormat
                End If

                'First check that the length of "default value format" is the same of length
                If nv.Format.TypeRootNode.NodeInfo.Size = nv.MaxLength Then
                    Return nv.Format
                Else
                    Return XifManager.FirmwareXmlBuilder.GetDefaultValueTypeByLength(nv.MaxLength, _
                                                         ProgramIdInfo.Empty, _
                                                         FileScope.Standard, _
                                                         TypeTreeSource.NetworkVariable)
                End If
            End If
            Return nv.Format
        End If
    End Function

    Private Function WriteCpWithTypeStructure(ByVal aliasList As Dictionary(Of String, List(Of ConfigurationProperty)), ByVal name As String, ByVal ParamArray value() As ConfigurationPropertyType) As String
        ''' The variable is of type LonWriteableValueFile, which is defined in LonCpTypes.h. 
        ''' LonWriteableValueFile is a Lon file whose format is defined based on the
        ''' cp_family declarations in the model file for this application. 
        Dim TypeLine As String = GetTypeLineTemplate()
        Return String.Format(GetTypeTemplate, name, Environment.NewLine, _
                                    XifManager.XifBuilder.GetCpWithTypeStructure(value, aliasList), _
                                    "{", "}", _
                                    StructBegin, _
                                    StructEnd _
                                    )
    End Function

    Private Function GetTypeLineTemplate() As String
        Return Conversion(StructMemberTemplate, _
                                       New String() _
                                   {"Tab", _
                                    "Name", _
                                    "Value", _
                                    "NewLine", _
                                   "Comment"}, _
                                    New String() _
                                   {"{0}", _
                                    "{1}", _
                                    "{2}", _
                                    "{3}", _
                                    "{4}"})
    End Function

    Private Function GetTypeTemplate() As String
        Return Conversion(TypeTemplate, _
                                       New String() _
                                   {"Name", _
                                    "NewLine", _
                                    "Content", _
                                    "OpenDef", _
                                    "CloseDef", _
                                    "TypeBegin", _
                                    "TypeEnd"}, _
                                    New String() _
                                   {"{0}", _
                                    "{1}", _
                                    "{2}", _
                                    "{3}", _
                                    "{4}", _
                                    "{5}", _
                                    "{6}"})
    End Function
    ''' <summary>
    ''' Gets the lonwrite able and read only file structure
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetLonWriteableValueFile(ByVal aliasList As Dictionary(Of String, List(Of ConfigurationProperty))) As String
        Dim Comment As String = "/*                                                                  " & _
                                Environment.NewLine & _
                                " *  Type: LonWriteableValueFile                                     " & _
                                Environment.NewLine & _
                                "                                                                    " & _
                                Environment.NewLine & _
                                " *  The modifiable configuration parameter value file.              " & _
                                Environment.NewLine & _
                                " *                                                                  " & _
                                Environment.NewLine & _
                                " *  Note the actual value file is implemented in ShortStackDev.c;   " & _
                                Environment.NewLine & _
                                " *  see there for additional notes.                                 " & _
                                Environment.NewLine & _
                                " *  Also note that the initializer data is shown here, as opposed   " & _
                                Environment.NewLine & _
                                " *  to the location of instantiation in ShortStackDev.c, to better  " & _
                                Environment.NewLine & _
                                " *  illustrate the relation between the individual initializer      " & _
                                Environment.NewLine & _
                                " *  and the respective member of the file structure.                " & _
                                Environment.NewLine & _
                                " */                                                                 " & _
                                Environment.NewLine

        Dim WrValueFile As String = String.Format("{0}{1}", "extern const LonWriteableValueFile* const pLonWriteableValueFile;", _
                                                  Environment.NewLine & Environment.NewLine) + _
                                    String.Format("{0}{1}", "extern const LonWriteableValueFile lonWriteableValueFileDefault;", _
                                                  "")

        Return String.Format("{0}{1}{2}{3}{3}", _
                             Comment, _
                             WriteCpWithTypeStructure(aliasList, "LonWriteableValueFile", ConfigurationPropertyType.Variable, ConfigurationPropertyType.Object, ConfigurationPropertyType.Device), _
                             WrValueFile, _
                             Environment.NewLine)
    End Function
    Private Function GetLonReadOnlyValueFile(ByVal aliasList As Dictionary(Of String, List(Of ConfigurationProperty))) As String
        Dim Comment As String = "/*                                                                           " & _
                                Environment.NewLine & _
                                " *  Type: LonReadOnlyValueFile                                               " & _
                                Environment.NewLine & _
                                "                                                                             " & _
                                Environment.NewLine & _
                                " *  The read-only configuration parameter value file                         " & _
                                Environment.NewLine & _
                                " *                                                                           " & _
                                Environment.NewLine & _
                                " *  Note the actual value file is implemented in ShortStackDev.c;            " & _
                                Environment.NewLine & _
                                " *  see there for additional notes.                                          " & _
                                Environment.NewLine & _
                                " *  Also note that the initializer data is shown here, as opposed            " & _
                                Environment.NewLine & _
                                " *  to the location of instantiation in ShortStackDev.c, to better           " & _
                                Environment.NewLine & _
                                " *  illustrate the relation between the individual initializer               " & _
                                Environment.NewLine & _
                                " *  and the respective member of the file structure.                         " & _
                                Environment.NewLine & _
                                " *                                                                           " & _
                                Environment.NewLine & _
                                " *  When implementing modifiable device-specific configuration properties in " & _
                                Environment.NewLine & _
                                " *  files, you should set the LON_READONLY_FILE_IS_WRITEABLE macro to one.   " & _
                                Environment.NewLine & _
                                " *  This allows placing the read-only value file in writeable memory.        " & _
                                Environment.NewLine & _
                                " */                                                                          " & _
                                Environment.NewLine

        Dim Content As String = String.Format("{0}{1}{2}{3}{4}{5}{6}{7}{8}{9}{10}{11}{12}{13}{14}{15}{16}",
                                              "#if LON_READONLY_FILE_IS_WRITEABLE                                               ", Environment.NewLine, _
                                              "#   define LON_READONLY_FILE_STORAGE_TYPE                                        ", Environment.NewLine, _
                                              "#else                                                                            ", Environment.NewLine, _
                                              "#   define LON_READONLY_FILE_STORAGE_TYPE const                                  ", Environment.NewLine, _
                                              "#endif /* LON_READONLY_FILE_IS_WRITEABLE */                                      ", Environment.NewLine, _
                                              "                                                                                 ", Environment.NewLine, _
                                              "extern LonReadOnlyValueFile LonReadOnlyValueRamFile;", Environment.NewLine, _
                                              Environment.NewLine, _
                                              "extern LON_READONLY_FILE_STORAGE_TYPE LonReadOnlyValueFile lonReadOnlyValueFileDefault;", Environment.NewLine _
                                              )
        Return String.Format("{0}{1}{2}{3}{4}", _
                     Comment, _
                     String.Format("#define LON_READONLY_FILE_IS_WRITEABLE {0}{1}{1}", IIf(ReadOnlyFileWritable, 1, 0), Environment.NewLine), _
                    WriteCpWithTypeStructure(aliasList, "LonReadOnlyValueFile", ConfigurationPropertyType.VariableReadOnly, ConfigurationPropertyType.ObjectReadOnly, ConfigurationPropertyType.DeviceReadOnly), _
                    Content, _
                    Environment.NewLine)
    End Function
    Private Function GetLineComment(ByVal value As String, ByVal spaceLength As Integer) As String
        Dim Spaces As String = ""

        If spaceLength > 0 Then
            Spaces = GetStringWithFixedLength(spaceLength, " ", " "c)
        End If

        If String.IsNullOrEmpty(value) Then
            Return String.Empty
        End If

        Return String.Format("{3}{0}{1} {2} {1}{0}", "/", "*", value, Spaces)

    End Function

    Private Function GetNetworkVariables(ByVal items As Dictionary(Of String, List(Of NetworkVariable))) As Object
        Dim Length As Integer = Size(2) + 1
        Dim Comment As String = "/*                                                                    " & _
                                 Environment.NewLine & _
                                 " *  Network Variables                                                 " & _
                                 Environment.NewLine & _
                                 " *  The device's network variables are being declared here.           " & _
                                 Environment.NewLine & _
                                 " *  Input network variables are automatically updated by the          " & _
                                 Environment.NewLine & _
                                 " *  ShortStack API, with the help of the network variable definitions " & _
                                 Environment.NewLine & _
                                 " *  table and the LonEventHandler function. The application receives  " & _
                                 Environment.NewLine & _
                                 " *  notification through the LonNvUpdateOccurred callback.            " & _
                                 Environment.NewLine & _
                                 " *  Output network variables must be written to by the application,   " & _
                                 Environment.NewLine & _
                                 " *  just like any other global variable may be written to. For        " & _
                                 Environment.NewLine & _
                                 " *  output network variables, the application must also call the      " & _
                                 Environment.NewLine & _
                                 " *  LonPropagateNv() API function to submit the updated output        " & _
                                 Environment.NewLine & _
                                 " *  network variable data to the ShortStack Micro Server.             " & _
                                 Environment.NewLine & _
                                 " */                                                                   " & _
                                 Environment.NewLine

        Dim str As String = String.Empty

        For Each key In items.Keys
            str += String.Format("{0}{1}{2} {3}{4} {5}{6}{6}", GetVariableArgs(items(key), key, Length))
        Next


        Return String.Format("{1}{0}{2}", Environment.NewLine, Comment, str)
    End Function

    Private Function GetVariableArgs(ByVal list As List(Of NetworkVariable), ByVal baseName As String, ByVal size As Integer) As String()
        Dim VarType As String
        Dim Name As String
        Dim Coments As String
        Dim Start As Integer
        Dim End1 As Integer
        Dim SemiColon As String
        Dim Nv = list(0)

        Name = baseName
        Start = "volatile /* changeable_type */  ".Length + size
        SemiColon = IIf(IsWithDefaultValue(Nv), "", ";")
        
        If list.Count > 1 Then
            Name += String.Format("[{0}]{1}", list.Count, SemiColon)
            Coments = String.Format("sd_string(""{0}"" ... ""{1}"")", Nv.GetSelfDocumentationText(False), list(list.Count - 1).GetSelfDocumentationText(False))
        ElseIf IsTreatedAsArray(list) Then
            Name += String.Format("[{0}]{1}", list.Count, SemiColon)
            Coments = String.Format("sd_string(""{0}"")", Nv.GetSelfDocumentationText(False))
        Else
            Name += SemiColon
            Coments = String.Format("sd_string(""{0}"")", Nv.GetSelfDocumentationText(False))
        End If

        'Get the typedef of the nv except for the array (using typedef suffix) and for the table (using custom number)
        VarType = String.Empty
        VarType = GetNvFormatName(Nv)

        If String.IsNullOrEmpty(VarType) Then
            Throw New Exception(String.Format("the nv {0} don't have a default value type that matches the max length property.", Nv.Name))
        End If



        VarType = GetStringWithFixedLength(size, VarType + " " + Name, " "c)

        '- the configuration field: 
        '   if Nv, [volatile ] <formatname> [0]
        '   if Cp then /* <cpName> */ 
        '- the declaration field:
        '   if Cp, <VarType> <VarName> = {...};
        '   else <VarType> <VarName>;
        '- the self doc field: 
        '    /* sd_string( ... ) */
        Dim Method As String() = New String() {IIf(Nv.Direction = NetworkVariableDirection.Input, "volatile ", String.Empty), _
                                                      String.Empty, _
                                                      VarType, _
                                                      "", _
                                                      String.Empty, _
                                                      String.Empty, _
                                                      Environment.NewLine _
                                                     }
        If Nv.IsConfigurationProperty Then
            'add configuration field
            Method(1) = GetLineComment("cp", 0) & " "
            'add declaration field
            Method(4) = GetDefaultValues(Nv.ConfigurationProperty) + ";"
            Method(2) = Method(2).Trim()
        Else
            'add declaration field
            Method(4) = GetNvDefaultValues(list)

            If Not String.IsNullOrEmpty(Method(4)) Then
                Method(2) = Method(2).Trim(";"c, " "c)
            End If

        End If

        If Nv.ChangeableType Then
            'add configuration field
            Method(1) = GetLineComment("changeable_type", 0) & " "
        End If

        'add self doc
        Dim Length As Integer = 0
        For i = 0 To 4
            Length += Method(i).Length
        Next
        Method(5) = GetLineComment(Coments, Start - Length)

        Return Method
    End Function

    Private Function IsWithDefaultValue(ByVal nv As NetworkVariable) As Boolean
        If Not nv.IsConfigurationProperty AndAlso String.IsNullOrEmpty(nv.RawValue) Then
            Return False
        End If

        Return True
    End Function
    ''' <summary>
    ''' Gets default values for configuration property 
    ''' </summary>
    ''' <param name="value"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetDefaultValues(ByVal value As ConfigurationProperty) As String
        Dim Format = GetCpFormatInfo(value)

        If Format Is Nothing Then
            Throw New Exception(String.Format("The type format was not found for the cp '{0}'!", value.Name))
        End If

        Return String.Format("= {0}", GetTableStruct(Format.TypeRootNode, GetCpDefaultValues(value), 0))

    End Function

    ''' <summary>
    ''' Gets default values for a network variable 
    ''' </summary>
    ''' <param name="items"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetNvDefaultValues(ByVal items As List(Of NetworkVariable)) As String
        Dim Output As String = String.Empty
        Dim Separator As String = String.Empty
        For Each Nv In items
            Dim FormatTypeInfo = GetNvFormatInfo(Nv)

            If String.IsNullOrEmpty(Nv.Value) AndAlso String.IsNullOrEmpty(Nv.RawValue) Then
                If String.IsNullOrEmpty(Output) Then
                    Return String.Empty
                Else
                    Throw New SyntaxErrorException(String.Format("Array network variables {0}[{1}] default values mismatch exception.", Nv.Name, Nv.Index))
                End If
            End If

            If FormatTypeInfo Is Nothing Then
                Throw New Exception(String.Format("The type format was not found for the nv '{0}' to write default values!", Nv.Name))
            End If

            Output = String.Format("{0}{1}{2}", Output, Separator, GetTableStruct(FormatTypeInfo.TypeRootNode, GetRawValue(Nv.Format, FormatTypeInfo), 0))
            Separator = ", "
        Next

        If String.IsNullOrEmpty(Output) Then
            Return String.Empty
        End If

        Return String.Format("= {0}{1}{2};", _
                              IIf(items.Count > 1, "{", String.Empty), _
                              Output, _
                              IIf(items.Count > 1, "}", String.Empty))

    End Function
    Private Function GetRawValue(ByVal valueTypeInfo As TypeFormatInfo, ByVal lengthInfo As TypeFormatInfo) As Byte()
        Dim TypeLength As Integer = lengthInfo.TypeRootNode.NodeInfo.Size
        Dim DefaultTypeLength As Integer = valueTypeInfo.TypeRootNode.NodeInfo.Size

        If DefaultTypeLength > TypeLength Then
            Throw New Exception(String.Format("The default type size {0} is greater than the length type size {1}!", _
                                              DefaultTypeLength, _
                                              TypeLength))
        End If
        Dim Output(TypeLength - 1) As Byte

        For counter = 0 To DefaultTypeLength - 1
            Output(counter) = valueTypeInfo.TypeRootNode.RawValue(counter)
        Next
        
        For counter = DefaultTypeLength To TypeLength - 1
            Output(counter) = 0
        Next

        Return Output
    End Function

    Private Function GetWriteableCpDefaultValues(ByVal items As List(Of ConfigurationProperty)) As String
        Dim Comment As String = "/*                                                                                                       " & _
                                Environment.NewLine & _
                                " *  Write-enabled configuration parameter data can be written to                                         " & _
                                Environment.NewLine & _
                                " *  by the local application and by network tools.                                                       " & _
                                Environment.NewLine & _
                                " *  To allow a network tool to read or write the configuration                                           " & _
                                Environment.NewLine & _
                                " *  parameter files, either the LonTalk File Transfer Protocol                                           " & _
                                Environment.NewLine & _
                                " *  must be supported with the implementation of a suitable FTP                                          " & _
                                Environment.NewLine & _
                                " *  server implemention on the Shortstack host device, or the                                            " & _
                                Environment.NewLine & _
                                " *  direct memory file (DMF) technique must be used. Note DMF                                            " & _
                                Environment.NewLine & _
                                " *  requires a suitable Micro Server, and is limited to files                                            " & _
                                Environment.NewLine & _
                                " *  with no more than LON_DMF_WINDOW_SIZE bytes of total data,                                           " & _
                                Environment.NewLine & _
                                " *  including the file directory.                                                                        " & _
                                Environment.NewLine & _
                                " *  Note that configuration parameter data must be stored in                                             " & _
                                Environment.NewLine & _
                                " *  persistent, non volatile, storage. You must provide such                                             " & _
                                Environment.NewLine & _
                                " *  storage, move data from or to that storage area as needed,                                           " & _
                                Environment.NewLine & _
                                " *  and take required steps to ensure that data's integrity.                                             " & _
                                Environment.NewLine & _
                                " *  See ShortStackDev.h for the type definition of LonWriteableValueFile,                                " & _
                                Environment.NewLine & _
                                " *  as well as for initial (default) values.                                                             " & _
                                Environment.NewLine & _
                                " *                                                                                                       " & _
                                Environment.NewLine & _
                                " *  Writable configuration parameter value file                                                          " & _
                                Environment.NewLine & _
                                " */                                                                                                      " & _
                                Environment.NewLine & _
                                "//============================================================================                           " & _
                                Environment.NewLine & _
                                "// NOTE: This is declared ""const"" in order to force the linker to place                                " & _
                                Environment.NewLine & _
                                "// it in FLASH memory. It cannot be written the way normal RAM is, so we                                 " & _
                                Environment.NewLine & _
                                "// must use the functions in FlashModule.c to write the data. We must                                    " & _
                                Environment.NewLine & _
                                "// also ensure this writeable data does not share a flash page with the                                  " & _
                                Environment.NewLine & _
                                "// previous data or code - otherwise, writing to the first portion of                                    " & _
                                Environment.NewLine & _
                                "// this data structure would temporarily erase all the data on the page,                                 " & _
                                Environment.NewLine & _
                                "// including the code or data. The program may need to access that code                                  " & _
                                Environment.NewLine & _
                                "// or data, so we can't risk erasing it, even temporarily. To avoid this                                 " & _
                                Environment.NewLine & _
                                "// problem, we force this structure to align on a flash page boundary.                                   " & _
                                Environment.NewLine & _
                                "//============================================================================                           " & _
                                Environment.NewLine & _
                                "                                                                                                         " & _
                                Environment.NewLine & _
                                "//LonWriteableValueFile is define at a specific address to be outside the memory range of the application" & _
                                Environment.NewLine & _
                                "//The original structure could be define as a default buffer to initialize CPs                           " & _
                                Environment.NewLine

        Dim StardardValues As String = "const LonWriteableValueFile* const pLonWriteableValueFile = (LonWriteableValueFile*)LON_RW_VALUE_FILE_BASE_ADDRESS;"

        Return String.Format("{1}{0}{2}{0}const LonWriteableValueFile lonWriteableValueFileDefault = {3}{0}{4}{5};{0}{0}", _
                             Environment.NewLine, _
                             Comment, _
                             StardardValues, _
                             "{", _
                             GetValueFileData(items), _
                             "}")

    End Function
    ''' <summary>
    ''' Gets the default values for all cps stored in the different lon files (rw, ro, program, backup...)
    ''' </summary>
    ''' <param name="items">The cp list of the file (rw / ro / program)</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetValueFileData(ByVal items As List(Of ConfigurationProperty)) As String
        Dim Output As String = String.Empty
        Dim ArrayCpList As New Dictionary(Of String, List(Of TableConfigurationProperty))

        If items Is Nothing OrElse items.Count = 0 Then
            Return String.Empty
        End If

        If TypeOf items(0) Is TableConfigurationProperty Then


            Dim Cp As TableConfigurationProperty

            For Each item In items

                Cp = CType(item, TableConfigurationProperty)

                If String.IsNullOrEmpty(Cp.Alias) Then

                    ArrayCpList.Add(Cp.CFileName, New List(Of TableConfigurationProperty))
                    ArrayCpList(Cp.CFileName).Add(Cp)

                Else
                    If ArrayCpList.ContainsKey(Cp.Alias) = False Then
                        ArrayCpList.Add(Cp.Alias, New List(Of TableConfigurationProperty))
                    End If
                    ArrayCpList(Cp.Alias).Add(Cp)
                End If
            Next

            Dim SortedArrayCpList As New SortedDictionary(Of String, List(Of TableConfigurationProperty))
            For Each CpList In ArrayCpList.Values
                If SortedArrayCpList.ContainsKey(CpList(0).SortValue) Then
                    Throw New Exception(String.Format("Two cp have the same key {0} - {1} - {2}", _
                                                      CpList(0).SortValue, _
                                                      CpList(0).CFileName, _
                                                      SortedArrayCpList(CpList(0).SortValue)(0).CFileName))
                End If
                SortedArrayCpList.Add(CpList(0).SortValue, CpList)
            Next

            For Each List In SortedArrayCpList.Values

                If List.Count > 1 Then
                    Dim ItemText As String = String.Empty


                    For Each child As ConfigurationProperty In List
                        ItemText += GetItemValueDataWithDimension(child)
                    Next

                    Dim Value = ItemText.LastIndexOf(",")
                    ItemText = "{" & ItemText.Substring(0, Value) & "}," & Environment.NewLine
                    Output += ItemText.Replace("{" & vbTab, vbTab & "{")

                Else
                    Output += GetItemValueData(List(0))
                End If
            Next

        Else
            For Each item In items

                Output += GetItemValueData(item)

            Next
        End If

        Return Output
    End Function

    Private Function GetItemValueData(ByVal item As ConfigurationProperty) As String
        Dim Output As String = String.Empty
        If TypeOf item Is TableConfigurationProperty AndAlso _
            item.Shared = False AndAlso _
            item.ConfigurationProperties.Count > 1 Then

            Dim Temp As String = String.Empty

            For Each child In item.ConfigurationProperties
                Temp += GetItemValueDataWithDimension(child)
            Next

            Dim Value = Temp.LastIndexOf(",")
            Temp = "{" & Temp.Substring(0, Value) & "}," & Environment.NewLine
            Output += Temp.Replace("{" & vbTab, vbTab & "{")
            
        Else
            Output += GetItemValueDataWithDimension(item)
        End If
        Return Output
    End Function

    Private Function GetItemValueDataWithDimension(ByVal item As ConfigurationProperty) As String
        Dim tabSize As Integer = 0
        Dim Format = GetCpFormatInfo(item)

        If Format Is Nothing Then
            Throw New Exception(String.Format("The type format was not found for the cp '{0}'!", item.Name))
        End If

        If item.Dimension > 1 Then
            Dim ArrayList(item.Dimension - 1) As String
            For Each child In item.Elements
                ArrayList(tabSize) = GetTableStruct(Format.TypeRootNode, GetCpDefaultValues(child), 0)
                tabSize += 1
            Next

            Return String.Format("{0}{1}{2}{3},{4}", vbTab, "{", String.Join("," & Environment.NewLine & vbTab, ArrayList), "}", Environment.NewLine)
        Else
            Return String.Format("{1}{2}{3}{4},{0}", _
                                 Environment.NewLine, _
                                 vbTab, _
                                 "", _
                                 GetTableStruct(Format.TypeRootNode, GetCpDefaultValues(item), 0), _
                                 "")
        End If
    End Function

    Private Function GetCpDefaultValues(ByVal item As ConfigurationProperty) As Byte()
        If item.Table IsNot Nothing Then
            Return item.DefaultValues
        End If

        If TypeOf item Is TableConfigurationProperty Then
            Return CType(item, TableConfigurationProperty).Items(0).DefaultValues
        End If

        Return item.DefaultValues
    End Function

    Private Function GetCpFormatInfo(ByVal cp As ConfigurationProperty) As TypeFormatInfo
        If cp.Inherited Then
            Dim Nv As NetworkVariable = cp.Parent
            If Nv Is Nothing Then
                If TypeOf cp Is TableConfigurationProperty Then
                    Throw New Exception(String.Format("The cp table {0} has no reference!", _
                                                      CType(cp, TableConfigurationProperty).CFileName))
                ElseIf cp.Table IsNot Nothing Then
                    Throw New Exception(String.Format("The cp table {0} has no reference!", _
                                                      cp.Table.CFileName))
                End If
            End If

            Return GetNvFormatInfo(Nv)
        End If
        Return cp.Format

    End Function

    Private Function GetReadOnlyCpDefaultValues(ByVal items As List(Of ConfigurationProperty)) As String
        Dim Comment As String = "/*                                                                                                       " & _
                                Environment.NewLine & _
                                " *  Read-only configuration parameter data can not be modified,                                          " & _
                                Environment.NewLine & _
                                " *  and are typically used to accommodate compile-time constant                                          " & _
                                Environment.NewLine & _
                                " *  values such as a device's version information.                                                       " & _
                                Environment.NewLine & _
                                " *  In order to create a constant configuration parameter,                                               " & _
                                Environment.NewLine & _
                                " *  you must declare the cp_family NEURON C model file as                                                " & _
                                Environment.NewLine & _
                                " *  'const'. Please refer to the LonMark Interoperability                                                " & _
                                Environment.NewLine & _
                                " *  Guidelines and the Neuron C Programmer's Guide for more.                                             " & _
                                Environment.NewLine & _
                                " *  See ShortStackDev.h for the type definition of LonReadOnlyValueFile,                                 " & _
                                Environment.NewLine & _
                                " *  as well as for initializer data.                                                                     " & _
                                Environment.NewLine & _
                                " *                                                                                                       " & _
                                Environment.NewLine & _
                                " *  Read-only configuration parameter value file                                                         " & _
                                Environment.NewLine & _
                                " */                                                                                                      " & _
                                Environment.NewLine & _
                                "//============================================================================                           " & _
                                Environment.NewLine & _
                                "// NOTE: This is declared ""const"" in order to force the linker to place it                             " & _
                                Environment.NewLine & _
                                "// in FLASH memory. We must also ensure that this read-only data does not                                " & _
                                Environment.NewLine & _
                                "// share a flash page with the previous section, which is writeable data                                 " & _
                                Environment.NewLine & _
                                "// (declared above) - otherwise, writing to the last portion of the writable                             " & _
                                Environment.NewLine & _
                                "// data structure would temporarily erase all the data on that page, including                           " & _
                                Environment.NewLine & _
                                "// the start of this read-only data. The program may need to access this data,                           " & _
                                Environment.NewLine & _
                                "// so we can't risk erasing it, even temporarily. To avoid this problem, we                              " & _
                                Environment.NewLine & _
                                "// force this structure to align on a flash page boundary.                                               " & _
                                Environment.NewLine & _
                                "//============================================================================                           " & _
                                Environment.NewLine & _
                                "                                                                                                         " & _
                                Environment.NewLine & _
                                "//LonWriteableValueFile is define at a specific address to be outside the memory range of the application" & _
                                Environment.NewLine & _
                                "//The original structure could be define as a default buffer to initialize CPs                           " & _
                                Environment.NewLine & _
                                "                                                                                                         " & _
                                Environment.NewLine & _
                                "//const LonReadOnlyValueFile* LON_READONLY_FILE_STORAGE_TYPE pLonReadOnlyValueFile = (LonReadOnlyValueFile*)LON_RO_VALUE_FILE_BASE_ADDRESS;" & _
                                Environment.NewLine

        Return String.Format("{1}{0}{2}{0}LON_READONLY_FILE_STORAGE_TYPE LonReadOnlyValueFile lonReadOnlyValueFileDefault =  {3}{0}{4}{5};{0}{0}", _
                               Environment.NewLine, _
                               Comment, _
                               "LonReadOnlyValueFile LonReadOnlyValueRamFile;", _
                               "{", _
                               GetValueFileData(items), _
                               "}")

    End Function

    Private Function GetTemplateFileData() As String
        Dim Comment As String = "/*                  " & Environment.NewLine & _
                                 " *  CP template file" & Environment.NewLine & _
                                 " */                 " & Environment.NewLine

        Dim Content As String = String.Empty
        Dim Sep As String = """;"

        Dim cpTempalte As String() = XifManager.XifBuilder.GetCpTemplatesDefinition.Replace(Environment.NewLine, "¤").Replace("¤¤", "¤").Split("¤"c)

        m_TemplateData = Text.Encoding.UTF8.GetBytes(String.Join("", cpTempalte))

        For counter = (cpTempalte.Length - 1) To 0 Step -1
            If String.IsNullOrEmpty(cpTempalte(counter)) Then
                Continue For
            End If


            Content = String.Format("{2}{0}{3}{1}{4}", cpTempalte(counter), Environment.NewLine, vbTab, Sep, Content)
            Sep = """ \"

        Next

        Return String.Format("{1}const char lonTemplateFile[] = \{0}{2}{0}", Environment.NewLine, Comment, Content)
    End Function

    Private Function GetMacros() As String
        Dim Comment As String = "/*                                                                         " & _
                                 Environment.NewLine & _
                                 " * Following are definitions related to the file directory, as created     " & _
                                 Environment.NewLine & _
                                 " * by the LonTalk Interface Developer. You can suppply your own definition " & _
                                 Environment.NewLine & _
                                 " * and implementation of the file directory type and structure. To do so,  " & _
                                 Environment.NewLine & _
                                 " * make sure to define the LON_FILEDIR_USER_DEFINED macro to disable LID's " & _
                                 Environment.NewLine & _
                                 " * own file directory definitions. When doing so, you are responsible for  " & _
                                 Environment.NewLine & _
                                 " * declaring a correct and compliant file directory, subject to the access " & _
                                 Environment.NewLine & _
                                 " * method chosen (FTP or DMF).                                             " & _
                                 Environment.NewLine & _
                                 " */                                                                        " & _
                                 Environment.NewLine

        Dim LinkDirectory As String = String.Empty

        LinkDirectory += GetTemplateFileIndex()

        LinkDirectory += GetReadWriteValueFileIndex()

        LinkDirectory += GetReadOnlyFileIndex()

        LinkDirectory += GetLonFileCount()

        LinkDirectory += GetFileDirectoryVersion()

        LinkDirectory += GetLonFileType()

        LinkDirectory += GetFileSizeType()

        LinkDirectory += GetFileDataPointer()

        LinkDirectory += GetFileDescription()


        LinkDirectory += GetFileDescriptor()

        LinkDirectory += GetFileRegister()

        LinkDirectory += GetFileDirectory()

        Return String.Format("{3}#ifndef LON_FILEDIR_USER_DEFINED{0}{0}{1}{0}#endif {2}{0}{0}", _
                              Environment.NewLine, _
                              LinkDirectory, _
                              GetLineComment("LON_FILEDIR_USER_DEFINED", 0), _
                              Comment)
    End Function

    Private Function GetTemplateFileIndex() As String
        Dim Comment As String = "/*                                                                         " & Environment.NewLine & _
                                " * Macro:   LON_TEMPLATE_FILE_INDEX                                        " & Environment.NewLine & _
                                " * Determines the index of the template file within the file directory.    " & Environment.NewLine & _
                                " *                                                                         " & Environment.NewLine & _
                                " * The template file index is fixed and must not be changed.               " & Environment.NewLine & _
                                " */                                                                        " & Environment.NewLine

        Return GetMacro("LON_TEMPLATE_FILE_INDEX", CStr(0), Comment)
    End Function

    Private Function GetReadWriteValueFileIndex() As String
        Dim Comment As String = "/*                                                                         " & Environment.NewLine & _
                                " * Macro:   LON_RW_VALUE_FILE_INDEX                                        " & Environment.NewLine & _
                                " * Determines the index of the r/w value file within the file directory.   " & Environment.NewLine & _
                                " *                                                                         " & Environment.NewLine & _
                                " * The index of the value file for modifyable configuration property values" & Environment.NewLine & _
                                " * is fixed to this value and must not be changed.                         " & Environment.NewLine & _
                                " */                                                                        " & Environment.NewLine

        Return GetMacro("LON_RW_VALUE_FILE_INDEX", CStr(1), Comment)
    End Function

    Private Function GetReadOnlyFileIndex() As String
        Dim Comment As String = "/*                                                                         " & Environment.NewLine & _
                                " * Macro:   LON_RO_VALUE_FILE_INDEX                                        " & Environment.NewLine & _
                                " * Determines the index of the r/o value file within the file directory.   " & Environment.NewLine & _
                                " *                                                                         " & Environment.NewLine & _
                                " * The index of the value file for read-only configuration property values " & Environment.NewLine & _
                                " * is fixed to this value and must not be changed.                         " & Environment.NewLine & _
                                " */                                                                        " & Environment.NewLine


        Return GetMacro("LON_RO_VALUE_FILE_INDEX", CStr(2), Comment)
    End Function
    Private Function GetLonFileCount() As String
        Dim Comment As String = "/*                                                                          " & Environment.NewLine & _
                                " * Macro:   LON_FILE_COUNT                                                  " & Environment.NewLine & _
                                " * Total number of files held in the file directory.                        " & Environment.NewLine & _
                                " *                                                                          " & Environment.NewLine & _
                                " * The LON_FILE_COUNT macro may be defined elsewhere, as it might be useful " & Environment.NewLine & _
                                " * when user-defined files are included with the file directory. Otherwise, " & Environment.NewLine & _
                                " * this macro will be defined to equal the value of the NUM_FILES macro, if " & Environment.NewLine & _
                                " * defined, or report 3 otherwise. The NUM_FILES macro may be defined in the" & Environment.NewLine & _
                                " * model file already, if NodeBuilder Code Wizard was used to create that   " & Environment.NewLine & _
                                " * model file.                                                              " & Environment.NewLine & _
                                " */                                                                         " & Environment.NewLine & _
                                "#ifndef LON_FILE_COUNT                                                      " & Environment.NewLine & _
                                "#   ifdef NUM_FILES                                                         " & Environment.NewLine & _
                                "#       define LON_FILE_COUNT    NUM_FILES                                  " & Environment.NewLine & _
                                "#   else                                                                    " & Environment.NewLine & _
                                "#       define LON_FILE_COUNT    {0}                                        " & Environment.NewLine & _
                                "#   endif                                                                   " & Environment.NewLine & _
                                "#endif                                                                      " & Environment.NewLine

        Return String.Format(Comment, FileDirectory.Count)
    End Function

    Private Function GetFileDirectoryVersion() As String
        Dim Comment As String = "/*                                                             " & Environment.NewLine & _
                                " * Macro: LON_FILE_DIRECTORY_VERSION                           " & Environment.NewLine & _
                                " * Denotes the format of the file directory                    " & Environment.NewLine & _
                                " *                                                             " & Environment.NewLine & _
                                " * The format number of the file directory must not be changed." & Environment.NewLine & _
                                " */                                                            " & Environment.NewLine

        Return GetMacro("LON_FILE_DIRECTORY_VERSION", "0x20", Comment)
    End Function

    Private Function GetLonFileType() As String
        Dim Comment As String = "/*                                                             " & Environment.NewLine & _
                                " * Enumeration: LonFileType                                    " & Environment.NewLine & _
                                " * Describes the type of a file reported by the file directory " & Environment.NewLine & _
                                " */                                                            " & Environment.NewLine
        Dim types As New Dictionary(Of String, String)

        For Each item In FileTypes.Keys
            types.Add(FileTypes(item), item.ToString)
        Next

        types.Add("LonFileTypes", FileTypes(FileTypes.Count))

        Return String.Format("{0}{1}", Comment, WriteEnumType("LonFileType", types))
    End Function

    Private Function GetFileSizeType() As String
        Dim Comment As String = "/*                                                                               " & Environment.NewLine & _
                                " * Macro: LON_FILE_SIZE_TYPE                                                     " & Environment.NewLine & _
                                " * Type of the file directoy's size variable held for each file                  " & Environment.NewLine & _
                                " *                                                                               " & Environment.NewLine & _
                                " * The LON_FILE_SIZE_TYPE macro defines the type of the ""size"" member of the   " & Environment.NewLine & _
                                " * file directory.                                                               " & Environment.NewLine & _
                                " * For Direct Memory Files, this type is LonWord, defined in LonPlatform.h.      " & Environment.NewLine & _
                                " * For use with your own FTP server, this type is size_t by default, but you     " & Environment.NewLine & _
                                " * may change this to a smaller type to reduce the directory's memory footprint, " & Environment.NewLine & _
                                " * if support for very large files is not required.                              " & Environment.NewLine & _
                                " */                                                                              " & Environment.NewLine
        Return GetMacro("LON_FILE_SIZE_TYPE", "size_t", Comment)
    End Function

    Private Function GetFileDataPointer() As String
        Dim Comment As String = "/*                                                                                  " & Environment.NewLine & _
                                " * Macro: LON_FILE_DATA_POINTER                                                     " & Environment.NewLine & _
                                " * Type of file data (value) pointer for unnamed files.                             " & Environment.NewLine & _
                                " *                                                                                  " & Environment.NewLine & _
                                " * This macro defines the type of the pointer to each file's data.                  " & Environment.NewLine & _
                                " * For use with Direct Memory Files, this type is LonWord, defined in LonPlatform.h." & Environment.NewLine & _
                                " * For use with your own FTP server, this is ""void* const"".                       " & Environment.NewLine & _
                                " */                                                                                 " & Environment.NewLine

        Return GetMacro("LON_FILE_DATA_POINTER", "void* const", Comment)
    End Function

    Private Function GetFileDescription() As String
        Dim Comment As String = "/*                                                                                        " & Environment.NewLine & _
                                " * Type: LonFtpFileDescription                                                           " & Environment.NewLine & _
                                " * Type of a file directory record for a named file                                      " & Environment.NewLine & _
                                " *                                                                                       " & Environment.NewLine & _
                                " * The <LON_REGISTER_FILE> macro uses this definition if you supply your own FTP         " & Environment.NewLine & _
                                " * server. For use with Direct Memory Files, <LonDmfFileDescription> is used.            " & Environment.NewLine & _
                                " */                                                                                      " & Environment.NewLine & _
                                "typedef LON_STRUCT_BEGIN(LonFtpFileDescription)                                          " & Environment.NewLine & _
                                "{                                                                                        " & Environment.NewLine & _
                                "    LON_STRUCT_NESTED_BEGIN(Descriptor)                                                  " & Environment.NewLine & _
                                "    {                                                                                    " & Environment.NewLine & _
                                "        const char* const     Info;                     /* file name */                  " & Environment.NewLine & _
                                "        LON_FILE_SIZE_TYPE    Size;                     /* file size (in bytes) */       " & Environment.NewLine & _
                                "        LonWord               Type;                     /* file type, use LonFileType */ " & Environment.NewLine & _
                                "    } LON_STRUCT_NESTED_END(Descriptor);                                                 " & Environment.NewLine & _
                                "    LON_FILE_DATA_POINTER     pData;                    /* file value pointer */         " & Environment.NewLine & _
                                "} LON_STRUCT_END(LonFtpFileDescription);                                                 " & Environment.NewLine & _
                                "                                                                                         " & Environment.NewLine & _
                                "/*                                                                                       " & Environment.NewLine & _
                                " * Type: LonDmfFileDescription                                                           " & Environment.NewLine & _
                                " * Type of a file directory record for a nameless file                                   " & Environment.NewLine & _
                                " *                                                                                       " & Environment.NewLine & _
                                " * The <LON_REGISTER_FILE> macro uses this definition for use with Direct                " & Environment.NewLine & _
                                " * Memory Files. For use with your own FTP server, see <LonFtpFileDescription>.          " & Environment.NewLine & _
                                " */                                                                                      " & Environment.NewLine & _
                                "typedef LON_STRUCT_BEGIN(LonDmfFileDescription)                                          " & Environment.NewLine & _
                                "{                                                                                        " & Environment.NewLine & _
                                "    LON_STRUCT_NESTED_BEGIN(Descriptor)                                                  " & Environment.NewLine & _
                                "    {                                                                                    " & Environment.NewLine & _
                                "        LON_FILE_SIZE_TYPE    Size;                     /* file size (in bytes) */       " & Environment.NewLine & _
                                "        LonWord               Type;                     /* file type, use LonFileType */ " & Environment.NewLine & _
                                "    } LON_STRUCT_NESTED_END(Descriptor);                                                 " & Environment.NewLine & _
                                "    LON_FILE_DATA_POINTER     pData;                    /* file value pointer */         " & Environment.NewLine & _
                                "} LON_STRUCT_END(LonDmfFileDescription);                                                 " & Environment.NewLine & _
                                Environment.NewLine

        Return Comment
    End Function

    Private Function GetFileDescriptor() As String
        Dim Comment As String = "/*                                                                                 " & Environment.NewLine & _
                                " * Macro: LON_FILE_DESCRIPTOR                                                      " & Environment.NewLine & _
                                " * Type of each file record in the file directory                                  " & Environment.NewLine & _
                                " *                                                                                 " & Environment.NewLine & _
                                " * The type declared with this macro is used to declare a file description record  " & Environment.NewLine & _
                                " * within the file directory. By default, and for use with DMF, this macro refers  " & Environment.NewLine & _
                                " * to a nameless file description structure, <LonUnnamedFileDescription>. You may  " & Environment.NewLine & _
                                " * change this to <LonNamedFileDescription> if you implement a LonWorks FTP server " & Environment.NewLine & _
                                " * that supports named files.                                                      " & Environment.NewLine & _
                                " * Note you must change the <LON_REGISTER_FILE> macro accordingly, when changing   " & Environment.NewLine & _
                                " * this macro.                                                                     " & Environment.NewLine & _
                                " */                                                                                " & Environment.NewLine

        Return GetMacro("LON_FILE_DESCRIPTOR", "LonFtpFileDescription", Comment)
    End Function

    Private Function GetFileRegister() As String

        Return "/*                                                                          " & Environment.NewLine & _
                                                    " * Macro: LON_REGISTER_FILE                                                        " & Environment.NewLine & _
                                                    " * Tool to add a file to the file directory's initializer                          " & Environment.NewLine & _
                                                    " *                                                                                 " & Environment.NewLine & _
                                                    " * This macro is used when creating the static initializer for the file directory. " & Environment.NewLine & _
                                                    " * By default, this macro supports unnamed files. You may change its definition to " & Environment.NewLine & _
                                                    " * support named files, but must remember also to change the <LON_FILE_DESCRIPTOR> " & Environment.NewLine & _
                                                    " * macro accordingly.                                                              " & Environment.NewLine & _
                                                    " * You must implement a LonWorks FTP server to use named files.                    " & Environment.NewLine & _
                                                    " */                                                                                " & Environment.NewLine & _
                                                    "#define LON_REGISTER_FTP_FILE(n,s,t,d)        \" & Environment.NewLine & _
                                                    "    { {n, (LON_FILE_SIZE_TYPE)(s), {(t)/256, (t)%256}}, (LON_FILE_DATA_POINTER)(d)}" & Environment.NewLine & _
                                                    "#define LON_REGISTER_DMF_FILE(s,t,d)        \" & Environment.NewLine & _
                                                    "    { {{(s)/256, (s)%256}, {(t)/256,(t)%256}}, {(d)/256, (d)%256}}                 " & Environment.NewLine & _
                                                    "#define LON_REGISTER_FILE(n,s,t,d)              \" & Environment.NewLine & _
                                                    "    LON_REGISTER_FTP_FILE(n,s,t,d)                                                 " & Environment.NewLine


    End Function

    Private Function GetFileDirectory() As String
        Dim Comment As String = "/*                                     " & Environment.NewLine & _
                                " * Type: LonFileDirectory              " & Environment.NewLine & _
                                " * Type of the file directory structure" & Environment.NewLine & _
                                " */                                    " & Environment.NewLine

        Dim TypeLine As String = GetTypeLineTemplate()

        Dim FileDirectoryDefinition As String = String.Empty

        Dim Variable As String = String.Format("{0}{1}", "extern const LonFileDirectory lonFileDirectory;", Environment.NewLine)



        FileDirectoryDefinition += String.Format(TypeLine, vbTab, "LonByte", "Version", Environment.NewLine, "")

        FileDirectoryDefinition += String.Format(TypeLine, vbTab, "LonByte", "FileCount", Environment.NewLine, "")

        FileDirectoryDefinition += String.Format(TypeLine, vbTab, "LON_FILE_DESCRIPTOR", "File[LON_FILE_COUNT]", Environment.NewLine, "")


        FileDirectoryDefinition = String.Format(GetTypeTemplate, "LonFileDirectory", Environment.NewLine, FileDirectoryDefinition, "{", "}", StructBegin, StructEnd)

        Return String.Format("{0}{1}{2}", Comment, FileDirectoryDefinition, Variable)
    End Function

    Private Function GetMacro(ByVal name As String, ByVal value As String, ByVal comment As String) As String
        Return String.Format("{1}#define {2} {3}{0}{0}", Environment.NewLine, comment, name, value)
    End Function

    ''' <summary>
    ''' Gets the application buffer definitions
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetAppBufferSize() As String
        Dim Comment As String = "/*                                                      " & Environment.NewLine & _
                            " *  Application Buffer Sizes                            " & Environment.NewLine & _
                            " *  DO NOT EDIT - the buffer sizes are used to control  " & Environment.NewLine & _
                            " *  the buffer allocation inside the API functions. The " & Environment.NewLine & _
                            " *  actual buffer size is fixed with each ShortStack    " & Environment.NewLine & _
                            " *  Micro Server firmware; changes to the buffer sizes  " & Environment.NewLine & _
                            " *  require a custom Micro Server.                      " & Environment.NewLine & _
                            " */                                                     " & Environment.NewLine

        Dim Outputbuffer As String = String.Empty

        Outputbuffer += GetDefinition("LON_APP_OUTPUT_BUFSIZE", (AppOutputBufferSize & "u"), "")
        Outputbuffer += GetDefinition("LON_APP_INPUT_BUFSIZE", (AppInputBufferSize & "u"), "")

        Return String.Format("{0}{2}{1}", Comment, _
                                        Environment.NewLine, _
                                        Outputbuffer)
    End Function

    Private Function GetIsiEnabled() As String
        Dim Comment As String = "/*                                                                                         " & Environment.NewLine & _
                                " * LON_ISI_ENABLED controls whether the API for interoperable self-installation (ISI)      " & Environment.NewLine & _
                                " * will be included with your application. This requires that you use a Micro Server       " & Environment.NewLine & _
                                " * which includes support for ISI.                                                         " & Environment.NewLine & _
                                " * Also note that enabling ISI automatically enables support for explicit addressing,      " & Environment.NewLine & _
                                " * overruling your preference in that matter. ISI requires support for explicit addressing." & Environment.NewLine & _
                                " */                                                                                        " & Environment.NewLine
        Dim Output As String = String.Empty

        Output += GetDefinition("LON_ISI_ENABLED", "0x" + IsiEnabled.ToString("X2"), "0x20: ISI API supported, 0x00 otherwise. Also enabled expl. addressing!")

        Output += GetDefinition("LON_APP_SIGNATURE", (CUInt(Signature) & "u"), "")

        Output += GetDefinition("LON_SERVICE_PIN_TIMER", (ServicePinTimer & "u"), "")

        Return String.Format("{0}{2}{1}", Comment, _
                                        Environment.NewLine, _
                                        Output)

    End Function

    Private Function GetExplicitAddress() As String
        Dim Comment As String = "/*                                                                            " & Environment.NewLine & _
                                " * LON_EXPLICIT_ADDRESSING controls whether the API and Micro Server support  " & Environment.NewLine & _
                                " * explicit addressing information. This must be enabled for use with ISI.    " & Environment.NewLine & _
                                " */                                                                           " & Environment.NewLine
        Dim Output As String = String.Empty

        Output += GetDefinition("LON_EXPLICIT_ADDRESSING", String.Format("({0}{1})", "0x" + ExplicitAddress.ToString("X2"), "|LON_ISI_ENABLED"), "0x20: enable expl. addressing (zero to disable)")

        Return String.Format("{0}{2}{1}", Comment, _
                                        Environment.NewLine, _
                                        Output)
    End Function

    Private Function GetProgramIdDefinition() As String


        Return GetTwoLinesDefinition("STD_PROGRAM_ID", _
                                     """" & XifManager.XifFile.ProgramId.ToString(FileScope.ManufacturerDeviceClassSubclassAndModel, True) & """", _
                                     "The program ID for this device. Do not edit", _
                                     "")

    End Function

    Private Function GetFunctionDefinition() As String

        Return String.Format("{0}{1}", _
                             GetTwoLinesDefinition("LON_NM_QUERY_FUNCTIONS", _
                                                           IIf(QueryFunction, _
                                                               "1", _
                                                               "0"), _
                                                           "Include support for Query* functions:", _
                                                           "include Query... functions"), _
                             GetTwoLinesDefinition("LON_NM_UPDATE_FUNCTIONS", _
                                                           IIf(UpdateFunction, _
                                                               "1", _
                                                               "0"), _
                                                           "Include support for Update* functions:", _
                                                           "include Update... functions"))
    End Function
    Private Function GetAppMessageDefinition() As String
        Dim Output As String = String.Empty
        Output += GetTwoLinesDefinition("LON_APPLICATION_MESSAGES", _
                                               IIf(AppMessages, _
                                                   1, _
                                                   0), _
                                               "Include support for application messaging:", _
                                               "application messages are enabled")

        Output += GetDefinition("LON_UTILITY_FUNCTIONS", _
                                            IIf(UtilityFunctions, _
                                                1, _
                                                0), _
                                            "control inclusion of utility functions (0,1)")

        Output += GetDefinition("LON_FB_COUNT", _
                                            GetFBNumber, _
                                            "") + Environment.NewLine
        Return Output
    End Function


    ''' <summary>
    ''' Gets the number of fb in the device
    ''' For the device source xml file, the fb list is built using the functional profile declared in the devicetype.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetFBNumber() As Integer
        If XifManager.LoadedFromFirmwareXml Then
            'Get the FB number of the device.
            Return XifManager.LonMarkObjects.Count
        Else
            Return XifManager.XifFile.LonMarkObjects.Count
        End If
    End Function
    ''' <summary>
    ''' Gets the number of access size
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetWindowAccessSizeDefinition() As String
        Return String.Format("{0}{1}", _
                             GetTwoLinesDefinition("LON_DMF_WINDOW_SIZE", _
                                                  DmfAccessWindowSize, _
                                                  "Size of the file access window in bytes (big-endian):", _
                                                  ""), _
                            GetDefinition("LON_DMF_ENABLED", _
                                                  IIf(DmfEnabled, 1, 0), _
                                                  "") _
                                                  ) + Environment.NewLine
    End Function
    ''' <summary>
    ''' Gets the utility bloc of the define
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetUtilities() As String
        Dim Comment As String = "/*                                  " & Environment.NewLine & _
                                " * Some utilities used by the API:  " & Environment.NewLine & _
                                " */                                 " & Environment.NewLine

        Dim Utilities As String = String.Empty

        Utilities += GetDefinition("LON_APP_INIT_MSG_SIZE", _
                                    AppInitMessageSize, _
                                    "size of the app init message")
        Utilities += GetDefinition("LON_MAX_NVS_IN_NV_INIT", _
                                    InitMessageMaxNumber, _
                                    "maximum number of nvs in one nv init message")
        Utilities += GetDefinition("LON_NV_ESCAPE_SEQUENCE", _
                                    NvEscapeCode, _
                                    "escape code to denote a nv index >  62")


        Return String.Format("{0}{2}{1}", Comment, _
                                        Environment.NewLine, _
                                        Utilities)
    End Function

    Private Function GetTwoLinesDefinition(ByVal name As String, _
                                           ByVal value As String, _
                                           ByVal comment1 As String, _
                                           ByVal comment2 As String) As String
        Return String.Format("{0}{1}{2}{1}", _
                             GetLineComment(comment1, 0), _
                             Environment.NewLine, _
                             GetDefinition(name, value, comment2))
    End Function

    Private Function GetDefinition(ByVal name As String, _
                                   ByVal value As String, _
                                   ByVal comment As String) As String
        Return String.Format("#define {0} {1} {2}{3}", _
                             name, _
                             value, _
                             GetLineComment(comment, 0), _
                             Environment.NewLine)
    End Function
    ''' <summary>
    ''' Gets the description of the lonnvdescription value
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetNvDescription() As String
        Dim Comment As String = "/*                                                                      " & Environment.NewLine & _
                                " *  Type: LonNvDescription                                              " & Environment.NewLine & _
                                " *  Defines the structure of the nvTable variable.                      " & Environment.NewLine & _
                                " *                                                                      " & Environment.NewLine & _
                                " *  The LonNvDescription defines the structure of the nvTable, which is " & Environment.NewLine & _
                                " *  implemented in ShortStackDev.c.                                     " & Environment.NewLine & _
                                " *  The nvTable is used by various API functions to obtain details      " & Environment.NewLine & _
                                " *  for each individual network variable (configuration network         " & Environment.NewLine & _
                                " *  variables included). Each element of a network variable array       " & Environment.NewLine & _
                                " *  has a separate record in this table.                                " & Environment.NewLine & _
                                " */                                                                     " & Environment.NewLine
        Dim NVDescription As String = String.Empty


        NVDescription += GetDefinition(GetStringWithFixedLength(32, "LON_NVDESC_OUTPUT_MASK", " "c), "0x80u", "")
        NVDescription += GetDefinition(GetStringWithFixedLength(32, "LON_NVDESC_OUTPUT_SHIFT", " "c), "7", "")
        NVDescription += GetDefinition(GetStringWithFixedLength(32, "LON_NVDESC_OUTPUT_FIELD", " "c), "Attributes", "") & Environment.NewLine

        NVDescription += GetDefinition(GetStringWithFixedLength(32, "LON_NVDESC_PERSISTENT_MASK", " "c), "0x40u", "")
        NVDescription += GetDefinition(GetStringWithFixedLength(32, "LON_NVDESC_PERSISTENT_SHIFT", " "c), "6", "")
        NVDescription += GetDefinition(GetStringWithFixedLength(32, "LON_NVDESC_PERSISTENT_FIELD", " "c), "Attributes", "") & Environment.NewLine

        NVDescription += GetDefinition(GetStringWithFixedLength(32, "LON_NVDESC_POLLED_MASK", " "c), "0x20u", "")
        NVDescription += GetDefinition(GetStringWithFixedLength(32, "LON_NVDESC_POLLED_SHIFT", " "c), "5", "")
        NVDescription += GetDefinition(GetStringWithFixedLength(32, "LON_NVDESC_POLLED_FIELD", " "c), "Attributes", "") & Environment.NewLine

        NVDescription += GetDefinition(GetStringWithFixedLength(32, "LON_NVDESC_SYNC_MASK", " "c), "0x10u", "")
        NVDescription += GetDefinition(GetStringWithFixedLength(32, "LON_NVDESC_SYNC_SHIFT", " "c), "4", "")
        NVDescription += GetDefinition(GetStringWithFixedLength(32, "LON_NVDESC_SYNC_FIELD", " "c), "Attributes", "") & Environment.NewLine

        NVDescription += GetDefinition(GetStringWithFixedLength(32, "LON_NVDESC_CHANGEABLE_MASK", " "c), "0x08u", "")
        NVDescription += GetDefinition(GetStringWithFixedLength(32, "LON_NVDESC_CHANGEABLE_SHIFT", " "c), "3", "")
        NVDescription += GetDefinition(GetStringWithFixedLength(32, "LON_NVDESC_CHANGEABLE_FIELD", " "c), "Attributes", "") & Environment.NewLine

        Return String.Format("{0}{1}", Comment, NVDescription)

    End Function

    ''' <summary>
    ''' Gets the configuration number of a variable
    ''' </summary>
    ''' <param name="value"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetVaraibleConfiguration(ByVal value As NetworkVariable) As Byte
        Dim Config As VariableFlags = IIf(value.Direction = NetworkVariableDirection.Output, VariableFlags.Output, VariableFlags.Acknowledged) Or _
                                  IIf(value.UseAuthentication, VariableFlags.Authenticate, VariableFlags.Acknowledged) Or _
                                  IIf(value.UsePriority, VariableFlags.Priority, VariableFlags.Acknowledged)

        Select Case value.ServiceType
            Case 1
                Config = Config Or VariableFlags.Repeated
            Case 2
                Config = Config Or VariableFlags.Unacknowledged
        End Select

        Return CByte(Config)

    End Function
    ''' <summary>
    ''' Loads the configuration array
    ''' </summary>
    ''' <param name="items"></param>
    ''' <param name="buffer"></param>
    ''' <param name="offset"></param>
    ''' <param name="length"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetVariablesConfiguration(ByVal items As Dictionary(Of String, List(Of NetworkVariable)), ByRef buffer() As Byte, ByVal offset As Integer, ByVal length As Integer) As String
        Dim str As String = String.Format("{2}{0}{1}{2}", _
            GetLineComment("one configuration byte per network variable:", 0), _
            Environment.NewLine, _
            vbTab)
        Dim space As String = String.Empty
        Dim sep As String = String.Empty

        Dim array() As Byte = GetVariablesConfigurationArray(items, length)

        For Indice = 0 To length - 1
            buffer(Indice + offset) = array(Indice)
            str += String.Format("{0}{1}0x{2}", _
                          sep, _
                          space, _
                          array(Indice).ToString("X2"))

            sep = ","
            space = IIf((Indice + 1) Mod 8 = 0, Environment.NewLine & vbTab, " ")
        Next
        Return str
    End Function

    Public Function GetNetworkVariableCount() As Integer
        Dim length As Integer = 0
        For Each key In NetworkVariables.Keys
            length += NetworkVariables(key).Count
        Next

        If length > 254 Then
            Throw New Exception(String.Format("Error: Total number of network variables ({0}) is greater than 255", length))
        End If

        Return length
    End Function

    Private Function GetVariablesConfigurationArray(ByVal items As Dictionary(Of String, List(Of NetworkVariable)), ByVal length As String) As Byte()
        If length <= 0 Then
            Return Nothing
        End If

        Dim array(length - 1) As Byte
        Dim counter As Integer = 0

        For Each Key In items.Keys
            Dim List = items(Key)

            For Each Element In List
                array(counter) = GetVaraibleConfiguration(Element)
                counter += 1
            Next
        Next
        Return array
    End Function

    Private Function GetFormatedProgramId(ByVal value As String, ByRef buffer() As Byte, ByVal offset As Integer) As String
        Dim str As String = String.Format("{2}{0}{1}{2}", _
            GetLineComment("program Id:", 0), _
            Environment.NewLine, _
            vbTab)

        Dim Items As String() = value.Split(":"c)
        Dim sep As String = String.Empty

        Dim position As Integer = offset

        For Each item In Items
            str += String.Format("{0}0x{1},", _
                                 sep, _
                                 item)
            buffer(position) = CByte("&H" & item)
            sep = " "
            position += 1
        Next

        Return String.Format("{0}{1}", str, Environment.NewLine)
    End Function

    Private Function GetStaticVariablesNumber(ByVal value As Integer) As String
        Return String.Format("{2}{0}{1}{2}0x{3},{1}", _
            GetLineComment("number of static network variables:", 0), _
            Environment.NewLine, _
            vbTab, _
            Convert.ToString(value, 16).ToUpper())
    End Function

    ''' <summary>
    ''' Gets the app init data array
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetAppInitData() As String
        Dim Comment As String = "/*                                    " & Environment.NewLine & _
                                " *  Application initialization data   " & Environment.NewLine & _
                                " *  DO NOT EDIT                       " & Environment.NewLine & _
                                " */                                   " & Environment.NewLine

        Dim length As Byte = CByte(GetNetworkVariableCount())
        Dim Offset As Integer = 0
        XifManager.XifFile.StaticNetworkVariableDeclarationsNumber = length


        Dim AppInitData As String = String.Empty

        ReDim m_AppData(25 + length)

        AppInitData += GetSignatureTable()

        AppInitData += GetFormatedProgramId(XifManager.XifFile.ProgramId.ToString(FileScope.ManufacturerDeviceClassSubclassAndModel, True), m_AppData, Offset)
        Offset += 8

        AppInitData += GetCommunicationParameters(m_AppData, Offset)
        Offset += 16

        AppInitData += GetPreferences(m_AppData, Offset)
        Offset += 1

        AppInitData += GetStaticVariablesNumber(length)
        m_AppData(Offset) = length
        Offset += 1

        AppInitData += GetVariablesConfiguration(NetworkVariables, m_AppData, Offset, length)

        Return String.Format("{0}{3}static const LonByte appInitData[] ={0}{1}{0}{4}{0}{2};{0}", Environment.NewLine, "{", "}", Comment, AppInitData)

    End Function
    Private Function GetAppDataArray(ByVal items As IEnumerable(Of NetworkVariable), ByVal length As Byte) As Byte()
        Dim Output(27 + length) As Byte
        Array.Copy(GetProgramIdArray, 0, Output, 2, 8)
        Array.Copy(CommunicationParameters, 0, Output, 10, 16)
        Array.Copy(New Byte() {ExplicitAddress Or ServicePinTimer}, 0, Output, 26, 1)

        Array.Copy(New Byte() {length}, 0, Output, 27, 1)

        Array.Copy(GetVariablesConfigurationArray(items, length), 0, Output, 28, length)

        Return Output
    End Function
    Private Function GetProgramIdArray() As Byte()
        Dim Items As String() = XifManager.XifFile.ProgramId.ToString(FileScope.ManufacturerDeviceClassSubclassAndModel, True).Split(":"c)
        Dim list(Items.Length - 1) As Byte

        For counter = 0 To Items.Length - 1
            list(counter) = CByte("&H" & Items(counter))
        Next

        Return list
    End Function
    Private Function GetPreferences(ByRef buffer() As Byte, ByVal offset As Integer) As String
        buffer(offset) = ServicePinTimer Or ExplicitAddress
        Return String.Format("{0}{1}{2}LON_EXPLICIT_ADDRESSING | LON_SERVICE_PIN_TIMER,{1}", _
            GetLineComment("preferences", 0), _
            Environment.NewLine, _
            vbTab)
    End Function

    Private Function GetSignatureTable() As String
        Return String.Format("{2}{0}{1}{2}LON_APP_SIGNATURE/256u, LON_APP_SIGNATURE%256u,{1}", _
            GetLineComment("16-bit application signature:", 0), _
            Environment.NewLine, _
            vbTab)

    End Function

    Private Function GetCommunicationParameters(ByRef buffer() As Byte, ByVal offset As Integer) As String
        Dim Preferences() As Byte = {&H37, &H2E, &H16, &H9, &H1A, &H2B, _
                                     &H2C, &H0, &H4, &H0, &HFC, &H0, _
                                     &H0, &H0, &H0, &H0}

        Dim item As String = vbTab
        Dim column As Integer = 0
        Dim position As Integer = 0

        For Each Byt In Preferences
            column = (column + 1) Mod (Preferences.Length \ 2)
            item += String.Format("0x{0}, ", Byt.ToString("X2"))
            If column = 0 Then
                item += Environment.NewLine & vbTab
            End If
            buffer(position + offset) = Preferences(position)
            position += 1
        Next

        Return String.Format("{2}{0}{1}{3}", GetLineComment("communication parameters:", 0), Environment.NewLine, vbTab, item)
    End Function
    ''' <summary>
    ''' Instantiates returns the signature computed on network variable + si + template + cp + app data
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetSignatures() As UInt16
        Dim Temp As Byte() = XifManager.XifFile.GetInterfaceArray()
        Dim Offset As Integer = 0
        Dim CrcArray(Temp.Length + AppData.Length + SiData.Length + TemplateData.Length + XifManager.XifBuilder.WriteableValues.Length + XifManager.XifBuilder.ReadOnlyValues.Length + XifManager.XifBuilder.NvValues.Length - 1) As Byte

        Array.Copy(Temp, _
                   0, _
                   CrcArray, _
                   Offset, _
                   Temp.Length)
        Offset += Temp.Length

        Array.Copy(AppData, _
                      0, _
                      CrcArray, _
                      Offset, _
                      AppData.Length)

        Offset += AppData.Length

        Array.Copy(SiData, _
                      0, _
                      CrcArray, _
                      Offset, _
                      SiData.Length)

        Offset += SiData.Length

        'The template has been build before the getsignatures method
        Array.Copy(TemplateData, _
                      0, _
                      CrcArray, _
                      Offset, _
                      TemplateData.Length)

        Offset += TemplateData.Length

        Array.Copy(XifManager.XifBuilder.WriteableValues, _
                      0, _
                      CrcArray, _
                      Offset, _
                      XifManager.XifBuilder.WriteableValues.Length)

        Offset += XifManager.XifBuilder.WriteableValues.Length

        Array.Copy(XifManager.XifBuilder.ReadOnlyValues, _
                      0, _
                      CrcArray, _
                      Offset, _
                      XifManager.XifBuilder.ReadOnlyValues.Length)

        Offset += XifManager.XifBuilder.ReadOnlyValues.Length


        Array.Copy(XifManager.XifBuilder.NvValues, _
                      0, _
                      CrcArray, _
                      Offset, _
                      XifManager.XifBuilder.NvValues.Length)

        Using crc As New CRC16
            Return BinaryConverter.ToUInt16(crc.ComputeHash(CrcArray))
        End Using
    End Function
    ''' <summary>
    ''' Gets the table structure
    ''' </summary>
    ''' <param name="item"></param>
    ''' <param name="buffer"></param>
    ''' <param name="offset"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetTableStruct(ByVal item As TreeNodeBase, ByVal buffer() As Byte, ByRef offset As Integer) As String
        If item Is Nothing OrElse item.NodeInfo Is Nothing OrElse offset >= buffer.Length Then
            Return String.Empty
        End If

        Select Case item.NodeInfo.Type
            Case NodeType.Enumeration
                Return GetEnumStructInfo(CType(item, EnumTreeNode), buffer, offset)

            Case NodeType.UnsignedShort, NodeType.SignedShort
                Return GetShortStructInfo(item, buffer, offset)

            Case NodeType.SignedQuad, NodeType.UnsignedQuad
                Return GetQuadStructInfo(item, buffer, offset)

            Case NodeType.SignedChar, NodeType.UnsignedChar
                Return GetCharStructInfo(item, buffer, offset)

            Case NodeType.SignedLong, NodeType.UnsignedLong
                Return GetLongStructInfo(item, buffer, offset)

            Case NodeType.Float
                Return GetFloatStructInfo(item, buffer, offset)

            Case NodeType.Array
                Return GetArrayStruct(item, buffer, offset)

            Case NodeType.Struct
                Return String.Format("{0}{1}{2}", "{", GetStructInfo(item, buffer, offset), "}")

            Case NodeType.Reference
                Return String.Format("{0}{1}{2}", "{", GetTableStruct(item.Nodes(0), buffer, offset), "}")

            Case NodeType.Union
                Return GetTableStruct(GetMaxLengthItem(item), buffer, offset)

            Case NodeType.BitField
                Return GetBitFieldStruct(CType(item, BitFieldTreeNode), buffer, offset)

            Case Else
                Return String.Empty
        End Select

    End Function

    Private Function GetCharStructInfo(ByVal item As TreeNodeBase, ByVal buffer() As Byte, ByRef offset As Integer) As String
        offset += 1
        Return String.Format("'\x{0}'", buffer(offset - 1).ToString("X2"))

    End Function

    Private Function GetShortStructInfo(ByVal item As TreeNodeBase, ByVal buffer() As Byte, ByRef offset As Integer) As String
        offset += 1
        Return String.Format("{0}", GetSignedValue(item.NodeInfo.Signed, buffer(offset - 1)))

    End Function

    Private Function GetQuadStructInfo(ByVal item As TreeNodeBase, ByVal buffer() As Byte, ByRef offset As Integer) As String
        offset += 4
        Return String.Format("{0}", GetSignedValues(item.NodeInfo.Signed, buffer(offset - 4), buffer(offset - 3), buffer(offset - 2), buffer(offset - 1)))
    End Function

    Private Function GetLongStructInfo(ByVal item As TreeNodeBase, ByVal buffer() As Byte, ByRef offset As Integer) As String
        offset += 2
        Return String.Format("{1}{0}{2}", { _
                             GetSignedValues(item.NodeInfo.Signed, buffer(offset - 2), buffer(offset - 1)), _
                             "{", _
                             "}"})
    End Function

    Private Function GetFloatStructInfo(ByVal item As TreeNodeBase, ByVal buffer() As Byte, ByRef offset As Integer) As String
        offset += 4
        Return String.Format("{2}{0}, {2}{1}{3}{3}", _
                             GetSignedValues(item.NodeInfo.Signed, buffer(offset - 4), buffer(offset - 3)), _
                             GetSignedValues(item.NodeInfo.Signed, buffer(offset - 2), buffer(offset - 1)), _
                             "{", _
                             "}")


    End Function

    Private Function GetStructInfo(ByVal item As TreeNodeBase, ByVal buffer() As Byte, ByRef offset As Integer) As String
        Dim result As String = String.Empty
        Dim bitSize As Integer
        Dim lastByteAdded As Boolean
        Dim SubItem As TreeNodeBase = Nothing
        Dim Display As String = String.Empty


        For Each SubItem In item.Nodes
            If SubItem.NodeInfo.Type = NodeType.BitField Then
                lastByteAdded = True
                bitSize = (CType(SubItem, BitFieldTreeNode).BitSize + CType(SubItem, BitFieldTreeNode).BitOffset) Mod 8
                AddByte(bitSize = 0, buffer, offset, Display, result)

            Else
                AddByte(lastByteAdded And bitSize > 0, buffer, offset, Display, result)
                result += String.Format("{0}{1}", Display, GetTableStruct(SubItem, buffer, offset))
                Display = ", "
                lastByteAdded = False
            End If

        Next
        If lastByteAdded Then
            If bitSize > 0 Then
                AddByte(lastByteAdded And bitSize > 0, buffer, offset, Display, result)
            End If
            result += ", "
        End If
        Return result
    End Function

    Private Sub AddByte(ByVal add As Boolean, ByVal buffer() As Byte, ByRef offset As Integer, ByRef sep As String, ByRef data As String)
        If add Then
            offset += 1
            data += String.Format("{0}{1}", sep, buffer(offset - 1))
            sep = ", "
        End If

    End Sub

    Private Function GetArrayStruct(ByVal item As TreeNodeBase, ByVal buffer() As Byte, ByRef offset As Integer) As String
        Dim result As String = String.Empty


        Dim SubItem As TreeNodeBase = Nothing
        Dim Display As String = String.Empty
        For i = 0 To item.NodeInfo.Size - 1
            SubItem = item.Nodes(i)
            result += String.Format("{0}{1}", Display, GetTableStruct(SubItem, buffer, offset))
            Display = ", "
        Next

        Return String.Format("{0}{1}{2}", "{", FilterChar(result, ", , ", ", "), "}")
    End Function

    Private Function GetBitFieldStruct(ByVal [field] As BitFieldTreeNode, ByVal buffer() As Byte, ByRef offset As Integer) As String
        If ([field].BitOffset + [field].BitSize) = 8 Then
            offset += 1
            Return buffer(offset - 1)
        End If
        Return String.Empty
    End Function

    Private Function GetEnumStructInfo(ByVal item As EnumTreeNode, ByVal buffer() As Byte, ByRef offset As Integer) As String
        offset += 1
        If item.NodeInfo.Signed Then
            If (buffer(offset - 1) > 127) Then
                Return String.Format("0x{0}", buffer(offset - 1).ToString("X"))
            End If

            Return String.Format("{0}", buffer(offset - 1))
        End If
        Return String.Format("{0}u", buffer(offset - 1))
    End Function

    Private Function GetMaxLengthItem(ByVal item As TreeNodeBase) As TreeNodeBase
        Dim Length As Integer = Integer.MinValue
        Dim MaxItem As TreeNodeBase = Nothing
        For Each SubItem As TreeNodeBase In item.Nodes
            If SubItem.NodeInfo.Size > Length Then
                MaxItem = SubItem
                Length = SubItem.NodeInfo.Size
            End If

        Next
        Return MaxItem
    End Function

    Private Function GetSignedValue(ByVal signed As Boolean, ByVal value As Byte) As String
        If value = 0 Then
            Return "0"
        End If

        If signed Then
            If (value > 127) Then
                Return String.Format("0x{0}", value.ToString("X"))
            End If

            Return value

        End If

        Return value & "u"

    End Function

    Private Function GetSignedValues(ByVal signed As Boolean, ByVal ParamArray value() As Byte) As String
        Dim output As String = String.Empty
        Dim separator As String = ""

        For I = 0 To value.Length - 1
            output += String.Format("{0}{1}", _
                                    separator, _
                                    GetSignedValue(signed, value(I)))
            separator = ", "
        Next

        Return output
    End Function

    Private Function FilterChar(ByVal value As String, ByVal repalcedWord As String, ByVal repalcingWord As String) As String

        While value.Contains(repalcedWord)
            value = value.Replace(repalcedWord, repalcingWord)
        End While


        value = value.Trim(" "c, CChar(repalcingWord))

        Return value.Trim()

    End Function

    ''' <summary>
    ''' Gets the nv table of the shortstack device
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetNvTable(ByVal items As Dictionary(Of String, List(Of NetworkVariable))) As String
        Dim Comment As String = "/*                                                                          " & Environment.NewLine & _
                                " *  Network Variable Table                                                  " & Environment.NewLine & _
                                " *  The network variable table nvTable[] is defined here, where each element" & Environment.NewLine & _
                                " *  of that array has the structure detailed in the following definition.   " & Environment.NewLine & _
                                " */                                                                         " & Environment.NewLine

        Dim descriptionSize() As Integer = {Size(0) + "NVPTR".Length + 4, _
                                            Size(1) + "(LonByte)sizeof(),".Length _
                                            }
        Dim exportName As String = "NVPTR"

        Dim description As String = GetLineComment(String.Format("{0} {1} {2}", _
                                                                 GetStringWithFixedLength(descriptionSize(0), " name", " "c), _
                                                                 GetStringWithFixedLength(descriptionSize(1), "declared size", " "c), _
                                                                 "flags"), 0)

        Dim endTable As String = GetLineComment("end of Nv table", 0)

        Dim pointerDeclararation As String = String.Format("#define {0}  volatile void* const  {1}{2}", _
                                                            exportName, GetLineComment("helper for following table", 0), Environment.NewLine)

        Dim template As String = "{0}{6}{0}" & _
                                 "{7}{0}" & _
                                 "static const LonNvDescription nvTable[] ={0}" & _
                                 "{1} {2}{3}{0}{4}; {5}{0}{0}"


        Return String.Format(template, Environment.NewLine, "{", description, GetNetworkVariableTables(items, descriptionSize, "NVPTR"), "}", endTable, Comment, pointerDeclararation)
    End Function
    ''' <summary>
    ''' Gets the file directory sizes: name, size and total
    ''' </summary>
    ''' <param name="items"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetFormatSize(ByVal items As Dictionary(Of String, List(Of NetworkVariable))) As Integer()
        Dim Name As String
        Dim Nv As NetworkVariable
        Dim size() As Integer = {0, _
                                 0, _
                                 0}
        For Each key In items.Keys
            Name = String.Format("{0}{1}", key, IIf(items(key).Count > 1, String.Format("[{0}]", items(key).Count.ToString), ""))
            Nv = items(key)(0)

            size(0) = Math.Max(size(0), Name.Length + 1)
            If Nv.IsConfigurationProperty Then
                size(1) = Math.Max(size(1), Nv.ConfigurationProperty.Format.TypeName.Length)
                size(2) = Math.Max(size(2), Nv.ConfigurationProperty.Format.TypeName.Length + Name.Length + 1)

            ElseIf Not Nv.Format Is Nothing Then
                size(1) = Math.Max(size(1), Nv.Format.TypeName.Length)
                size(2) = Math.Max(size(2), Nv.Format.TypeName.Length + Name.Length + 1)
            End If


        Next
        Return size
    End Function
    Private Function GetNetworkVariableTables(ByVal items As Dictionary(Of String, List(Of NetworkVariable)), ByVal Size() As Integer, ByVal ptrName As String) As String
        Dim str As String = String.Empty
        Dim sep As String = String.Empty
        For Each key In items.Keys
            str += String.Format("{0}{1}{3}{2}", sep, Environment.NewLine, GetNetworkVariableTable(items(key), Size, ptrName, key).Trim(), vbTab)
            sep = ","
        Next
        Return str
    End Function

    Private Function GetNetworkVariableTable(ByVal list As List(Of NetworkVariable), ByVal size() As Integer, ByVal ptrName As String, ByVal basename As String) As String
        Dim Description As String = String.Empty
        Dim sep As String = ""
        Dim netFlags As String = String.Empty
        Dim addPlus As String = String.Empty

        Dim Format As String = String.Empty

        Dim unknown As String = "(LonByte)sizeof({0}),"

        Dim Nv = list(0)
        Dim count As Integer = list.Count
        Dim Name As String = String.Format("{0}[{1}],", Nv.ProgrammaticName, "{0}")

        Format = GetNvFormatName(Nv)

        If Nv.IsConfigurationProperty Then
            netFlags += addPlus + "LON_NVDESC_PERSISTENT_MASK"
            addPlus = "+"
            Format = Nv.ConfigurationProperty.Format.TypeName

        Else
            Format = GetNvFormatName(Nv)
        End If

        If Nv.Direction = NetworkVariableDirection.Output Then
            netFlags += String.Format("{0}{1}", addPlus, "LON_NVDESC_OUTPUT_MASK")
            addPlus = "+"
        End If

        If Nv.ChangeableType Then
            netFlags += String.Format("{0}{1}", addPlus, "LON_NVDESC_CHANGEABLE_MASK")
            addPlus = "+"
        End If

        If Nv.Polled Then
            netFlags += String.Format("{0}{1}", addPlus, "LON_NVDESC_POLLED_MASK")
            addPlus = "+"
        End If
        If Nv.Synchronized Then
            netFlags += String.Format("{0}{1}", addPlus, "LON_NVDESC_SYNC_MASK")
            addPlus = "+"
        End If
        If String.IsNullOrEmpty(netFlags) Then
            netFlags = "0"
        End If

        'from CodeWizard
        'Unused MSB must be set to 0
        'A tag installed for network variable index 0 simply contains three zero bytes.

        Dim IsArray As Boolean = IsTreatedAsArray(list)

        Dim TableName As String = IIf(IsArray, String.Format("(NVPTR)&{0}[{1}],", basename, "{0}"), _
                                               String.Format("(NVPTR)&{0},", basename))
        Dim AddLine As String = "{5}{3} {0} {1} {2} {4}"
        For i = 0 To count - 1

            Description += String.Format(AddLine, _
                                         GetStringWithFixedLength(size(0), String.Format(TableName, i), " "c), _
                                         GetStringWithFixedLength(size(1), String.Format(unknown, Format), " "c), _
                                         netFlags, _
                                         "{", _
                                         "}", _
                                         sep _
                                         )
            sep = "," & Environment.NewLine & vbTab
        Next

        Return Description
    End Function

    Private Function GetSIDataTable() As String
        Dim Comment As String = "/*                          " & Environment.NewLine & _
                                " *  Self-identification data" & Environment.NewLine & _
                                " *  DO NOT EDIT             " & Environment.NewLine & _
                                " */                         " & Environment.NewLine

        Dim Template As String = "{4}static const LonByte siData[] ={0}{1}{0}{2}{3}{0}"
        Dim TableSiData As New SiDataTable(Me)
        Dim SiData As String = String.Empty

        Dim Step1 As String = vbTab

        Dim comma As String = String.Empty

        m_SiData = TableSiData.GetSiDataBuffer(NetworkVariables)

        For counter = 0 To m_SiData.Length - 1
            SiData += String.Format("{0}{1}0x{2}", _
                                    comma, _
                                    Step1, _
                                    m_SiData(counter).ToString("X2"))
            Step1 = IIf((counter + 1) Mod 8 = 0, vbCrLf & vbTab, " ")
            comma = ","
        Next

        If Not SiData.EndsWith(Environment.NewLine) Then
            SiData += Environment.NewLine
        End If
        Return String.Format(Template, Environment.NewLine, "{", SiData, "};", Comment)
    End Function
    ''' <summary>
    ''' Builds the Mt Table
    ''' We assume all message tags within the model file can be bound.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetMtTable() As String
        Dim Comment As String = "/*                                                                         " & Environment.NewLine & _
                                " * Constant: mtTable                                                       " & Environment.NewLine & _
                                " * Message Tag table                                                       " & Environment.NewLine & _
                                " *                                                                         " & Environment.NewLine & _
                                " * The message tag table mtTable[] is defined here, where each element     " & Environment.NewLine & _
                                " * of that array indicates whether the respective message tag can be used  " & Environment.NewLine & _
                                " * for implicit addressing (it cannot be bound through the address table). " & Environment.NewLine & _
                                " * This is the case for all message tags that have been declared with the  " & Environment.NewLine & _
                                " * bind_info(nonbind) modifier.                                            " & Environment.NewLine & _
                                " */                                                                        " & Environment.NewLine

        Dim MtTable As String = String.Empty
        Dim tag As MessageTag
        Dim sep As String = ""
        Dim type As String
        Dim value As String
        For counter = XifManager.MessageTags.Count - 1 To 0 Step -1
            tag = XifManager.MessageTags(counter)
            type = IIf(tag.Bindable,
                       "tag allows for implicit addressing",
                       "tag only allows for explicit addressing")
            value = (Not tag.Bindable).ToString.ToUpper
            MtTable = String.Format("{0}{1} {2}{3}", vbTab, GetStringWithFixedLength(12, value & sep, " "c), GetLineComment(type, 0), Environment.NewLine) & MtTable
            sep = ","
        Next

        Return String.Format("{1}static const LonMtDescription mtTable[] ={0}{2}{0}{3}{4}; {5}{0}", Environment.NewLine, Comment, "{", MtTable, "}", GetLineComment("end of MT table", 0))
    End Function

    Private Function GetMothods() As String
        Return "const LonByte* LonGetSiData(unsigned* pLength)    " & Environment.NewLine & _
                "{                                                 " & Environment.NewLine & _
                "    *pLength = (unsigned)sizeof(siData);          " & Environment.NewLine & _
                "    return siData;                                " & Environment.NewLine & _
                "}                                                 " & Environment.NewLine & _
                "                                                  " & Environment.NewLine & _
                "const LonByte* LonGetAppInitData(void)            " & Environment.NewLine & _
                "{                                                 " & Environment.NewLine & _
                "    return appInitData;                           " & Environment.NewLine & _
                "}                                                 " & Environment.NewLine & _
                "                                                  " & Environment.NewLine & _
                "const LonNvDescription* const LonGetNvTable(void) " & Environment.NewLine & _
                "{                                                 " & Environment.NewLine & _
                "    return nvTable;                               " & Environment.NewLine & _
                "}                                                 " & Environment.NewLine & _
                "                                                  " & Environment.NewLine & _
                "const LonMtDescription* const LonGetMtTable(void) " & Environment.NewLine & _
                "{                                                 " & Environment.NewLine & _
                "    return mtTable;                               " & Environment.NewLine & _
                "}                                                 " & Environment.NewLine

    End Function

    Private Function GetCFileDirectory() As String
        Dim Comment As String = "/*                                                               " & Environment.NewLine & _
                                " * Variable: File Directory                                      " & Environment.NewLine & _
                                " * See ShortStackDev.h for the definition of the file directory  " & Environment.NewLine & _
                                " * structure and several related utilities.                      " & Environment.NewLine & _
                                " */                                                              " & Environment.NewLine

        Dim fileDirectory As String = "#ifndef LON_FILEDIR_USER_DEFINED{0}" & _
                                      "{1}" & _
                                      "const LonFileDirectory lonFileDirectory ={0}" & _
                                      "{2}{0}" & _
                                      "{3}LON_FILE_DIRECTORY_VERSION,{0}" & _
                                      "{3}LON_FILE_COUNT,{0}" & _
                                      "{3}{2}{0}" & _
                                      "{4}{0}" & _
                                      "{3}{5}{0}" & _
                                      "{5};{0}" & _
                                      "#endif{6}" & _
                                      "{0}{0}"
        Dim comment1 = String.Format("{0}{0}//description must not exceed 16 char", vbTab)
        Dim line As String = Environment.NewLine & vbTab & vbTab & "LON_REGISTER_FILE(""{0}"", {1}, {2}, (void *){3}),"
        For Each item In Me.FileDirectory
            comment1 += String.Format(line, item)
        Next

        Return String.Format(fileDirectory, Environment.NewLine, Comment, "{", vbTab, comment1, "}", GetLineComment("LON_FILEDIR_USER_DEFINED", 1))
    End Function

    Private Sub FillNetworkVariables()
        Dim ItemKey As String = String.Empty
        NetworkVariables.Clear()

        If XifManager.LoadedFromFirmwareXml Then
            For Each table In XifManager.NvTable.Values
                Dim List As New List(Of NetworkVariable)
                For Each nv In table.Items
                    List.Add(nv)
                    nv.Table = table
                Next

                NetworkVariables.Add(table.CFileName, List)
            Next

        Else

            For Each NvIndex In [Enum].GetValues(GetType(NetworkVariableType))
                For Each item In XifManager.XifBuilder.NetworkVariables(NvIndex)
                    ItemKey = GetNetworkVariableKey(item)
                    If Not NetworkVariables.ContainsKey(ItemKey) Then
                        NetworkVariables.Add(ItemKey, New List(Of NetworkVariable))
                    End If

                    NetworkVariables(ItemKey).Add(item)
                Next
            Next
        End If
    End Sub

    Private Sub FillConfigurationProperties()
        m_ConfigurationProperties.Clear()

        If XifManager.LoadedFromFirmwareXml Then
            FillConfigurationPropertiesFromDeviceSource()
        Else
            FillConfigurationProperties(ConfigurationPropertyFileIndex.ReadOnly, ConfigurationPropertyType.VariableReadOnly, ConfigurationPropertyType.ObjectReadOnly, ConfigurationPropertyType.DeviceReadOnly)
            FillConfigurationProperties(ConfigurationPropertyFileIndex.ReadAndWrite, ConfigurationPropertyType.Variable, ConfigurationPropertyType.Object, ConfigurationPropertyType.Device)
        End If

    End Sub

    ''' <summary>
    ''' Fills the configuration properties from the device source xml file
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub FillConfigurationPropertiesFromDeviceSource()
        m_ConfigurationProperties.Add(ConfigurationPropertyFileIndex.ReadOnly, New List(Of ConfigurationProperty))
        m_ConfigurationProperties.Add(ConfigurationPropertyFileIndex.ReadAndWrite, New List(Of ConfigurationProperty))

        For Each cp In XifManager.CpTable.Values
            m_ConfigurationProperties(IIf(cp.IsReadOnly, ConfigurationPropertyFileIndex.ReadOnly, ConfigurationPropertyFileIndex.ReadAndWrite)).Add(cp)
        Next
    End Sub

    ''' <summary>
    ''' Fills the configuration properties frm the xinfDocument (device architecture)
    ''' </summary>
    ''' <param name="value">Determine the lonFileIndex</param>
    ''' <param name="values">Determine the configuration parameter types</param>
    ''' <remarks></remarks>
    Private Sub FillConfigurationProperties(ByVal value As ConfigurationPropertyFileIndex, ByVal ParamArray values() As ConfigurationPropertyType)
        If Not m_ConfigurationProperties.ContainsKey(value) Then
            m_ConfigurationProperties.Add(value, New List(Of ConfigurationProperty))
        End If

        For Each item In values
            For Each cp In XifManager.XifBuilder.ConfigurationProperties(item)
                If Not cp.Shared AndAlso _
                    cp.ConfigurationProperties.Count > 0 Then

                    For Each child In cp.ConfigurationProperties
                        Me(value).Add(child)
                    Next

                Else
                    Me(value).Add(cp)
                End If
            Next
        Next

    End Sub

    ''' <summary>
    ''' Instantiates You must call fillsourcesdefinitions() first
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ResetNvNameTable()

        Dim nv As NetworkVariable
        For Each item In XifManager.NvTable.Values
            nv = item.Items(0)
            If nv.IsConfigurationProperty Then
                If TypeOf (nv.ConfigurationProperty.Parent) Is LonMarkObject Then
                    item.LonMarkObjectTypeIndex = CType(nv.ConfigurationProperty.Parent, LonMarkObject).TypeIndex
                End If
            Else
                item.LonMarkObjectTypeIndex = CType(nv.Parent, LonMarkObject).TypeIndex
            End If
        Next
    End Sub
    ''' <summary>
    ''' Instantiates fills the table variable with network variable
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub CreateNvCpTable()
        Dim NvList As New List(Of TableNetworkVariable)
        XifManager.NvTable.Clear()


        'Fill the nv table
        Dim CpTable As TableConfigurationProperty
        For Each Name In NetworkVariables.Keys
            Dim list = NetworkVariables(Name)
            Dim Nv = list(0)
            Dim TableNv As New TableNetworkVariable


            TableNv.Lines.Copy(Nv.Lines)

            TableNv.CFileName = CStr(IIf(list.Count > 1, Name, Nv.ProgrammaticName))
            TableNv.Name = TableNv.CFileName
            TableNv.ProgrammaticName = TableNv.CFileName
            TableNv.SortValue = Nv.Index.ToString("00000")

            For Each item In list
                item.Table = TableNv
                TableNv.Items.Add(item)

                TableNv.Format = item.Format.Clone()
            Next

            If Nv.IsConfigurationProperty Then
                If TypeOf (Nv.ConfigurationProperty.Parent) Is LonMarkObject Then
                    TableNv.LonMarkObjectTypeIndex = CType(Nv.ConfigurationProperty.Parent, LonMarkObject).TypeIndex
                    Dim LonMarkObj = CType(Nv.ConfigurationProperty.Parent, LonMarkObject)
                    If Not LonMarkObj.ConfigurationProperties.Contains(Nv.ConfigurationProperty) Then
                        LonMarkObj.ConfigurationProperties.Add(Nv.ConfigurationProperty)
                    End If
                End If

                CpTable = GetCpTable(Nv.ConfigurationProperty)

                TableNv.ConfigurationProperty = CpTable
                CpTable.CFileName = TableNv.CFileName
                CpTable.Items.Add(Nv.ConfigurationProperty)
                Nv.ConfigurationProperty.Table = CpTable
            Else
                'Nv var
                If Nv.ChangeableType Then


                    If Nv.Format.TypeRootNode.NodeInfo.Size = Nv.MaxLength Then
                        TableNv.DefaultValueFormat = Nv.Format.Clone()
                    Else
                        TableNv.DefaultValueFormat = XifManager.FirmwareXmlBuilder.GetDefaultValueTypeByLength(Nv.MaxLength, ProgramIdInfo.Empty, FileScope.Standard, TypeTreeSource.NetworkVariable)
                    End If
                End If
                TableNv.LonMarkObjectTypeIndex = CType(Nv.Parent, LonMarkObject).TypeIndex
            End If
            NvList.Add(TableNv)
        Next

        'Create the table cp list
        XifManager.CpTable.Clear()

        'Fills CpList with all of the configuration properties defined in this device's XIF file. 
        For Each cpFileIndex In [Enum].GetValues(GetType(ConfigurationPropertyFileIndex))
            If cpFileIndex = ConfigurationPropertyFileIndex.Nci Then
                Continue For
            End If
            For Each cp In Me(cpFileIndex)

                CpTable = GetCpTable(cp)

                cp.Table = CpTable

                If Not XifManager.CpTable.ContainsKey(CpTable.CFileName) Then
                    XifManager.CpTable.Add(CpTable.CFileName, CpTable)
                End If

                If cp.ConfigurationProperties.Count > 0 Then

                    For Each item In cp.ConfigurationProperties
                        item.Table = CpTable
                    Next
                End If

                CpTable.ConfigurationProperties.Add(cp)

            Next
        Next

        Dim NvCpList As New List(Of TableConfigurationProperty)

        For Each Item In XifManager.CpTable.Values
            Item.SortValue &= "0"
            NvCpList.Add(Item)
        Next
        XifManager.CpTable.Clear()

        Dim CpComp As New ComparisonIndexedString(Of TableConfigurationProperty)("SortValue")
        Dim NvComp As New ComparisonIndexedString(Of TableNetworkVariable)("SortValue")
        NvList.Sort(NvComp)

        NvCpList.Sort(CpComp)

        Dim ConfigurationProperties(5) As TableConfigurationProperty

        For Each Item In NvList
            XifManager.NvTable.Add(Item.CFileName, Item)

        Next
        Dim Temp As New List(Of TableConfigurationProperty)
        CheckIndexOrdre(NvCpList, Temp)

        For Each Item In Temp
            XifManager.CpTable.Add(Item.CFileName, Item)
        Next

    End Sub

    Private Function MovingToLast(ByVal cp As ConfigurationProperty) As Boolean
        If cp.TypeScope > FileScope.Standard Then
            If cp.TypeIndex = 7 OrElse _
                cp.TypeIndex = 8 Then
                Return True
            End If
        End If

        Return False
    End Function

    Private Sub CheckIndexOrdre(ByVal cpList As List(Of TableConfigurationProperty), ByRef list As List(Of TableConfigurationProperty))
        Dim Previous As TableConfigurationProperty = Nothing
        Dim Current As TableConfigurationProperty

        Dim CpListToBeMovedToLast As New List(Of TableConfigurationProperty)
        Dim Counter As Short
        Dim separator As String
        If cpList.Count = 0 Then
            Exit Sub
        End If
        list.Add(cpList(0))

        Dim Cp As TableConfigurationProperty
        Current = cpList(0)

        For Indice = 1 To cpList.Count - 1
            If Previous IsNot Nothing Then
                Current = Previous
                list.Add(Previous)
            End If
            Previous = cpList(Indice)
            If MovingToLast(Previous) Then
                CpListToBeMovedToLast.Add(Previous)

            Else
                If Current.ConfigurationProperties.Count > 1 AndAlso _
                    Previous.ConfigurationProperties.Count > 1 AndAlso _
                   Current.ConfigurationProperties(0).TypeIndex = Previous.ConfigurationProperties(0).TypeIndex Then


                    If Not TypeOf (Previous.ConfigurationProperties(0).Parent) Is NetworkVariable Then
                        Continue For
                    End If

                    Dim ParentIndex = CType(Previous.ConfigurationProperties(0).Parent, NetworkVariable).Index
                    Dim CurrentParentIndex As Integer


                    Dim List1 As New List(Of ConfigurationProperty)
                    For Each child In Current.ConfigurationProperties
                        If (child.Parent Is Nothing) Then
                            Continue For
                        End If

                        If Not TypeOf (child.Parent) Is NetworkVariable Then
                            Continue For
                        End If

                        CurrentParentIndex = CType(child.Parent, NetworkVariable).Index

                        If CurrentParentIndex > ParentIndex Then
                            List1.Add(child)
                        End If
                    Next

                    'List1 gets the cp of multiple network variables that have already been set to a value.
                    'Eg value sent by a bas. For instance, input variables of pidloop.

                    If List1.Count > 0 AndAlso _
                        List1(0).TypeIndex = 27 Then
                        Cp = CreateCpTableItem(List1(0))
                        Cp.CFileName = Current.CFileName & "2"
                        Cp.SortValue = Previous.SortValue.Substring(0, Previous.SortValue.Length - 1) + "1"


                        For Each Elem In List1
                            Current.ConfigurationProperties.Remove(Elem)
                            Cp.ConfigurationProperties.Add(Elem)
                            Elem.Table = Cp
                        Next

                        list.Add(Previous)
                        Current = Previous
                        Previous = Cp
                    End If
                End If
            End If
        Next
        If Not Previous Is Nothing Then

            list.Add(Previous)

        End If

        separator = list(list.Count - 1).SortValue
        Counter = 1
        separator = separator.Substring(0, separator.Length - 1)

        For Each item In CpListToBeMovedToLast
            If list.Contains(item) Then
                list.Remove(item)
            End If


            item.SortValue = separator & Counter
            list.Add(item)
            Counter += 1

        Next

    End Sub
    Private Function GetCpTable(ByVal item As ConfigurationProperty) As TableConfigurationProperty
        Dim TableItemName As String = XifBuilder.GetCpStructureName(item)
        Dim CpTable As TableConfigurationProperty


        If XifManager.CpTable.ContainsKey(TableItemName) Then
            CpTable = XifManager.CpTable(TableItemName)
        Else
            CpTable = CreateCpTableItem(item)
        End If

        CpTable.Shared = item.Shared

        If TableItemName.StartsWith("cpProPidParameters") Then
            CpTable.Alias = "cpPidLoop"

        End If
        Return CpTable
    End Function

    Private Function CreateCpTableItem(ByVal item As ConfigurationProperty) As TableConfigurationProperty
        Dim CpTable As New TableConfigurationProperty(item)
        CpTable.CFileName = XifBuilder.GetCpStructureName(item)

        If item.Dimension > 1 Then
            AddCpElements(CpTable)
        End If
        Return CpTable
    End Function

    Private Sub AddCpElements(ByVal item As ConfigurationProperty)
        If item.Dimension <= 1 Then
            Exit Sub
        End If
        item.Elements.Clear()

        Dim cp As ConfigurationProperty

        For Indice = 0 To item.Dimension - 1
            cp = New ConfigurationProperty(item.Line)
            cp.RawValue = item.RawValue
            item.Elements.Add(cp)

        Next
    End Sub

End Class
End Namespace
