' Holds application-wide settings in shared properties: undo depth, variable naming options,
' folder paths and the default drawing sheet page size. The shared constructor works out the
' documents, toolbox and configuration folders once, on first use of the class. Configuration file
' paths are stored as given and resolved on each read. A relative name is placed under the
' configuration folder, and a rooted path is returned unchanged.
Imports System.Drawing

Public Class GeneralSettings
    ''' <summary>
    ''' The constructor is protected and empty, so the class is used only through its shared
    ''' members.
    ''' </summary>
    Protected Sub New()
        ' prevent the object from being instatiated
    End Sub

    Shared Sub New()

        ' The documents folder is the user's Personal folder with company name and product name
        ' subfolders taken from the platform info. Both toolbox folders sit below it.
        _ApplicationDocumentsFolderPath = IO.Path.Combine(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), Info.Odm.OdmInfo.CompanyName), Info.Odm.OdmInfo.ProductName)
        _ToolboxDesignDirectory = IO.Path.Combine(_ApplicationDocumentsFolderPath, "Toolboxes\Design")
        _ToolboxRunTimeDirectory = IO.Path.Combine(_ApplicationDocumentsFolderPath, "Toolboxes\RunTime")
        ' Configuration files live in a Config folder beside the application's assembly, not in
        ' the user's documents folder.
        _ConfigurationFilesBaseDirectory = IO.Path.Combine(My.Application.Info.DirectoryPath, "Config")

    End Sub

    ''' <summary>
    ''' Application commands history 
    ''' </summary>
    Public Shared Property NumberOfUndoLevels As Integer

    ''' <summary>
    ''' Rename network variable 
    ''' </summary>
    Public Shared Property RenameNetworkVariable As Boolean


    ''' <summary>
    ''' Add default prefix to network variable  . 
    ''' </summary>
    Public Shared Property AddPrefixToNetWorkVariable As Boolean

    ''' <summary>
    ''' When set, adding monitors to the selected blocks adds none.
    ''' </summary>
    Public Shared Property MonitorEqualOnlyOnPort As Boolean


    ''' <summary>
    ''' Application Directories
    ''' </summary>
    Public Shared Property ToolboxDesignDirectory As String

    Public Shared Property ToolboxRunTimeDirectory As String

    ''' <summary>
    ''' The extension is stored without a leading dot.
    ''' </summary>
    Public Shared Property ToolboxFileExtension As String = "dll"

    Public Shared Property ApplicationDocumentsFolderPath As String


    Public Shared Property ConfigurationFilesBaseDirectory As String


    ''' <summary>
    ''' Holds the value as set, relative or rooted; only the property getter resolves it.
    ''' </summary>
    Private Shared _LanguageFilesDirectory As String = "Languages"

    ''' <summary>
    ''' By default this resolves to the Languages subfolder of the Config folder. A relative value
    ''' is joined with ConfigurationFilesBaseDirectory as it is at read time, so changing the base
    ''' later moves the result.
    ''' </summary>
    Public Shared Property LanguageFilesDirectory As String
        Get
            If Not IO.Path.IsPathRooted(_LanguageFilesDirectory) Then
                Return IO.Path.Combine(ConfigurationFilesBaseDirectory, _LanguageFilesDirectory)
            Else
                Return _LanguageFilesDirectory
            End If
        End Get
        Set(value As String)
            _LanguageFilesDirectory = value
        End Set
    End Property

    Private Shared _WirelessSensorsFile As String = "WirelessSensors.xml"

    Public Shared Property WirelessSensorsFilePath As String
        Get
            ' For example, the default WirelessSensors.xml becomes the Config folder joined with
            ' that name. A rooted value set by a caller skips the base folder.
            If Not IO.Path.IsPathRooted(_WirelessSensorsFile) Then
                Return IO.Path.Combine(ConfigurationFilesBaseDirectory, _WirelessSensorsFile)
            Else
                Return _WirelessSensorsFile
            End If
        End Get
        Set(value As String)
            _WirelessSensorsFile = value
        End Set
    End Property


    Private Shared _ThermistorsFile As String = "Thermistors.xml"

    Public Shared Property ThermistorsFilePath As String
        Get
            If Not IO.Path.IsPathRooted(_ThermistorsFile) Then
                Return IO.Path.Combine(ConfigurationFilesBaseDirectory, _ThermistorsFile)
            Else
                Return _ThermistorsFile
            End If
        End Get
        Set(value As String)
            _ThermistorsFile = value
        End Set
    End Property


    Private Shared _LightAndSunblindModulesFile As String = "LightAndSunblindModules.xml"

    Public Shared Property LightAndSunblindModulesFilePath As String
        Get
            If Not IO.Path.IsPathRooted(_LightAndSunblindModulesFile) Then
                Return IO.Path.Combine(ConfigurationFilesBaseDirectory, _LightAndSunblindModulesFile)
            Else
                Return _LightAndSunblindModulesFile
            End If
        End Get
        Set(value As String)
            _LightAndSunblindModulesFile = value
        End Set
    End Property
    Private Shared _TimeZoneMappings As String = "TimeZoneMappings.xml"

    Public Shared Property TimeZoneMappingsFilePath As String
        Get
            If Not IO.Path.IsPathRooted(_TimeZoneMappings) Then
                Return IO.Path.Combine(ConfigurationFilesBaseDirectory, _TimeZoneMappings)
            Else
                Return _TimeZoneMappings
            End If
        End Get
        Set(value As String)
            _TimeZoneMappings = value
        End Set
    End Property

    Private Shared _GenericExtensionsFile As String = "GenericExtensions.xml"

    Public Shared Property GenericExtensionsFilePath As String
        Get
            If Not IO.Path.IsPathRooted(_GenericExtensionsFile) Then
                Return IO.Path.Combine(ConfigurationFilesBaseDirectory, _GenericExtensionsFile)
            Else
                Return _GenericExtensionsFile
            End If
        End Get
        Set(value As String)
            _GenericExtensionsFile = value
        End Set
    End Property


    ''' <summary>
    ''' The default page is 1100 by 850 with the Custom option. The option is kept as Object and
    ''' cast back to PageSizeOptions on each read.
    ''' </summary>
    Private Shared m_DrawingSheetPageSize As Size = New Size(1100, 850)
    Private Shared m_DrawingSheetPageSizeOption As Object = PageSizeOptions.Custom

    Public Shared Property DrawingSheetPageSize() As Size
        Get
            Return m_DrawingSheetPageSize
        End Get
        Set(ByVal value As Size)
            m_DrawingSheetPageSize = value
        End Set
    End Property

    Public Shared Property DrawingSheetPageSizeOption() As PageSizeOptions
        Get
            Return CType(m_DrawingSheetPageSizeOption, PageSizeOptions)
        End Get
        Set(ByVal value As PageSizeOptions)
            m_DrawingSheetPageSizeOption = value
        End Set
    End Property

End Class
