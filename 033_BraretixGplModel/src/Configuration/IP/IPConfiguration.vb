#Region " Imports "

Imports System.Xml
Imports Braretix.Gpl.Model.Configuration.Common

#End Region

Namespace Configuration.IP

#Region " TimeZoneMappingInfo "

  ''' <summary>
  ''' TimeZoneMappingInfo contains information extracted from WindowsZones.xml file which contains mappings between windows time zones and olson time zones
  ''' </summary>
  ''' <remarks>
  ''' Windows time zones names are not the same as olson time zone names.  So we need to extract the mapping.
  ''' </remarks>
  Public Class TimeZoneMappingInfo

    Private m_WindowsTimeZoneDisplayName As String
    Private m_WindowsTimeZoneStandardName As String
    Private m_TimeZoneTerritory As String
    Private m_OlsonTimeZoneNames As New List(Of String)
    ''' <summary>
    ''' The wrapper is a view over the same list, so names added to the list later appear in
    ''' OlsonTimeZoneNames without rebuilding it.
    ''' </summary>
    Private m_ReadonlyOlsonTimeZoneNames As New ObjectModel.ReadOnlyCollection(Of String)(m_OlsonTimeZoneNames)

    ''' <summary>
    ''' Gets the WindowsTimeZoneDisplayName
    ''' </summary>
    Public ReadOnly Property WindowsTimeZoneDisplayName As String
      Get
        Return m_WindowsTimeZoneDisplayName
      End Get
    End Property

    ''' <summary>
    ''' Gets the WindowsTimeZoneStandardName
    ''' </summary>
    Public ReadOnly Property WindowsTimeZoneStandardName As String
      Get
        Return m_WindowsTimeZoneStandardName
      End Get
    End Property

    ''' <summary>
    ''' Gets the TimeZoneTerritory
    ''' </summary>
    Public ReadOnly Property TimeZoneTerritory As String
      Get
        Return m_TimeZoneTerritory
      End Get
    End Property

    ''' <summary>
    ''' Gets the OlsonTimeZoneNames
    ''' </summary>
    Public ReadOnly Property OlsonTimeZoneNames As ObjectModel.ReadOnlyCollection(Of String)
      Get
        Return m_ReadonlyOlsonTimeZoneNames
      End Get
    End Property

    Public Sub New(ByVal node As XmlNode)

      m_WindowsTimeZoneDisplayName = [Shared].Xml.XmlTools.GetAttributeValue("displayName", node, String.Empty)
      ' The Windows standard name comes from the "other" attribute;
      ' GetTimeZoneMappingFromStandardName matches against this value only.
      m_WindowsTimeZoneStandardName = [Shared].Xml.XmlTools.GetAttributeValue("other", node, String.Empty)
      m_TimeZoneTerritory = [Shared].Xml.XmlTools.GetAttributeValue("territory", node, String.Empty)
      ' The "type" attribute can list several Olson names separated by spaces, e.g. "Zone/A
      ' Zone/B" gives two entries; doubled spaces add no empty entries, and a missing attribute
      ' leaves the list empty.
      m_OlsonTimeZoneNames.AddRange([Shared].Xml.XmlTools.GetAttributeValue("type", node, String.Empty).Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries))

    End Sub

  End Class

#End Region

#Region " BacnetIPTimeZoneManager "

  ''' <summary>
  ''' BacnetIPTimeZoneManager gives BacnetIP devices the ability to lookup mappings between windows and olson timezones
  ''' </summary>
  Public Class BacnetIPTimeZoneManager

    ''' <summary>
    ''' Only shared members are used, so no instance is ever created.
    ''' </summary>
    Private Sub New()

    End Sub

#Region " Instance Fields "

    Private Shared _TimeZoneMappings As New List(Of TimeZoneMappingInfo)
    ''' <summary>
    ''' Callers get this view over the shared list, so they can read the mappings but not add to
    ''' them.
    ''' </summary>
    Private Shared _ReadonlyTimeZoneMappings As New ObjectModel.ReadOnlyCollection(Of TimeZoneMappingInfo)(_TimeZoneMappings)

#End Region

#Region " Constructor "
    ''' <summary>
    ''' Reads the time zone mappings file to initialize the time zone mappings list
    ''' </summary>
    ''' <remarks>
    ''' Since this class uses Shared members, the "Shared" constructor reads the xml file once and
    '''  after that all lookup logic reads information from internal "private" members. 
    ''' </remarks>
    Shared Sub New()
      'Read the TimeZoneMappings file
      ReadTimeZoneMappingsFile(GeneralSettings.TimeZoneMappingsFilePath)
    End Sub

    ''' <summary>
    ''' Reads the Time Zone Mappings file
    ''' </summary>
    ''' <param name="filePath">the file path</param>
    Private Shared Sub ReadTimeZoneMappingsFile(ByVal filePath As String)
      Try
        'The WindowsZones.xml file contains an <mapTimezones> node
        'Under that node there are multiple territories
        'To keep our list of time zones from containing duplicates, only use the main territory ("001")

        Dim doc As New XmlDocument
        doc.Load(filePath)

        ' Only territory 001 entries are kept; other territories repeat the same Windows names,
        ' and duplicates would make SingleOrDefault throw on lookup.
        For Each zoneNode As XmlNode In doc.SelectNodes("descendant::mapZone[@territory='001']")

          _TimeZoneMappings.Add(New TimeZoneMappingInfo(zoneNode))

        Next
      Catch ex As Exception
        ' A failed load is only logged, so the mapping list stays empty or partly filled and
        ' lookups return Nothing.
        [Shared].Runtime.ErrorManager.LogError(ex)
      End Try
    End Sub


#End Region

    ''' <summary>
    ''' Gets the time zone mappings defined in the WindowsZones.xml file
    ''' </summary>
    Public Shared Function GetTimeZoneMappings() As ObjectModel.ReadOnlyCollection(Of TimeZoneMappingInfo)
      Return _ReadonlyTimeZoneMappings
    End Function

    ''' <summary>
    ''' loops through all our TimeZoneMappingInfo objects and returns the one that matches the passed in standardName
    ''' </summary>
    ''' <param name="standardName">standardName is the "StandardName" which for windows timezones is the common name that is returned from .Net Framework</param>
    ''' <remarks>loops through all our TimeZoneMappingInfo objects and returns the one that matches the passed in standardName</remarks>
    Public Shared Function GetTimeZoneMappingFromStandardName(standardName As String) As TimeZoneMappingInfo

      ' Matching ignores case; returns Nothing when no entry matches and throws
      ' InvalidOperationException when two entries share the name.
      Return _TimeZoneMappings.SingleOrDefault(Function(tzInfo) tzInfo.WindowsTimeZoneStandardName.Equals(standardName, StringComparison.InvariantCultureIgnoreCase))

    End Function

  End Class

#End Region

End Namespace
