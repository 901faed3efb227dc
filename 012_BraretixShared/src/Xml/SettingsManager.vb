Imports System.Text
Imports System.Xml

Namespace Xml

  Public Class SettingsManager

#Region "Exposes a way to store and retrieve generic settings organized as key value pairs in a hierarchical structure"

    ''' <summary>
    ''' Keys are case-sensitive under the default string comparer.
    ''' </summary>
    Private m_Settings As New Dictionary(Of String, String)

#End Region

#Region "Exposes properties to access the structure of settings"

    ''' <summary>
    ''' Returns the live dictionary, so edits through it change the stored settings directly.
    ''' </summary>
    Public ReadOnly Property Settings() As Dictionary(Of String, String)
      Get
        Return m_Settings
      End Get
    End Property

    ''' <summary>
    ''' Reading a missing key gives String.Empty. Assigning a value adds the key or replaces its
    ''' value.
    ''' </summary>
    Public Default Property Setting(ByVal key As String) As String
      Get
        Return GetSettingValue(key)
      End Get
      Set(ByVal value As String)
        SetSettingValue(key, value)
      End Set
    End Property

#End Region

#Region "provides methods to exchange the information in xml to the settings manager"

    Public Function LoadFromXml(ByVal xml As String) As Boolean
      ' Cleared before parsing, so a failed load leaves the manager empty.
      Me.m_Settings.Clear()
      Dim rootDoc As New XmlDocument
      ' With no resolver, the document does not fetch external DTDs or entities.
      rootDoc.XmlResolver = Nothing
      Try
				rootDoc.LoadXml(xml)
			Catch ex As Exception
        Return False
      End Try
      'Locate the necessary nodes
      Dim rootNode As XmlNode = rootDoc.SelectSingleNode("descendant::Settings")

      ' Uses the first Settings element at any depth, including the root element. Only its direct
      ' Setting children are read.
      If rootNode Is Nothing Then Return False

      Dim settingsNodes As XmlNodeList =
         rootNode.SelectNodes("child::Setting")
      Dim key As String
      Dim value As String
      For Each settingNode As XmlNode In settingsNodes
        key = XmlTools.GetAttributeValue("Key", settingNode)
        value = XmlTools.GetAttributeValue("Value", settingNode)

        ' A missing or empty Key attribute skips the entry, and a missing Value is stored as "". A
        ' duplicate key fails the load and leaves the manager empty.
        If key <> String.Empty Then
          If m_Settings.ContainsKey(key) Then
            m_Settings.Clear()
            Return False
          End If
          m_Settings.Add(key, value)
        End If
      Next

      Return True
    End Function

    ''' <summary>
    ''' Loads a setting in XML from file
    ''' </summary>
    ''' <param name="fileName">The fully qualified file name containing the setting</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function LoadXmlFromFile(ByVal fileName As String) As Boolean
      Dim content As String
      Try
        ' A read failure returns False before LoadFromXml runs, so the current settings are kept.
        content = My.Computer.FileSystem.ReadAllText(fileName)
      Catch ex As Exception
        Return False
      End Try

      Return LoadFromXml(content)
    End Function

    Public Function WriteXmlToFile(ByVal fileName As String) As Boolean
      Return WriteXmlToFile(fileName, False)
    End Function

    ''' <summary>
    ''' Writes the configuration to the XML file named fileName
    ''' </summary>
    ''' <param name="fileName">The path to the file where XML data will be written</param>
    ''' <param name="overwrite">A value indicating if the file can be overwritten 
    ''' (True) or if a copy of the existing file will be made (default: False)</param>
    ''' <returns>True if the operation is successful or False if the request fails</returns>
    ''' <remarks></remarks>
    Public Function WriteXmlToFile(ByVal fileName As String,
                                   ByVal overwrite As Boolean) As Boolean
      Dim xml As String = GetXml()

      ' An empty result returns False without touching the file.
      If (xml = String.Empty) Then Return False

      Try
        If (overwrite) AndAlso (System.IO.File.Exists(fileName)) Then
          System.IO.File.Delete(fileName)
        End If

        ' With append False, existing content is replaced whether or not overwrite is set.
        ' overwrite True only deletes the file first.
        My.Computer.FileSystem.WriteAllText(fileName, xml, False)

        Return True
      Catch ex As Exception
        Return False
      End Try

    End Function

    ''' <summary>
    ''' Writes one Setting element per key, in dictionary order. This is the format LoadFromXml
    ''' reads back.
    ''' </summary>
    Public Sub WriteXml(ByVal writer As XmlWriter)

      writer.WriteStartElement("Settings")

      For Each key As String In m_Settings.Keys
        writer.WriteStartElement("Setting")
        writer.WriteAttributeString("Key", key)
        writer.WriteAttributeString("Value", m_Settings(key))
        writer.WriteEndElement()
      Next

      writer.WriteEndElement()

    End Sub

    Public Function GetXml() As String
      Dim fail As Boolean
      Dim xml As String = String.Empty
      'Avoids stream disposing, use string builder object in the writer
      Dim sb As New StringBuilder()
      Dim xmlSettings As New XmlWriterSettings()
      xmlSettings.OmitXmlDeclaration = False
      xmlSettings.Indent = True
      Dim writer As XmlWriter
      Try
        'write the xml document in the stream
        writer = System.Xml.XmlWriter.Create(sb, xmlSettings)
      Catch ex As Exception
        Return False
      End Try

      Me.WriteXml(writer)

      'create the string that will contain text representation of XML.

      Try
        ' Flush before reading the builder, because the writer buffers its output.
        writer.Flush()
        xml = sb.ToString
        fail = False
      Catch ex As Exception
        fail = True
      Finally
        ' Closed in every case, including after a failed flush.
        writer.Close()
      End Try
      If Not fail Then
        Return xml
      End If

      Return String.Empty

    End Function

#End Region

#Region "Handles the setting values"

    ''' <summary>
    ''' A missing key and an empty value both give String.Empty.
    ''' </summary>
    Public Function GetSettingValue(ByVal key As String) As String

      If (m_Settings.ContainsKey(key)) Then Return m_Settings.Item(key)
      Return String.Empty

    End Function

    Public Function GetSettingValue(ByVal key As String, _
                                    ByVal defaultValue As Object) As String

      If (m_Settings.ContainsKey(key)) Then Return m_Settings.Item(key)
      ' defaultValue is converted to String, and a Nothing default returns Nothing.
      Return CType(defaultValue, String)

    End Function

    Public Function GetSettingValue(ByVal key As String,
                                    ByVal defaultValue As Object,
                                    ByVal type As TypeCode) As Object

      If (m_Settings.ContainsKey(key)) Then
        Dim stringValue As String = m_Settings.Item(key)

        Try
          ' Example: "12" with TypeCode.Int32 gives 12. Only InvalidCastException falls back to
          ' defaultValue. FormatException or OverflowException, as for "abc" to Int32, reaches the
          ' caller.
          Return System.Convert.ChangeType(stringValue, type)
        Catch ex As InvalidCastException
          Return defaultValue
        End Try
      End If
      Return defaultValue
    End Function

    Public Sub SetSettingValue(ByVal key As String, _
                               ByVal value As String)
      ' Adds the key or replaces its value. A Nothing key throws ArgumentNullException.
      If m_Settings.ContainsKey(key) = False Then
        m_Settings.Add(key, value)
      Else : m_Settings.Item(key) = value
      End If

    End Sub
#End Region

  End Class

End Namespace
