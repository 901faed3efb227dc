' Loads LCD screen language XML files when the type is first used and serves their content by
' language key or display name. Each valid file's full XML text goes into either a default list or
' an other list, and read-only views share those lists. Lookups go through AllLanguageFiles, where
' defaults come first. They return either XML with unsupported Element and Text nodes removed or,
' per element id, a list of display strings built from that filtered XML. Filtering matches
' semicolon-separated filter attributes case-insensitively against the caller's supported filters.
Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Xml
Imports Braretix.Shared.Xml
Imports Braretix.Shared.Runtime

Namespace Configuration.Common
    Public Class LcdScreenLanguageHelper

#Region " Constants "
        ''' <summary>
        ''' Placed between a Text node's member and value attributes in the strings built by
        ''' GetFormattedLanguageFileStrings.
        ''' </summary>
        Public Const InvalidCharacter As String = ChrW(164)

        Private Const LcdScreenLanguageFilesDirectory As String = "LcdScreen"
#End Region

#Region " Fields "
        Private Shared _DefaultLanguageFiles As New List(Of LcdScreenLanguageFileInfo)
        ''' <summary>
        ''' These are views over the lists themselves, so files added by LoadLanguageFiles show up
        ''' in them; each view must stay declared after its list because shared initializers run in
        ''' order.
        ''' </summary>
        Private Shared _ReadonlyDefaultLanguageFiles As New ReadOnlyCollection(Of LcdScreenLanguageFileInfo)(_DefaultLanguageFiles)
        Private Shared _LanguageFiles As New List(Of LcdScreenLanguageFileInfo)
        Private Shared _ReadonlyLanguageFiles As New ReadOnlyCollection(Of LcdScreenLanguageFileInfo)(_LanguageFiles)
#End Region

#Region " Properties "
        Public Shared ReadOnly Property LanguageFiles() As ReadOnlyCollection(Of LcdScreenLanguageFileInfo)
            Get
                Return _ReadonlyLanguageFiles
            End Get
        End Property

        Public Shared ReadOnly Property DefaultLanguageFiles() As ReadOnlyCollection(Of LcdScreenLanguageFileInfo)
            Get
                Return _ReadonlyDefaultLanguageFiles
            End Get
        End Property

        ''' <summary>
        ''' Builds a fresh combined list on every access, defaults first. A default file therefore
        ''' shadows any other file with the same key or display name in the lookups below, and later
        ''' additions do not reach a collection returned earlier.
        ''' </summary>
        Public Shared ReadOnly Property AllLanguageFiles() As ReadOnlyCollection(Of LcdScreenLanguageFileInfo)
            Get
                Dim allFiles As New List(Of LcdScreenLanguageFileInfo)
                allFiles.AddRange(_DefaultLanguageFiles)
                allFiles.AddRange(_LanguageFiles)
                Return New ReadOnlyCollection(Of LcdScreenLanguageFileInfo)(allFiles)
            End Get

        End Property
#End Region

#Region " Constructor "
        Shared Sub New()
            LoadLanguageFiles()
        End Sub

        Public Sub New()
        End Sub
#End Region

