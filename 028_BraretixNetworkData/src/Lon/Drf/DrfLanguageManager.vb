' Keeps one shared table of language definitions, keyed by language key and loaded from XML. The
' shared constructor fills it from a resource embedded in this assembly before any member is used.
' The file and resource readers can reload it at any later time. Both readers decode the text as
' UTF-8, honoring a byte-order mark, and pass it to one parser. That parser empties the table and
' adds one entry for each DrfLanguage element. Lookups by key, by either local identifier or by
' file extension all search this table.
Imports System.IO
Imports System.Reflection
Imports System.Text
Imports System.Xml
Imports Braretix.Shared.Xml

Namespace Lon.Drf
    Public Class DrfLanguageManager

        Public Const DefinitionFilename As String = "DrfLanguageDefinition.xml"
        ''' <summary>
        ''' UnknownDrfLocal equals 0, which the parser rejects as a missing drfLocal, so no loaded
        ''' language carries it.
        ''' </summary>
        Public Const AnyDrfLocal As Integer = -1
        Public Const UnknownDrfLocal As Integer = 0

        ''' <summary>
        ''' Languages returns this same instance, so holders of the dictionary see every reload and
        ''' can also change its contents.
        ''' </summary>
        Private Shared _Languages As New Dictionary(Of String, DrfLanguageInfo)
        Shared Sub New()
            ReadDefinition()
        End Sub
        ''' <summary>
        ''' A private constructor prevents instances, since every member is shared.
        ''' </summary>
        Private Sub New()
        End Sub

        Public Shared ReadOnly Property Languages As Dictionary(Of String, DrfLanguageInfo)
            Get
                Return _Languages
            End Get
        End Property


        ''' <summary>
        ''' The resource name is RootEntity's namespace followed by a dot and DefinitionFilename.
        ''' </summary>
        Public Shared Sub ReadDefinition()
            Dim asm As Assembly = Assembly.GetExecutingAssembly()
            ReadDefinitionFromResource(asm, GetType(RootEntity).Namespace & "." & DefinitionFilename)
        End Sub

        ''' <summary>
        ''' Read the drf language definition from a xml file.
        ''' </summary>
        ''' <param name="filename">The file name where to read the definitions.</param>
        ''' <remarks>Use <see cref="ReadDefinition">ReadDefinition</see> to read the standard definition file.</remarks>
        Public Shared Sub ReadDefinitionFromFile(filename As String)
            Dim xmlString As String
            Using fs As Stream = File.OpenRead(filename)
                Using reader As New StreamReader(fs, Encoding.UTF8, True)
                    xmlString = reader.ReadToEnd()
                End Using
            End Using

            ReadDefinitionFromXmlString(xmlString)

        End Sub

        ''' <summary>
        ''' Read the drf language definition from an embedded resource.
        ''' </summary>
        ''' <param name="asm">The assembly in which the definition is stored.</param>
        ''' <param name="resourceName">The name of the ressource containing the definition.</param>
        ''' <remarks>Use <see cref="ReadDefinition">ReadDefinition</see> to read the standard definition file.</remarks>
        Public Shared Sub ReadDefinitionFromResource(asm As Assembly, resourceName As String)
            Dim xmlString As String
            Using fs As Stream = asm.GetManifestResourceStream(resourceName)
                Using reader As New StreamReader(fs, Encoding.UTF8, True)
                    xmlString = reader.ReadToEnd()
                End Using
            End Using

            ReadDefinitionFromXmlString(xmlString)
        End Sub

        ''' <summary>
        ''' The table is cleared before parsing begins. If a later node throws, the table keeps only
        ''' the languages added before the failure. A repeated key also throws, from Dictionary.Add.
        ''' </summary>
        Private Shared Sub ReadDefinitionFromXmlString(xmlString As String)
            _Languages.Clear()

            Dim xdoc As New XmlDocument
            xdoc.LoadXml(xmlString)

            Dim languageInfo As DrfLanguageInfo
            ' The descendant axis finds DrfLanguage elements at any depth, not only direct
            ' children of the root.
            For Each fileTypeNode As XmlNode In xdoc.SelectNodes("descendant::DrfLanguage")
                'Read drf language info from xml node
                languageInfo = ReadDrfLanguageDefinitionFromXmlNode(fileTypeNode)
                _Languages.Add(languageInfo.Key, languageInfo)
            Next
        End Sub

        ''' <summary>
        ''' Every attribute is required. Missing text attributes default to empty and numeric ones
        ''' default to "0", and both cases raise an exception. A drfLocal that is not numeric makes
        ''' Integer.Parse throw.
        ''' </summary>
        Private Shared Function ReadDrfLanguageDefinitionFromXmlNode(node As XmlNode) As DrfLanguageInfo

            Dim key As String = XmlTools.GetAttributeValue("key", node, String.Empty)    'Identifier key of the language
            If String.IsNullOrEmpty(key) Then
                Throw New Exception("Invalid drf language definition. Language key is missing")
            End If

            Dim description = XmlTools.GetAttributeValue("description", node, String.Empty) 'Language description
            If String.IsNullOrEmpty(description) Then
                Throw New Exception("Invalid drf language definition. Language description is missing")
            End If

            Dim localId As Integer = Integer.Parse(XmlTools.GetAttributeValue("drfLocal", node, "0"))
            If localId = 0 Then
                Throw New Exception("Invalid drf language definition. Echelon's localization identifier is missing")
            End If

            Dim msLocal As Integer = XmlTools.GetAttributeValue("microsoftLocal", node, "0")
            If msLocal = 0 Then
                Throw New Exception("Invalid drf language definition. Microsoft's localization identifier is missing")
            End If

            Dim extension As String = XmlTools.GetAttributeValue("fileExtension", node, String.Empty)    'File extension associated to this language
            If String.IsNullOrEmpty(extension) Then
                Throw New Exception("Invalid drf language definition. Associated Drf file extension is missing")
            End If

            Return New DrfLanguageInfo(key, description, localId, msLocal, extension)

        End Function
        ''' <summary>
        ''' Returns Nothing for an unknown key. Keys are compared with the dictionary's default,
        ''' case-sensitive comparer.
        ''' </summary>
        Public Shared Function GetLanguageFromKey(key As String) As DrfLanguageInfo
            If Not _Languages.ContainsKey(key) Then Return Nothing
            Return _Languages.Item(key)
        End Function
        ''' <summary>
        ''' Duplicate local identifiers are not rejected at load time, so this returns the first
        ''' match the enumeration yields, or Nothing when there is none.
        ''' </summary>
        Public Shared Function GetLanguageFromDrfLocal(drflocal As Integer) As DrfLanguageInfo
            Return _Languages.Values.FirstOrDefault(Function(l) l.DrfLocal = drflocal)
        End Function

        Public Shared Function GetLanguageFromMicrosoftLocal(msLocal As Integer) As DrfLanguageInfo
            Return _Languages.Values.FirstOrDefault(Function(l) l.MicrosoftLocal = msLocal)
        End Function

        ''' <summary>
        ''' Extensions are compared ignoring case, so "DRF" and "drf" find the same language.
        ''' </summary>
        Public Shared Function GetLanguageFromFileExtension(fileExtension As String) As DrfLanguageInfo
            Return _Languages.Values.FirstOrDefault(Function(l) String.Equals(l.FileExtension, fileExtension, StringComparison.InvariantCultureIgnoreCase))

        End Function
    End Class
End Namespace
