' Loads the alarm message variable definitions once per process, in the shared constructor, into
' shared state. It reads a definition XML file from the configuration directory if one exists, and
' otherwise reads an embedded resource of the same name. The XML supplies the two format
' delimiters and one BacnetIPAlarmMessageVariableInfo for each AlarmMessageVariable element.
' Callers then query the shared Variables list by object type.
Imports System.Xml
Imports System.IO
Imports System.Reflection
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Shared.Xml

Namespace Configuration.IP
Public Class BacnetIPAlarmMessageVariableManager
    Private Const DefinitionFilename As String = "BacnetIPAlarmMessageVariableDefinition.xml"
    Public Shared ReadOnly Property VariableFormatLeftDelimiter As String
    Public Shared ReadOnly Property VariableFormatRightDelimiter As String
    ''' <summary>
    ''' Initialized before the shared constructor body runs, so ReadDefinition can add to the list.
    ''' A second load would append duplicates rather than replace entries.
    ''' </summary>
    Public Shared ReadOnly Property Variables As List(Of BacnetIPAlarmMessageVariableInfo) = New List(Of BacnetIPAlarmMessageVariableInfo)
    ''' <summary>
    ''' static constructor
    ''' </summary>
    Shared Sub New()
        ReadDefinition()
    End Sub
    Private Sub New()

    End Sub
    Private Shared Sub ReadDefinition()
        ' A file in the configuration directory takes precedence over the built-in definition.
        Dim def As String = Path.Combine(GeneralSettings.ConfigurationFilesBaseDirectory, DefinitionFilename)
        If File.Exists(def) Then
            ReadDefinitionFromFile(def)
        Else
            ReadDefinitionFromResource(DefinitionFilename)
        End If
    End Sub
    Private Shared Sub ReadDefinitionFromFile(filename As String)
        ' The content is decoded as UTF-8 unless a byte-order mark names another encoding; the
        ' mark itself is skipped.
        ReadDefinitionFromXmlString(File.ReadAllText(filename))
    End Sub
    Private Shared Sub ReadDefinitionFromResource(resourceName As String)
        Dim xml As String
        ' The manifest resource name is the namespace of Model.Project joined by "." to the file
        ' name.
        Using s As Stream = Assembly.GetExecutingAssembly.GetManifestResourceStream(GetType(Model.Project).Namespace & "." & resourceName)
            Dim content() As Byte = New Byte(CInt(s.Length - 1)) {}
            s.Read(content, 0, content.Length)
            ' The embedded bytes are decoded as ASCII, so any non-ASCII characters in the resource
            ' do not come through unchanged.
            xml = Text.Encoding.ASCII.GetString(content)
        End Using

        ReadDefinitionFromXmlString(xml)
    End Sub
    Private Shared Sub ReadDefinitionFromXmlString(xmlString As String)
        Dim xmldoc As New XmlDocument
        xmldoc.LoadXml(xmlString)
        ' "{" and "}" are passed as the fallback values when the root element lacks these
        ' attributes.
        _VariableFormatLeftDelimiter = XmlTools.GetAttributeValue("variableFormatLeftDelimiter", xmldoc.DocumentElement, "{")
        _VariableFormatRightDelimiter = XmlTools.GetAttributeValue("variableFormatRightDelimiter", xmldoc.DocumentElement, "}")
        ' The descendant axis matches AlarmMessageVariable elements at any depth, and they are
        ' added in document order.
        For Each node As XmlNode In xmldoc.SelectNodes("descendant::AlarmMessageVariable")
            Variables.Add(ReadVariableDefinitionFromXmlNode(node))
        Next
    End Sub
    Private Shared Function ReadVariableDefinitionFromXmlNode(node As XmlNode) As BacnetIPAlarmMessageVariableInfo
        Dim signature As String = XmlTools.GetAttributeValue("signature", node, String.Empty)
        ' A missing or empty signature aborts the whole load, not just this entry.
        If String.IsNullOrEmpty(signature) Then
            Throw New Exception("Invalid alarm message variable definition. A variable signature is mandatory")
        End If

        Dim description As String = XmlTools.GetAttributeValue("description", node, String.Empty)
        If String.IsNullOrEmpty(description) Then
            Throw New Exception("Invalid alarm message variable definition. A variable description is mandatory")
        End If

        Dim lstRestrictedObjectTypes As New List(Of ObjectType)
        ' The attribute is a comma-separated list. "A, B," splits into "A", " B" and "". Each part
        ' is trimmed, and empty parts are skipped.
        For Each type As String In XmlTools.GetAttributeValue("restrictedObjectTypes", node, String.Empty).Split(","c)
            type = type.Trim()
            If Not String.IsNullOrEmpty(type) Then
                ' Enum.Parse is case-sensitive here and throws on a name that is not an ObjectType
                ' member, which aborts the load.
                lstRestrictedObjectTypes.Add(CType([Enum].Parse(GetType(ObjectType), type), ObjectType))
            End If
        Next

        Return New BacnetIPAlarmMessageVariableInfo(signature, description, lstRestrictedObjectTypes)
    End Function
    ''' <summary>
    ''' Returns a new list on each call, keeping the definition order. Variables with no
    ''' restrictions are included for every object type, and restricted ones only for a listed type.
    ''' </summary>
    Public Shared Function GetAlarmMessageVariablesForObjectType(objectType As ObjectType) As List(Of BacnetIPAlarmMessageVariableInfo)
        Dim lst As New List(Of BacnetIPAlarmMessageVariableInfo)
        For Each def As BacnetIPAlarmMessageVariableInfo In Variables
            If def.RestrictedObjectTypes.Count <= 0 OrElse def.RestrictedObjectTypes.Contains(objectType) Then
                lst.Add(def)
            End If
        Next
        Return lst
    End Function

End Class
End Namespace
