' Loads named schedule templates, each a name plus key/value pairs, from XML into a shared,
' process-wide list. The manager's shared constructor runs once on first use. It takes the XML
' from SmartSenseScheduleTemplates.xml in the configuration directory if that file exists, or else
' from the embedded resource, and appends the ScheduleTemplate elements under the first
' ScheduleTemplates element to Templates. GetScheduleTemplate finds a template by name, ignoring
' case, and WriteToXmlNode writes the same attribute layout that ReadFromXmlNode reads.
Imports System.IO
Imports System.Xml

Imports Braretix.Shared

Namespace Configuration.IP.SmartSense

  Public Class SmartSenseScheduleTemplate

    Public ReadOnly Property Name() As String
      Get
        Return Me._Name
      End Get
    End Property

    Public ReadOnly Property PropertyValues() As Dictionary(Of String, Object)
      Get
        Return Me._PropertyValues
      End Get
    End Property

    Public Sub New(name As String, propertyValues As Dictionary(Of String, Object))

      Me._Name = name
      ' Copies the pairs into the template's own dictionary, so later changes to the caller's
      ' dictionary do not affect the template.
      For Each key As KeyValuePair(Of String, Object) In propertyValues
        Me.PropertyValues.Add(key.Key, key.Value)
      Next

    End Sub

    Public Shared Function ReadFromXmlNode(ByVal node As XmlNode) As SmartSenseScheduleTemplate
      Dim name As String = [Shared].Xml.XmlTools.GetAttributeValue("name", node, String.Empty)
      Dim propertyValues As New Dictionary(Of String, Object)

      ' Matches PropertyValue elements at any depth below the node. Entries with an empty or
      ' missing key are skipped, and for a repeated key the last value wins: key "a" given 1 and
      ' then 2 keeps 2.
      For Each pvNode As XmlNode In node.SelectNodes("descendant::PropertyValue")
        Dim key As String = [Shared].Xml.XmlTools.GetAttributeValue("key", pvNode, String.Empty)
        Dim value As Object = [Shared].Xml.XmlTools.GetAttributeValue("value", pvNode, String.Empty)
        If Not String.IsNullOrEmpty(key) Then
          If propertyValues.ContainsKey(key) Then
            propertyValues(key) = value
          Else
            propertyValues.Add(key, value)
          End If
        End If
      Next

      Return New SmartSenseScheduleTemplate(name, propertyValues)

    End Function

    Public Sub WriteToXmlNode(node As XmlNode)
      [Shared].Xml.XmlTools.SetAttributeValue("name", node, Name)
      For Each pv As KeyValuePair(Of String, Object) In PropertyValues
        Dim pvNode As XmlNode = [Shared].Xml.XmlTools.AppendElement(node, "PropertyValue")
        [Shared].Xml.XmlTools.SetAttributeValue("key", pvNode, pv.Key)
        [Shared].Xml.XmlTools.SetAttributeValue("value", pvNode, pv.Value)
      Next
    End Sub

    Private _Name As String = String.Empty

    Private _PropertyValues As New Dictionary(Of String, Object)

  End Class

  Public Class SmartSenseScheduleTemplateCollection
    Inherits List(Of Configuration.IP.SmartSense.SmartSenseScheduleTemplate)

    Public Sub New()
      MyBase.New()
    End Sub

    Public Shared Function ReadFromXmlNode(node As XmlNode) As SmartSenseScheduleTemplateCollection
      Dim templates As New SmartSenseScheduleTemplateCollection
      ' Each ScheduleTemplate element at any depth becomes one template, in document order;
      ' templates with duplicate names are all kept.
      For Each templateNode As XmlNode In node.SelectNodes("descendant::ScheduleTemplate")
        templates.Add(SmartSenseScheduleTemplate.ReadFromXmlNode(templateNode))
      Next

      Return templates

    End Function

  End Class

  Public NotInheritable Class SmartSenseScheduleTemplateManager

    Public Shared ReadOnly Property Templates() As SmartSenseScheduleTemplateCollection
      Get
        Return SmartSenseScheduleTemplateManager._Templates
      End Get
    End Property

    ''' <summary>
    ''' Filled once by the shared constructor, which appends to this list through
    ''' ReadScheduleTemplatesFromDocument.
    ''' </summary>
    Private Shared _Templates As New SmartSenseScheduleTemplateCollection

    Private Const ScheduleTemplateFilename As String = "SmartSenseScheduleTemplates.xml"

    ''' <summary>
    ''' Runs before the first use of any shared member; if reading or parsing throws here, the type
    ''' fails to initialize and later uses raise TypeInitializationException.
    ''' </summary>
    Shared Sub New()
      ReadFromXml(SmartSenseScheduleTemplateManager.GetXml)
    End Sub

    Private Sub New()
      ' NOP
    End Sub

    Public Shared Function GetXml() As String
      ' A file in the configuration directory takes priority over the embedded copy.
      Dim xmlFile As String = Path.Combine(GeneralSettings.ConfigurationFilesBaseDirectory, SmartSenseScheduleTemplateManager.ScheduleTemplateFilename)
      If File.Exists(xmlFile) Then
        Return SmartSenseScheduleTemplateManager.GetXmlFromFile(xmlFile)

      Else
        Return SmartSenseScheduleTemplateManager.GetXmlFromResource(SmartSenseScheduleTemplateManager.ScheduleTemplateFilename)

      End If
    End Function

    Private Shared Function GetXmlFromFile(ByVal filename As String) As String
      Dim xmlString As String
      Using stream As Stream = File.OpenRead(filename)
        ' A VB array bound is the upper index, so Length - 1 allocates exactly Length bytes. The
        ' bytes are decoded as UTF-8, and a leading byte-order mark is dropped.
        Dim data(CType((stream.Length - 1), Integer)) As Byte
        stream.Read(data, 0, data.Length)
        xmlString = Text.Encoding.UTF8.GetString(data).TrimStart(ChrW(&HFEFF))
      End Using

      Return xmlString

    End Function

    Private Shared Function GetXmlFromResource(ByVal resourceName As String) As String
      Dim xmlString As String
      ' Embedded resource names carry the "Braretix.Gpl." prefix, so the resource must be embedded
      ' under that prefix plus the file name.
      Using stream As Stream = Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream("Braretix.Gpl." + resourceName)
        Dim data(CType((stream.Length - 1), Integer)) As Byte
        stream.Read(data, 0, data.Length)
        ' The embedded bytes are decoded as ASCII, unlike the UTF-8 path for the file, so any
        ' non-ASCII character in the embedded copy becomes "?".
        xmlString = Text.Encoding.ASCII.GetString(data)
      End Using

      Return xmlString

    End Function

    Private Shared Sub ReadFromXml(ByVal xmlString As String)
      Dim doc As New XmlDocument
      doc.LoadXml(xmlString)
      ReadFromDocument(doc)
    End Sub

    Private Shared Sub ReadFromDocument(ByVal document As XmlDocument)
      ReadScheduleTemplatesFromDocument(document)
    End Sub

    Private Shared Sub ReadScheduleTemplatesFromDocument(document As XmlDocument)
      ' Only the first ScheduleTemplates element is read; if there is none, Templates stays empty.
      Dim node As XmlNode = document.SelectSingleNode("descendant::ScheduleTemplates")
      If node IsNot Nothing Then
        Templates.AddRange(SmartSenseScheduleTemplateCollection.ReadFromXmlNode(node))
      End If

    End Sub

    Public Shared Function GetScheduleTemplate(ByVal templateName As String) As SmartSenseScheduleTemplate
      ' Compares names case-insensitively under the invariant culture; the first match in load
      ' order wins, and Nothing is returned when no name matches.
      Return Templates.FirstOrDefault(Function(t) String.Equals(t.Name, templateName, StringComparison.InvariantCultureIgnoreCase))
    End Function

  End Class

End Namespace
