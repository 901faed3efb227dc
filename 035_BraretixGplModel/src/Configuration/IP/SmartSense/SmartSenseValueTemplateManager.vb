Imports System.IO
Imports System.Reflection
Imports System.Text
Imports System.Xml
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense.Template
Imports Braretix.Network.Win.Template

Namespace Configuration.IP.SmartSense

    ''' <summary>
    ''' Holds the value templates, loaded once by the shared constructor when the type is first
    ''' used. A load failure therefore surfaces as a TypeInitializationException at that first use.
    ''' </summary>
    Public NotInheritable Class SmartSenseValueTemplateManager

        Private Const ValueTemplateFilename As String = "SmartSenseValueTemplates.xml"

        Public Shared ReadOnly Property Templates As SmartSenseValueTemplateCollection

        Shared Sub New()
            ' Must exist before ReadFromXml runs, because reading adds into this collection.
            _Templates = New SmartSenseValueTemplateCollection()

            'Read the configuration XML file and set internal variables with its contents
            ReadFromXml(GetXml)
        End Sub

        Private Sub New()
        End Sub

        Public Shared Function GetXml() As String

            'Check to see if file is available in Run Directory first.
            Dim filename As String = Path.Combine(GeneralSettings.ConfigurationFilesBaseDirectory, ValueTemplateFilename)

            ' A file in the configuration directory takes precedence; the embedded resource is
            ' used only when no such file exists.
            Return If(File.Exists(filename), GetXmlFromFile(filename), GetXmlFromResource(ValueTemplateFilename))
        End Function

        Private Shared Function GetXmlFromFile(filename As String) As String
            Using stream As Stream = File.OpenRead(filename)
                ' The buffer is sized from the stream length. A zero-length file gives an empty
                ' string, which LoadXml rejects.
                Dim data(CInt(stream.Length) - 1) As Byte
                stream.Read(data, 0, data.Length)

                'Configuration file is always ASCII.
                Return Encoding.ASCII.GetString(data)
            End Using
        End Function

        Private Shared Function GetXmlFromResource(resourceName As String) As String
            ' Resources are looked up under the "Braretix.Gpl." prefix. With no resource of that
            ' name the stream is Nothing and reading its Length throws.
            Using stream As Stream = Assembly.GetExecutingAssembly.GetManifestResourceStream("Braretix.Gpl." & resourceName)
                Dim data(CInt(stream.Length) - 1) As Byte
                stream.Read(data, 0, data.Length)

                'Configuration file is always ASCII.
                Return Encoding.ASCII.GetString(data)
            End Using
        End Function

        Private Shared Sub ReadFromXml(xmlString As String)
            Dim xml As XmlDocument = New XmlDocument()
            xml.LoadXml(xmlString)
            ReadFromDocument(xml)
        End Sub

        Private Shared Sub ReadFromDocument(document As XmlDocument)
            'Manager can add/remove other configuration file to retrieve here
            ReadValueTemplatesFromDocument(document)
        End Sub

        Private Shared Sub ReadValueTemplatesFromDocument(document As XmlDocument)
            ' Takes the first ValueTemplates element at any depth. Without one, Templates stays
            ' empty and every lookup returns Nothing.
            Dim valueTemplatesNode As XmlNode = document.SelectSingleNode("descendant::ValueTemplates")
            If valueTemplatesNode IsNot Nothing Then
                Templates.AddRange(SmartSenseValueTemplateCollection.ReadFromXmlNode(valueTemplatesNode))
            End If
        End Sub

        Public Shared Function GetValueTemplate(templateName As String) As SmartSenseValueTemplate
            ' Names match case-insensitively. With duplicate names the first loaded wins; an
            ' unknown name returns Nothing.
            Return Templates.FirstOrDefault(Function(t) String.Equals(t.Name, templateName, StringComparison.InvariantCultureIgnoreCase))
        End Function

    End Class

End Namespace
