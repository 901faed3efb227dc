Imports Braretix.Shared.FileModification

Imports System.ComponentModel
Imports System.Configuration
Imports System.Text.RegularExpressions
Imports System.IO

Namespace FileModification


	''' <summary>
	''' File modification list
	''' </summary>
	<Description("Definition for file modification")>
	Public Class FileModificationDefinition

		''' <summary>
		''' The file search filter
		''' </summary>
		Dim m_FilenameSearchPattern As String = String.Empty

		''' <summary>
		''' The file search filter
		''' </summary>
		<Description("The regex pattern used to identify the files to rename.")>
		<Category("Braretix")>
		<DefaultValue("")>
		Public Property FilenameSearchPattern() As String
			Get
				Return m_FilenameSearchPattern
			End Get
			Set(ByVal value As String)
				m_FilenameSearchPattern = value
			End Set
		End Property

		''' <summary>
		''' The file rename replace pattern
		''' </summary>
		Dim m_FilenameReplacePattern As String = String.Empty

		''' <summary>
		''' The file rename replace pattern
		''' </summary>
		<DefaultValue("")>
		<Description("The regular expression replace pattern used to rename the file. Setting to an empty string will not rename the file.")>
		<Category("Braretix")>
		Public Property FilenameReplacePattern() As String
			Get
				Return m_FilenameReplacePattern
			End Get
			Set(ByVal value As String)
				m_FilenameReplacePattern = value
			End Set
		End Property


		''' <summary>
		''' The modifications to perform on the files.
		''' </summary>
		Dim m_Modifications As New List(Of FileModification)

		''' <summary>
		''' The modifications to perform on the files.
		''' </summary>
		<Description("The list of modifications to perform on the files.")>
		<Category("Braretix")>
		Public ReadOnly Property Modifications() As List(Of FileModification)
			Get
				Return m_Modifications
			End Get
		End Property


		''' <summary>
		''' The variables to replace inside Xpath and regex modification
		''' </summary>
		Dim m_Variables As New List(Of ReplacementVariableInfo)

		''' <summary>
		''' The variables to replace inside Xpath and regex modification
		''' </summary>
		<Description("The list of variables used to replace values in XPath and regex modifications.")>
		<Category("Braretix")>
		Public ReadOnly Property Variables() As List(Of ReplacementVariableInfo)
			Get
				Return m_Variables
			End Get
		End Property

		''' <summary>
		''' Process the specified file
		''' </summary>
		''' <param name="baseFolder">The base folder where fileToOpen is located</param>
		Public Sub ProcessFiles(ByVal baseFolder As String)
			ProcessFiles(baseFolder, True)
		End Sub

		''' <summary>
		''' Process the specified file
		''' </summary>
		''' <param name="baseFolder">The base folder where fileToOpen is located</param>
		Public Sub ProcessFiles(ByVal baseFolder As String, ByVal recursive As Boolean)

			' Directory.GetFiles returns full paths, so FilenameSearchPattern is matched against
			' the whole path, folders included, not just the file name.
			Dim files = Directory.GetFiles(baseFolder, "*", If(recursive, SearchOption.AllDirectories, SearchOption.TopDirectoryOnly))

			Dim file As String
			For Each file In files

				' An empty pattern matches every path, so with the default value every file under
				' baseFolder is processed.
				If Regex.IsMatch(file, m_FilenameSearchPattern, RegexOptions.IgnoreCase) Then
					ProcessSingleFile(New FileInfo(file))
				End If
			Next
		End Sub

		''' <summary>
		''' Process a single file
		''' </summary>
		Private Sub ProcessSingleFile(file As FileInfo)

			' Steps run in a fixed order: regex variables and modifications, then XPath variables
			' and modifications, then the rename.
			Dim needXmlSave As Boolean

			'/* Please don't merge the two statements here. _
			'	We need to read every group of variable before _
			'	we can process them. Else, the variable expansion _
			'	in query might not work
			Dim needRegexSave As Boolean = ProcessRegexModificationsAndVariables(file)
			'*/ Please don't


			For Each modif As FileModification In Modifications
				' The XPath pass, and its single save, only runs when at least one modification
				' uses XPath or Fixed mode, or a variable uses XPath mode.
				If modif.Mode = QueryMode.XPath OrElse modif.Mode = QueryMode.Fixed Then
					needXmlSave = True
					Exit For
				End If
			Next

			For Each variable As ReplacementVariableInfo In Variables
				If variable.Mode = QueryMode.XPath Then
					needXmlSave = True
					Exit For
				End If
			Next

			If needXmlSave Then
				' The XPath pass loads the regex-edited text, so its save keeps those edits too.
				ProcessXPathModificationsAndVariables(file)
			ElseIf needRegexSave Then
				file.SaveFile()
			End If

			If Not String.IsNullOrEmpty(FilenameReplacePattern) Then

				' Variables hold values read from this file by now, so the new name can carry file
				' content. Example: with variable version = "1.2", "app_${version}.cfg" becomes
				' "app_1.2.cfg".
				Dim filenameReplace As String = ExpandString(m_FilenameReplacePattern)

				' The replace runs on the full path; only the last segment is kept because
				' RenameFile takes a bare name and renames in place.
				Dim newFilename As String = Regex.Replace(file.Filename, FilenameSearchPattern, filenameReplace, RegexOptions.IgnoreCase)
				newFilename = Path.GetFileName(newFilename)
				' Renaming comes last because every earlier step reaches the file through its
				' current name.
				My.Computer.FileSystem.RenameFile(file.Filename, newFilename)
			End If

		End Sub


		''' <summary>
		''' Process the regex modifications to perform on the file and
		''' caches the regex variables. Returns True when a modification ran, so the file needs saving.
		''' </summary>
		Private Function ProcessRegexModificationsAndVariables(file As FileInfo) As Boolean

			' Cache the variable value
			For Each variable As ReplacementVariableInfo In Variables
				If variable.Mode = QueryMode.RegularExpression Then
					' Regex variables are read before any regex modification runs on this file.
					variable.ReadValue(file)
				End If
			Next

			Dim needXmlSave As Boolean

			For Each modif As FileModification In Modifications
				If modif.Mode = QueryMode.RegularExpression Then
					' Regex modifications use their patterns as configured; variables are expanded
					' only for XPath modifications.
					modif.ProcessFile(file)
					needXmlSave = True
				End If
			Next

			Return needXmlSave

		End Function


		''' <summary>
		''' Process the xpath modifications to perform on the file and
		''' caches the xpath variables
		''' </summary>
		Private Sub ProcessXPathModificationsAndVariables(file As FileInfo)

			'Af first, resolve the modification
			file.LoadXmlDocument()

			' Cache the variable value
			For Each variable As ReplacementVariableInfo In Variables
				' XPath variables are read only after the regex pass has finished.
				If variable.Mode = QueryMode.XPath Then
					variable.ReadValue(file)
				End If
			Next

			For Each modif As FileModification In m_Modifications

				If modif.Mode = QueryMode.XPath OrElse modif.Mode = QueryMode.Fixed Then

					' Important here to not change the copy in the config file
					modif = modif.Clone()

					'We need to expand variable here at XPath modification time.
					'We can't expand them at regex modification because the regex
					'could refers to group that haven't been rendered during the process
					modif.SearchRegexPattern = ExpandString(modif.SearchRegexPattern)
					modif.ReplaceRegexPattern = ExpandString(modif.ReplaceRegexPattern)

					modif.ProcessFile(file)
				End If

			Next

			' Saved once, after all XPath modifications have been applied.
			file.SaveFile()


		End Sub

		''' <summary>
		''' Expand a string using the variables
		''' </summary>
		Private Function ExpandString(ByVal str As String) As String

			' Expansion follows list order, so a value may refer to variables listed after it.
			' Example: A = "${B}" and B = "x" turn "${A}" into "x", but with B listed first the
			' result is "${B}".
			For Each variable As ReplacementVariableInfo In Variables
				str = variable.ExpandString(str)
			Next

			Return str
		End Function

	End Class

End Namespace
