' Holds the language choice for a device configuration as a property-bag component. The user picks
' a display name from the installed language files, and the internal name, file name and CRC are
' derived from that choice. Both the display-name constructor and the property-changed handler
' look the name up through SmartSenseLanguageHelper and, on a match, fill in the other three
' values, so values loaded from XML get the same derivation. GetLanguagesDisplayNames supplies the
' editor's choice list and lets an optional delegate prune it. FormatDeviceFilename turns the
' stored file name into a device resource path.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Shared.Properties
Imports Braretix.Shared.ObjectWrite.Xml

Namespace Configuration.IP.SmartSense


#Region "Language Info"

  <Serializable()>
  <XmlElementName("Language")>
  <DisplayName("Language properties")>
  <ObjectXmlWriter(GetType(Braretix.Gpl.Model.Configuration.IP.SmartSense.SmartSenseLanguageInfoXmlWriter))>
  Public Class SmartSenseLanguageInfo
    Inherits Braretix.Shared.Properties.Component

#Region "Constants, Variables And Properties "

    ''' <summary>
    ''' Appended to the lower-cased internal name; for example, a name of English gives english.xml.
    ''' </summary>
    Private Const SmartSenseLanguageFileExtension As String = ".xml"

    ''' <summary>
    ''' Optional hook that receives the complete choice list together with this instance and may
    ''' edit the list in place before it is returned.
    ''' </summary>
    Private m_LanguagesFilterDelegate As Action(Of List(Of PropertyEnumMember), SmartSenseLanguageInfo)

    ''' <summary>
    ''' Internal name of the language (english name), used for the file name
    ''' </summary>
    <XmlVisible(False)>
    <DefaultValue("")>
    <Operational(False, PropertyOperationState.Write)>
    Public Overrides ReadOnly Property Name As GenericProperty(Of String)
      Get
        Return MyBase.Name
      End Get
    End Property

    ''' <summary>
    ''' Name of the language used for the user interface
    ''' </summary>
    <DisplayName("Default")>
    <CustomEnumProvider("GetLanguagesDisplayNames", False, True)>
    <BindableProperty(False)>
    <XmlElementName("Name")>
    <XmlRepresentation(XmlRepresentation.Attribute)>
    Public ReadOnly Property DisplayName As GenericProperty(Of String)
      Get
        Return Me.Properties.Item("DisplayName")
      End Get
    End Property

    ''' <summary>
    ''' Relative path to the language file
    ''' </summary>
    <Browsable(False)>
    <DefaultValue("")>
    <XmlVisible(True)>
    <XmlElementName("File")>
    <XmlRepresentation(XmlRepresentation.Attribute)>
    Public ReadOnly Property LanguageFile As GenericProperty(Of String)
      Get
        Return Me.Properties.Item("LanguageFile")
      End Get
    End Property

    ''' <summary>
    ''' Crc of the language file
    ''' </summary>
    <Browsable(False)>
    <XmlVisible(False)>
    <ReadOnlyProperty(True)>
    <XmlElementName("Crc")>
    <XmlRepresentation(XmlRepresentation.Attribute)>
    Public ReadOnly Property LanguageFileCrc As GenericProperty(Of UInteger)
      Get
        Return Me.Properties.Item("LanguageFileCrc")
      End Get
    End Property

    ''' <summary>
    ''' Delegate to filter the list of supported languages
    ''' </summary>
    Public Property LanguagesFilterDelegate As Action(Of List(Of PropertyEnumMember), SmartSenseLanguageInfo)
      Get
        Return m_LanguagesFilterDelegate
      End Get

      Set(ByVal value As Action(Of List(Of PropertyEnumMember), SmartSenseLanguageInfo))
        m_LanguagesFilterDelegate = value
      End Set
    End Property

#End Region

#Region "Construction"
    Public Sub New()
    End Sub

    Public Sub New(ByVal displayName As String, ByVal isDefault As Boolean)
      Me.DisplayName.FastSetValue(displayName)

      ' Retrieve the language file info
      Dim e = SmartSenseLanguageHelper.GetSmartSenseLanguageFileInfo(displayName)
      If e IsNot Nothing Then
        Me.Name.FastSetValue(e.Name)
        Me.LanguageFile.FastSetValue(e.Name.ToLowerInvariant() + SmartSenseLanguageFileExtension)
        Me.LanguageFileCrc.FastSetValue(e.ContentCrc)
      End If
    End Sub

    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
      MyBase.New(info, context)
    End Sub

    Protected Overrides Sub InitializeProperties()
      MyBase.InitializeProperties()

      ' These keys must match the strings that the DisplayName, LanguageFile and LanguageFileCrc
      ' accessors look up, or those accessors find no property.
      Me.AddProperty(New GenericProperty(Of String)(Me, "DisplayName"))
      Me.AddProperty(New GenericProperty(Of String)(Me, "LanguageFile"))
      Me.AddProperty(New GenericProperty(Of UInteger)(Me, "LanguageFileCrc"))
    End Sub

#End Region

#Region "Functions"

    Public Sub ValidateConfiguration()
      ' The check repeats the lookup by display name instead of relying on the stored
      ' LanguageFile, so a language whose file info is no longer found is still reported.
      If SmartSenseLanguageHelper.GetSmartSenseLanguageFileInfo(DisplayName.Value) Is Nothing Then
        Throw New InvalidConfigurationException(String.Format("Language information file for '{0}' is not found, verify {1} installation.", Me.DisplayName.Value, Braretix.Gpl.Info.Odm.OdmInfo.ProductName))
      End If
    End Sub

#End Region

    Protected Overrides Sub OnPropertyChanged(ByVal e As PropertyValueChangedEventArgs)
      MyBase.OnPropertyChanged(e)

      ' If properties are set when loaded from XML
      If ReferenceEquals(e.Property, DisplayName) Then
        ' An empty display name skips the lookup and leaves the derived values as they were.
        If Not String.IsNullOrEmpty(DisplayName.Value) Then
          Dim language = SmartSenseLanguageHelper.GetSmartSenseLanguageFileInfo(DisplayName.Value)
          If language IsNot Nothing Then
            Me.Name.Value = language.Name
            Me.LanguageFile.FastSetValue(language.Name.ToLowerInvariant() + SmartSenseLanguageFileExtension)
            Me.LanguageFileCrc.FastSetValue(language.ContentCrc)
          End If
        End If
      End If
    End Sub

    Private Function GetLanguagesDisplayNames() As List(Of PropertyEnumMember)
      Dim result As New List(Of PropertyEnumMember)
      ' Indices follow the order of AllLanguageFiles: 0, 1, 2 and so on. They are assigned before
      ' filtering, so entries removed by the delegate leave gaps.
      Dim i As Integer = 0
      For Each language In SmartSenseLanguageHelper.AllLanguageFiles
        result.Add(New PropertyEnumMember(i, language.DisplayName))
        i += 1
      Next

      If Me.LanguagesFilterDelegate IsNot Nothing Then
        Me.LanguagesFilterDelegate.Invoke(result, Me)
      End If

      Return result
    End Function

#Region "Generators related"

    Public Function FormatDeviceFilename() As String
      ' Example: a LanguageFile of english.xml gives resources/english.xml; an empty LanguageFile
      ' gives resources/ alone.
      Return String.Format("resources/{0}", Me.LanguageFile.Value)
    End Function

#End Region

  End Class

#End Region
End Namespace
