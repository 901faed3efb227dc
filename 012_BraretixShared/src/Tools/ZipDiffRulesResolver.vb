' Finds the rules whose path matches a given path string and caches the collection per string, so
' matching runs once per distinct path.
Namespace Tools
Public Class ZipDiffRulesResolver
   Private m_ResolvedPath As New Dictionary(Of String, ZipDiffRuleCollection)

   Private _Rules As New List(Of ZipDiffRule)
   Public ReadOnly Property Rules As List(Of ZipDiffRule)
      Get
         Return _Rules
      End Get
   End Property

#Region "Constructors"
   Public Sub New()
   End Sub
   Public Sub New(rules As IEnumerable(Of ZipDiffRule))
      Me.Rules.AddRange(rules)
   End Sub
#End Region

#Region "Paths resolution"
   Public Function Resolve(path As String) As ZipDiffRuleCollection
      Dim result As ZipDiffRuleCollection = Nothing
      If m_ResolvedPath.TryGetValue(path, result) Then Return result
      result = New ZipDiffRuleCollection()

      'Resolve
      For Each rule In Me.Rules
         If rule.Path.Matches(path) Then result.AddRule(rule)
      Next
      ' Cached collections are never rebuilt, so rules added to Rules after a path has been
      ' resolved do not appear for that path.
      m_ResolvedPath.Add(path, result)

      Return result
   End Function
#End Region
End Class
End Namespace
