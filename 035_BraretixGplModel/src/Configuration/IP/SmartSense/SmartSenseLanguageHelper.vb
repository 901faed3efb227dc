' Loads every SmartSense language XML file found under the language directory into one shared
' list. The loading happens in the shared constructor, before any shared member is first used.
' Lookups search that list by key or by display name, and the first match wins. The caller's
' supported filters decide which elements and texts survive. The filtered XML is either returned
' as text or flattened into a dictionary that maps element id to its strings.
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense.SmartSenseLanguageFileInfo
Imports System.Xml
Imports Braretix.Shared.Xml
Imports Braretix.Shared.Runtime
Imports System.IO
Imports System.Collections.ObjectModel
Imports Braretix.Shared.Presentation.Grid

Namespace Configuration.IP.SmartSense
    Public Class SmartSenseLanguageHelper

        ''' <summary>
        ''' Separator placed between a Text's member attribute and its value in the strings built by
        ''' GetFormattedLanguageFileStrings.
        ''' </summary>
        Public Const InvalidCharacter = "¤"
        Private Const SmartSenseLanguageFilesDirectory As String = "SmartSense"

        Private Shared _LanguageFiles As New List(Of SmartSenseLanguageFileInfo)
        ''' <summary>
        ''' Wraps _LanguageFiles without copying it, so entries added to that list later also appear
        ''' through this collection.
        ''' </summary>
        Private Shared _ReadonlyLanguageFiles As New ReadOnlyCollection(Of SmartSenseLanguageFileInfo)(_LanguageFiles)

        Public Shared ReadOnly Property LanguageFiles() As ReadOnlyCollection(Of SmartSenseLanguageFileInfo)
            Get
                Return _ReadonlyLanguageFiles
            End Get
        End Property

        Public Shared ReadOnly Property AllLanguageFiles As ReadOnlyCollection(Of SmartSenseLanguageFileInfo)
            Get
                ' Copies the list at call time. The lookup loops below iterate this copy, not the
                ' live list.
                Dim allFiles As New List(Of SmartSenseLanguageFileInfo)(_LanguageFiles)
                Return New ReadOnlyCollection(Of SmartSenseLanguageFileInfo)(allFiles)
            End Get
        End Property

#Region " Constructors "

        ''' <summary>
        ''' Whatever GeneralSettings.LanguageFilesDirectory holds at first use of this class decides
        ''' which files load.
        ''' </summary>
        Shared Sub New()
            LoadLanguageFiles()
        End Sub

#End Region