#Region " Methods "
        ''' <summary>
        ''' Appends to both lists without clearing them, so each call adds every valid file found on
        ''' that call. A missing directory leaves the lists unchanged, and *.xml files are searched
        ''' in all subfolders.
        ''' </summary>
        Public Shared Sub LoadLanguageFiles()
            Dim languageFilesDirectory As String = Path.Combine(GeneralSettings.LanguageFilesDirectory, LcdScreenLanguageFilesDirectory)
            If (Directory.Exists(languageFilesDirectory)) Then
                For Each file In Directory.GetFiles(languageFilesDirectory, "*.xml", SearchOption.AllDirectories)
                    Try
                        Dim document As XmlDocument = New XmlDocument()
                        document.Load(file)
                        ' Only the first Language/Element/Text node is checked for a value
                        ' attribute. A file lacking it is logged as a warning and skipped, as are
                        ' files whose root lacks a non-empty key, name or displayName.
                        Dim textNode As XmlNode = document.SelectSingleNode("/Language/Element/Text")
                        If (textNode Is Nothing) Then
                            ErrorManager.LogMessageBackgroundOnly("Text node not found in language file.", "LcdScreen language file", MessageSeverity.Warning)
                            Continue For
                        End If
                        Dim valueAttributeValue As String = XmlTools.GetAttributeValue("value", textNode, Nothing)
                        If (valueAttributeValue Is Nothing) Then
                            ErrorManager.LogMessageBackgroundOnly("Value attrbute not found in language file.", "LcdScreen language file", MessageSeverity.Warning)
                            Continue For
                        End If
                        Dim root As XmlNode = document.SelectSingleNode("/Language")
                        Dim key As String = XmlTools.GetAttributeValue("key", root, Nothing)
                        Dim name As String = XmlTools.GetAttributeValue("name", root, Nothing)
                        Dim displayName As String = XmlTools.GetAttributeValue("displayName", root, Nothing)
                        If (String.IsNullOrEmpty(key) OrElse
                            String.IsNullOrEmpty(name) OrElse
                            String.IsNullOrEmpty(displayName)) Then
                            ErrorManager.LogMessageBackgroundOnly("Language node attributes not found or invalid.", "LcdScreen language file", MessageSeverity.Warning)
                            Continue For
                        End If
                        ' Tests the full lowercased path, including folder names and the
                        ' configured base directory, so any path containing default sends the file
                        ' to the default list.
                        If (file.ToLower.Contains("default")) Then
                            _DefaultLanguageFiles.Add(New LcdScreenLanguageFileInfo(key, name, displayName, document.OuterXml))
                        Else
                            _LanguageFiles.Add(New LcdScreenLanguageFileInfo(key, name, displayName, document.OuterXml))
                        End If
                    Catch ex As Exception
                        ' A load or parse failure is logged and only that file is skipped, so one
                        ' bad file does not stop the scan.
                        ErrorManager.LogErrorBackgroundOnly(ex, "Invalid LcdScreen language file. The error was: ")
                    End Try
                Next
            End If
        End Sub

        ''' <summary>
        ''' Matches the key case-insensitively and builds strings from the first matching file;
        ''' returns Nothing, not an empty dictionary, when no file has that key.
        ''' </summary>
        Public Shared Function GetLanguageFileStrings(ByVal languageKey As String, ByVal supportedFilters() As String) As Dictionary(Of Integer, List(Of String))
            For Each languageFile As LcdScreenLanguageFileInfo In AllLanguageFiles
                If (String.Equals(languageFile.Key, languageKey, StringComparison.InvariantCultureIgnoreCase)) Then
                    Return GetFormattedLanguageFileStrings(languageFile.Content, supportedFilters)
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Returns String.Empty rather than Nothing when the key is unknown.
        ''' </summary>
        Public Shared Function GetLanguageFileDisplayName(ByVal languageKey As String) As String
            For Each languageFile As LcdScreenLanguageFileInfo In AllLanguageFiles
                If (String.Equals(languageFile.Key, languageKey, StringComparison.InvariantCultureIgnoreCase)) Then
                    Return languageFile.DisplayName
                End If
            Next
            Return String.Empty
        End Function

        Public Shared Function GetLcdScreenLanguageFileInfo(ByVal languageDisplayName As String) As LcdScreenLanguageFileInfo
            For Each languageFile As LcdScreenLanguageFileInfo In AllLanguageFiles
                If (String.Equals(languageFile.DisplayName, languageDisplayName, StringComparison.InvariantCultureIgnoreCase)) Then
                    Return languageFile
                End If
            Next
            Return Nothing
        End Function

        Public Shared Function GetLcdScreenLanguageXmlContent(ByVal languageDisplayName As String, ByVal supportedFilters() As String) As String
            Return GetLcdScreenLanguageXmlContent(languageDisplayName, supportedFilters, False)
        End Function

        ''' <summary>
        ''' Looks files up by display name rather than key; an unknown name yields String.Empty.
        ''' </summary>
        Public Shared Function GetLcdScreenLanguageXmlContent(ByVal languageDisplayName As String, ByVal supportedFilters() As String, ByVal useWriteIndentedXml As Boolean) As String
            For Each languageFile As LcdScreenLanguageFileInfo In AllLanguageFiles
                If (String.Equals(languageFile.DisplayName, languageDisplayName, StringComparison.InvariantCultureIgnoreCase)) Then
                    Return GetFilteredLanguageXml(languageFile.Content, supportedFilters, useWriteIndentedXml)
                End If
            Next
            Return String.Empty
        End Function

        Private Shared Function GetFilteredLanguageXml(ByVal xml As String, ByVal supportedFilters() As String, ByVal useWriteIndentedXml As Boolean) As String
            ' With no filters, the stored text is returned as is, without parsing or reindenting,
            ' so useWriteIndentedXml has no effect in that case.
            If (supportedFilters Is Nothing OrElse
                supportedFilters.Length = 0) Then
                Return xml
            End If

            Dim document As XmlDocument = New XmlDocument()
            document.LoadXml(xml)

            Dim nodes As XmlNodeList = document.SelectNodes(String.Format("descendant::Element[@filter]"))
            If (nodes IsNot Nothing) Then
                ' Matches are copied to a list first so that removing nodes does not disturb the
                ' enumeration. Element nodes are removed before Text nodes, so Text inside a
                ' removed Element is already gone from the second query; nodes without a filter
                ' attribute are always kept.
                For Each element As XmlElement In nodes.Cast(Of XmlElement)().ToList()
                    If (Not IsNodeSupported(element, supportedFilters)) Then
                        element.ParentNode.RemoveChild(element)
                    End If
                Next
            End If

            nodes = document.SelectNodes(String.Format("descendant::Text[@filter]"))
            If (nodes IsNot Nothing) Then
                For Each element As XmlElement In nodes.Cast(Of XmlElement)().ToList()
                    If (Not IsNodeSupported(element, supportedFilters)) Then
                        element.ParentNode.RemoveChild(element)
                    End If
                Next
            End If

            If (useWriteIndentedXml) Then
                Return XmlTools.WriteIndentedXml(document)
            End If

            Return document.OuterXml
        End Function

        Private Shared Function GetFormattedLanguageFileStrings(ByVal fileContent As String, ByVal supportedFilters() As String) As Dictionary(Of Integer, List(Of String))
            Dim returnLanguageFileStrings As Dictionary(Of Integer, List(Of String)) = New Dictionary(Of Integer, List(Of String))()
            Dim document As XmlDocument = New XmlDocument()
            document.LoadXml(GetFilteredLanguageXml(fileContent, supportedFilters, False))
            For Each node As XmlNode In document.SelectNodes("/Language/Element")
                ' Each Element becomes one dictionary entry keyed by its id; Dictionary.Add throws
                ' on a repeated id.
                Dim id As Integer = XmlTools.GetAttributeValue("id", node, String.Empty)
                returnLanguageFileStrings.Add(id, New List(Of String)())
                For Each textNode As XmlNode In node.SelectNodes("Text")
                    Dim member As String = XmlTools.GetAttributeValue("member", textNode, Nothing)
                    Dim value As String = XmlTools.GetAttributeValue("value", textNode, Nothing)
                    ' A Text with a value contributes one string: member, separator and value when
                    ' member is present, otherwise the value alone. A Text without a value adds
                    ' nothing here.
                    If (value IsNot Nothing) Then
                        If (member IsNot Nothing) Then
                            returnLanguageFileStrings(id).Add($"{member}{LcdScreenLanguageHelper.InvalidCharacter}{value}")
                        Else
                            returnLanguageFileStrings(id).Add(value)
                        End If
                    End If
                    ' Any child node triggers this step, and it adds one more string even when no
                    ' Line carries a value, in which case the string is empty. Lines are joined
                    ' with Environment.NewLine only before the last one, so Lines A and B give A,
                    ' newline, B.
                    If (textNode.HasChildNodes) Then
                        Dim formattedValue As String = String.Empty
                        Dim lineNodes As XmlNodeList = textNode.SelectNodes("Line")
                        For i As Integer = 0 To lineNodes.Count - 1 Step 1
                            Dim line As String = XmlTools.GetAttributeValue("value", lineNodes(i), Nothing)
                            If (line IsNot Nothing) Then
                                formattedValue += line
                                If (i < lineNodes.Count - 1) Then
                                    formattedValue += Environment.NewLine
                                End If
                            End If
                        Next
                        returnLanguageFileStrings(id).Add(formattedValue)
                    End If
                Next
            Next
            Return returnLanguageFileStrings
        End Function

        ''' <summary>
        ''' Splits the filter attribute on semicolons and drops empty parts, so A;;b gives a and b.
        ''' A missing or empty attribute gives an empty array, which counts as supported.
        ''' </summary>
        Private Shared Function IsNodeSupported(ByVal node As XmlNode, ByVal supportedFilters() As String) As Boolean
            Return IsLanguageElementSupported(XmlTools.GetAttributeValue("filter", node, String.Empty).ToLower.Split({";"c}, StringSplitOptions.RemoveEmptyEntries), supportedFilters)
        End Function

        ''' <summary>
        ''' Returns True when either list is Nothing or empty; otherwise returns True only if some
        ''' supported filter equals some element filter, ignoring case. For example, element filters
        ''' pro and basic give True against supported BASIC and False against lite.
        ''' </summary>
        Public Shared Function IsLanguageElementSupported(ByVal languageElementFilters() As String, ByVal supportedFilters() As String) As Boolean
            If (languageElementFilters Is Nothing OrElse
                languageElementFilters.Length = 0 OrElse
                supportedFilters Is Nothing OrElse
                supportedFilters.Length = 0) Then
                Return True
            End If

            For Each supportedFilter In supportedFilters
                For Each languageElementFilter In languageElementFilters
                    If (String.Equals(supportedFilter, languageElementFilter, StringComparison.InvariantCultureIgnoreCase)) Then
                        Return True
                    End If
                Next
            Next

            Return False
        End Function
#End Region

    End Class
End Namespace
