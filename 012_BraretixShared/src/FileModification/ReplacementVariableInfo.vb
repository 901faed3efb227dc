' Holds one named variable that is substituted into strings wherever ${Name} appears. In regex or
' XPath mode, ReadValue fills the value from a file's content; in any other mode the value is
' whatever was set directly. ReadValue must run before ExpandString for the file's value to be
' used; until then ExpandString inserts the current Value. A variable named version also fills
' ${Major}, ${Minor}, ${Build} and ${Revision} from its value.
Imports Braretix.Shared.FileModification
Imports System.ComponentModel
Imports System.Xml

Namespace FileModification

	<Description("A variable that can be used in file modification; values can be expressed using other variables")>
	Public Class ReplacementVariableInfo


		Dim m_Name As String = String.Empty

		<Description("The name of the variable.")>
		<DefaultValue("")>
		<Category("Braretix")>
		Public Property Name() As String
			Get
				Return m_Name
			End Get
			Set(ByVal value As String)
				m_Name = value
			End Set
		End Property

		Dim m_Value As String = String.Empty

		''' <summary>
		''' The variable value, set from query and should not be modified directly
		''' </summary>
		<Description("The value of the variable. Specify a value in this property only when the query is in fixed mode.")>
		<DefaultValue("")>
		<Category("Braretix")>
		Public Property Value() As String
			Get
				Return m_Value
			End Get
			Set(ByVal value As String)
				m_Value = value
			End Set
		End Property

		Dim m_Query As String = String.Empty

		''' <summary>
		''' The query to use to get the value
		''' </summary>
		<Description("The query to use to locate the value. If it's a regex query, a Value group must exist to identify where is the value.")>
		<DefaultValue("")>
		<Category("Braretix")>
		Public Property Query() As String
			Get
				Return m_Query
			End Get
			Set(ByVal value As String)
				m_Query = value
			End Set
		End Property

		''' <summary>
		''' XPath is the default both here and in the one-name constructor, which also leaves the
		''' query empty.
		''' </summary>
		Dim m_Mode As QueryMode = QueryMode.XPath
		<Description("The type of query to use.")>
		<DefaultValue(GetType(QueryMode), "XPath")>
		<Category("Braretix")>
		Public Property Mode() As QueryMode
			Get
				Return m_Mode
			End Get
			Set(ByVal value As QueryMode)
				m_Mode = value
			End Set
		End Property

		Public Sub New()

		End Sub

		Public Sub New(ByVal name As String)
			Me.New(name, String.Empty, QueryMode.XPath)
		End Sub

		Public Sub New(ByVal name As String, query As String, queryMode As QueryMode)
			m_Name = name
			m_Query = query
			m_Mode = queryMode
		End Sub

		''' <summary>
		''' Read the value from the specified file
		''' </summary>
		Public Sub ReadValue(file As FileInfo)

			If (file Is Nothing) Then
				Throw New ArgumentNullException("file")
			End If


			' In regex mode the value is the text of the group named Value in the query's match,
			' so the query must define that group.
			If (Me.Mode = QueryMode.RegularExpression) Then

				m_Value = file.GetRegexGroupValue(Query, "Value")

			ElseIf (Me.Mode = QueryMode.XPath) Then

				' The document is loaded first because the query runs against file.XmlDocument.
				file.LoadXmlDocument()

				Dim node As XmlNode = file.XmlDocument.SelectSingleNode(Query)
				' When the query matches nothing, m_Value keeps its previous value rather than
				' being cleared.
				If Not node Is Nothing Then

					' For a node other than text or an attribute the value is its first text child; a
					' node without one, such as an empty element, throws.
					If Not (TypeOf node Is XmlText) AndAlso Not (TypeOf node Is XmlAttribute) Then
						node = node.SelectSingleNode("text()")
					End If

					If node Is Nothing Then
						Throw New InvalidOperationException(String.Format("The XPath query '{0}' on file '{1}' doesn't return a valid node.", Me.Query, file.Filename))
					End If

					m_Value = node.Value

				End If

			End If

		End Sub

		''' <summary>
		''' Replace the variable value inside the str
		''' </summary>
		Public Function ExpandString(ByVal str As String) As String
			' String.Replace is ordinal and case-sensitive, so ${name} does not match a variable
			' named Name.
			str = str.Replace("${" & Me.Name & "}", Value)

			' The name check ignores case, so a variable named Version or VERSION also fills the
			' component placeholders.
			If Me.Name.ToLower() = "version" Then
				Dim vb As Version = Nothing
				Try
					' A value that is not two to four numeric parts, such as "5", makes this
					' constructor throw; the exception is swallowed, so none of the component
					' placeholders is replaced.
					vb = New Version(Value)
					str = str.Replace("${Major}", vb.Major)
					If vb.Minor <> -1 Then
						str = str.Replace("${Minor}", vb.Minor)
					Else
						str = str.Replace("${Minor}", String.Empty)
					End If

					' Components missing from the value are -1 and become empty text: a value of
					' "2.5" gives Major 2, Minor 5, and empty Build and Revision.
					If vb.Build <> -1 Then
						str = str.Replace("${Build}", vb.Build)
					Else
						str = str.Replace("${Build}", String.Empty)
					End If
					If vb.Revision <> -1 Then
						str = str.Replace("${Revision}", vb.Revision)
					Else
						str = str.Replace("${Revision}", String.Empty)
					End If

				Catch ex As Exception

				End Try
			End If

			Return str
		End Function

	End Class

End Namespace