#Region " Methods "

        ''' <summary>
        ''' Appends to _LanguageFiles without clearing it first.
        ''' </summary>
        Public Shared Sub LoadLanguageFiles()

            Dim directoryPath = Path.Combine(GeneralSettings.LanguageFilesDirectory, SmartSenseLanguageFilesDirectory)

            ' A missing directory leaves the list empty and logs nothing.
            If Directory.Exists(directoryPath) Then

                ' Searches subfolders too, and takes only files ending in .xml.
                For Each file As String In Directory.GetFiles(directoryPath, "*.xml", SearchOption.AllDirectories)
                    Try
                        ' Keeps whitespace so that the stored OuterXml, and therefore its CRC,
                        ' follows the file's own formatting.
                        Dim mDoc As New XmlDocument With {.PreserveWhitespace = True}
                        mDoc.Load(file)

                        ' Only the first Text of the first Element is checked. That Text must
                        ' carry a value attribute, or the whole file is skipped.
                        Dim textNode = mDoc.SelectSingleNode("/Language/Element/Text")
                        If textNode Is Nothing Then
                            ErrorManager.LogMessageBackgroundOnly("Text node not found in language file.", "BLE Room Device language file", MessageSeverity.Warning)
                            Continue For
                        End If

                        Dim valueAttribute = XmlTools.GetAttributeValue("value", textNode)
                        If valueAttribute Is Nothing Then
                            ErrorManager.LogMessageBackgroundOnly("Value attribute not found in language file.", "BLE Room Device language file", MessageSeverity.Warning)
                            Continue For
                        End If

                        ' Cannot be Nothing here, because the Text node found above lies under
                        ' /Language.
                        Dim langElement = mDoc.SelectSingleNode("/Language")

                        Dim key = XmlTools.GetAttributeValue("key", langElement)
                        Dim name = XmlTools.GetAttributeValue("name", langElement)
                        Dim displayName = XmlTools.GetAttributeValue("displayName", langElement)

                        ' Empty attribute values are rejected as well as missing ones.
                        If String.IsNullOrEmpty(key) OrElse String.IsNullOrEmpty(name) OrElse String.IsNullOrEmpty(displayName) Then
                            ErrorManager.LogMessageBackgroundOnly("Language node attributes not found or invalid.", "BLE Room Device language file", MessageSeverity.Warning)
                            Continue For
                        End If

                        ' Stores the serialized document, not the raw file bytes.
                        _LanguageFiles.Add(New SmartSenseLanguageFileInfo(key, name, displayName, mDoc.OuterXml))
                    Catch ex As Exception
                        ErrorManager.LogErrorBackgroundOnly(ex, "Invalid BLE Room Device language file. The error was: ")
                    End Try
                Next

            End If

        End Sub

        ''' <summary>
        ''' Matches on key, ignoring case. Returns Nothing when no file has that key.
        ''' </summary>
        Public Shared Function GetLanguageFileStrings(languageKey As String, supportedFilters() As String) As Dictionary(Of Integer, List(Of String))

            For Each langFile In AllLanguageFiles
                If String.Equals(langFile.Key, languageKey, StringComparison.InvariantCultureIgnoreCase) Then
                    Return GetFormattedLanguageFileStrings(langFile.Content, supportedFilters)
                End If
            Next

            Return Nothing

        End Function

        ''' <summary>
        ''' Returns String.Empty rather than Nothing when the key is unknown.
        ''' </summary>
        Public Shared Function GetLanguageFileDisplayName(languageKey As String) As String

            For Each langFile In AllLanguageFiles
                If String.Equals(langFile.Key, languageKey, StringComparison.InvariantCultureIgnoreCase) Then
                    Return langFile.DisplayName
                End If
            Next

            Return String.Empty

        End Function

        ''' <summary>
        ''' Matches on display name rather than key. Returns Nothing when nothing matches.
        ''' </summary>
        Public Shared Function GetSmartSenseLanguageFileInfo(languageDisplayName As String) As SmartSenseLanguageFileInfo

            For Each langFile In AllLanguageFiles
                If String.Equals(langFile.DisplayName, languageDisplayName, StringComparison.InvariantCultureIgnoreCase) Then

                    Return langFile

                End If
            Next

            Return Nothing

        End Function

        ''' <summary>
        ''' Returns String.Empty when no display name matches. Otherwise returns the filtered XML
        ''' text.
        ''' </summary>
        Public Shared Function GetSmartSenseLanguageXmlContent(languageDisplayName As String, supportedFilters() As String) As String

            For Each langFile In AllLanguageFiles
                If String.Equals(langFile.DisplayName, languageDisplayName, StringComparison.InvariantCultureIgnoreCase) Then

                    Return GetFilteredLanguageXml(langFile.Content, supportedFilters)

                End If
            Next

            Return String.Empty

        End Function

        Private Shared Function GetFilteredLanguageXml(xml As String, supportedFilters() As String) As String

            ' Without supported filters nothing is removed, and the original text is returned
            ' unchanged.
            If supportedFilters Is Nothing OrElse supportedFilters.Length = 0 Then
                Return xml
            End If

            Dim doc As New XmlDocument With {.PreserveWhitespace = True}
            doc.LoadXml(xml)

            ' Elements are pruned first, which also drops any Text inside them. The matches are
            ' copied into a list before removal, so removing nodes does not disturb the iteration.
            Dim nodes = doc.SelectNodes($"descendant::Element[@filter]")
            If nodes IsNot Nothing Then
                For Each node As XmlElement In nodes.Cast(Of XmlElement)().ToList()
                    If Not IsNodeSupported(node, supportedFilters) Then
                        node.ParentNode.RemoveChild(node)
                    End If
                Next
            End If

            ' This query runs after the element pass, so it only visits Text nodes in elements
            ' that were kept.
            nodes = doc.SelectNodes($"descendant::Text[@filter]")
            If nodes IsNot Nothing Then
                For Each node As XmlElement In nodes.Cast(Of XmlElement)().ToList()
                    If Not IsNodeSupported(node, supportedFilters) Then
                        node.ParentNode.RemoveChild(node)
                    End If
                Next
            End If

            Return doc.OuterXml

        End Function

        Private Shared Function GetFormattedLanguageFileStrings(fileContent As String, supportedFilters As String()) As Dictionary(Of Integer, List(Of String))

            Dim result As New Dictionary(Of Integer, List(Of String))
            ' This document does not preserve whitespace. A Text holding only indentation
            ' therefore has no child nodes and adds no entry at the HasChildNodes check.
            Dim doc As New XmlDocument
            doc.LoadXml(GetFilteredLanguageXml(fileContent, supportedFilters))

            For Each node As XmlNode In doc.SelectNodes("/Language/Element")
                ' Element ids become dictionary keys. A duplicate id makes Dictionary.Add throw,
                ' which aborts the whole call.
                Dim index As Integer = XmlTools.GetAttributeValue("id", node, String.Empty)
                result.Add(index, New List(Of String))

                For Each text As XmlNode In node.SelectNodes("Text")
                    Dim member = XmlTools.GetAttributeValue("member", text)
                    Dim value = XmlTools.GetAttributeValue("value", text)

                    ' A value with a member becomes member, InvalidCharacter, value joined
                    ' together; for example member Title and value Hello give Title¤Hello. A value
                    ' without a member is added as is.
                    If value IsNot Nothing Then
                        If member IsNot Nothing Then
                            result(index).Add($"{member}{InvalidCharacter}{value}")
                        Else
                            result(index).Add(value)
                        End If
                    End If

                    ' Child Line values are joined with Environment.NewLine into one extra entry,
                    ' so a Text with both a value and Lines yields two strings. For example, Lines
                    ' A, B and C give A, newline, B, newline, C. If the last Line has no value, a
                    ' trailing newline remains.
                    If text.HasChildNodes Then
                        Dim str As String = String.Empty
                        Dim lines As XmlNodeList = text.SelectNodes("Line")
                        For i As Integer = 0 To lines.Count - 1
                            Dim curValue As String = XmlTools.GetAttributeValue("value", lines(i))
                            If curValue IsNot Nothing Then
                                str &= curValue

                                If i < lines.Count - 1 Then
                                    str &= Environment.NewLine
                                End If
                            End If
                        Next
                        result(index).Add(str)
                    End If
                Next
            Next

            Return result

        End Function

        Private Shared Function IsNodeSupported(node As XmlNode, supportedFilters() As String) As Boolean

            ' The filter text is lowercased and split on semicolons, dropping empty parts; for
            ' example Basic;;PRO becomes basic and pro. A missing attribute gives an empty array.
            Dim filters() As String = XmlTools.GetAttributeValue("filter", node, String.Empty).ToLower().Split({";"c}, StringSplitOptions.RemoveEmptyEntries)

            Return IsLanguageElementSupported(filters, supportedFilters)

        End Function

        Public Shared Function IsLanguageElementSupported(languageElementFilters As String(), supportedFilters As String()) As Boolean

            ' If either side has no filters, the node counts as supported, so an unfiltered node
            ' is always kept.
            If languageElementFilters Is Nothing OrElse languageElementFilters.Length = 0 OrElse supportedFilters Is Nothing OrElse supportedFilters.Length = 0 Then Return True

            ' A single case-insensitive match between any supported filter and any node filter is
            ' enough.
            For Each supportedFilter In supportedFilters
                For Each filter As String In languageElementFilters
                    If String.Equals(supportedFilter, filter, StringComparison.InvariantCultureIgnoreCase) Then Return True
                Next
            Next

            Return False

        End Function

#End Region

    End Class
End Namespace
