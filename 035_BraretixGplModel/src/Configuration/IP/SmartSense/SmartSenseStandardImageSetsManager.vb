' Loads the standard image sets once per process and answers lookups from shared state. The shared
' constructor fetches the definition XML, preferring a file in the configuration directory and
' falling back to an embedded resource. It then parses Definitions into _ImageSets and
' EnumMappings into _EnumMappings. Definitions must be read first, because each mapping resolves
' its imageSetId through GetImageSet and throws XmlException when no set has that id. Any
' exception during this load surfaces as a TypeInitializationException on first use of the class.
Imports System.IO
Imports System.Xml
Imports Braretix.Shared.Xml

Namespace Configuration.IP.SmartSense
 
  Public Class SmartSenseStandardImageSetsManager
    Private Const DefinitionFilename As String = "SmartSenseStandardImageSets.xml"
    ''' <summary>
    ''' Filled once by the shared constructor and never cleared; ImageSets exposes this same
    ''' collection directly.
    ''' </summary>
    Private Shared _ImageSets As New SmartSenseImageSetCollection()
    ''' <summary>
    ''' Keys are the enumeration attribute values. Dictionary.Add throws ArgumentException when two
    ''' mappings share a key, which aborts the load.
    ''' </summary>
    Private Shared _EnumMappings As New Dictionary(Of String, SmartSenseImageSet)
    Public Shared ReadOnly Property ImageSets As SmartSenseImageSetCollection
      Get
        Return _ImageSets
      End Get
    End Property


    Shared Sub New()
      ReadFromXml(SmartSenseStandardImageSetsManager.GetXml)
    End Sub


    Private Sub New()
      ' Cannot be instantiated, shared only
    End Sub

    Public Shared Function GetXml() As String
      Dim definitionFilePath = Path.Combine(GeneralSettings.ConfigurationFilesBaseDirectory, DefinitionFilename)
      ' A file in ConfigurationFilesBaseDirectory replaces the built-in definitions entirely; the
      ' two sources are never merged.
      If File.Exists(definitionFilePath) Then
        Return SmartSenseStandardImageSetsManager.GetXmlFromFile(definitionFilePath)
      Else
        Return GetXmlFromResource(DefinitionFilename)
      End If
    End Function

    Private Shared Function GetXmlFromFile(ByVal filename As String) As String
      ' Bytes are decoded as UTF-8, or by the byte-order mark when one is present.
      Return File.ReadAllText(filename)
    End Function

    Private Shared Function GetXmlFromResource(ByVal resourceName As String) As String
      Dim xmlData As Byte()

      ' The resource name is prefixed with "Braretix.Gpl.". GetManifestResourceStream returns
      ' Nothing when no such resource exists.
      Using ns As Stream = System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("Braretix.Gpl." & resourceName)
        ' The array is sized to the full stream length, from 0 to Length-1; for example, a
        ' 1200-byte resource gives 1200 elements.
        ReDim xmlData(0 To CInt(ns.Length - 1))
        ns.Read(xmlData, 0, xmlData.Length)
      End Using

      ' ASCII decoding turns every byte above 127 into '?', whereas the file path decodes as
      ' UTF-8.
      Return System.Text.Encoding.ASCII.GetString(xmlData)
    End Function

    Private Shared Sub ReadFromXml(ByVal xmlString As String)
      Dim document As New XmlDocument
      document.LoadXml(xmlString)

      ReadFromDocument(document)
    End Sub

    Private Shared Sub ReadFromDocument(ByVal document As XmlDocument)
      ReadDefinitionsFromDocument(document)
      ReadEnumMappingsFromDocument(document)
    End Sub

    Private Shared Sub ReadDefinitionsFromDocument(ByVal document As XmlDocument)
      ' Only the first matching Definitions node is read. When it is absent, the list stays empty
      ' and no error is raised.
      Dim node As XmlNode = document.SelectSingleNode("descendant::StandardImageSets/Definitions")

      If node IsNot Nothing Then
        _ImageSets.AddRange(SmartSenseImageSetCollection.ReadFromXmlNode(node))
      End If
    End Sub

    Private Shared Sub ReadEnumMappingsFromDocument(ByVal document As XmlDocument)
      Dim node As XmlNode = document.SelectSingleNode("descendant::StandardImageSets/EnumMappings")

      If node IsNot Nothing Then
        Dim nodeMappings As XmlNodeList = node.SelectNodes("descendant::EnumMapping")

        ' Mappings are added in document order, and a bad entry stops the loop with the entries
        ' before it already stored.
        For Each nodeMapping In nodeMappings
          Dim imageSetId As Integer = ReadEnumMappingImageSetIdFromXmlNode(nodeMapping)
          Dim enumerationFullKey As String = ReadEnumMappingEnumerationFullKeyFromXmlNode(nodeMapping)
          Dim imageSet As SmartSenseImageSet = GetImageSet(imageSetId)

          If imageSet Is Nothing Then
            Throw New XmlException(String.Format("Invalid image set enumeration mapping definition. The imageSetId {0} refers to an unknown image set", imageSetId))
          End If

          _EnumMappings.Add(enumerationFullKey, imageSet)
        Next
      End If
    End Sub

    Private Shared Function ReadEnumMappingImageSetIdFromXmlNode(ByVal node As XmlNode) As Integer
      Dim strValue As String = XmlTools.GetAttributeValue("imageSetId", node, String.Empty)

      If String.IsNullOrEmpty(strValue) Then
        Throw New XmlException("Invalid image set enumeration mapping definition. An imageSetId attribute is mandatory")
      End If

      Try
        ' CInt also accepts text such as "3.0"; non-numeric text throws, and that error is
        ' reported as an XmlException.
        Return CInt(strValue)
      Catch ex As Exception
        Throw New XmlException("Invalid image set enumeration mapping definition. The imageSetId attribute must be numeric")
      End Try
    End Function

    Private Shared Function ReadEnumMappingEnumerationFullKeyFromXmlNode(ByVal node As XmlNode) As String
      Dim strValue As String = XmlTools.GetAttributeValue("enumeration", node, String.Empty)

      If String.IsNullOrEmpty(strValue) Then
        Throw New XmlException("Invalid image set enumeration mapping definition. An enumeration attribute is mandatory")
      End If

      Return strValue
    End Function


    Public Shared Function GetImageSet(ByVal imageSetId As Integer) As SmartSenseImageSet
      ' When ids repeat, the first matching set in load order wins; an unknown id gives Nothing.
      Return SmartSenseStandardImageSetsManager._ImageSets.FirstOrDefault(Function(s) s.Id = imageSetId)
    End Function

    Public Shared Function GetEnumerationDefaultImageSet(ByVal enumerationFullKey As String) As SmartSenseImageSet
      Dim result As SmartSenseImageSet = Nothing

      ' An unknown key returns Nothing instead of throwing. Lookups are case-sensitive because the
      ' dictionary uses the default string comparer, and a Nothing key throws
      ' ArgumentNullException.
      If _EnumMappings.TryGetValue(enumerationFullKey, result) Then
        Return result
      Else
        Return Nothing
      End If
    End Function

  End Class
End Namespace
