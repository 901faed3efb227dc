' Ordered list of ZipDiffRule objects that answers queries by rule type; the resolver builds one
' per matched path. Lookups come in a strict form, which matches only the exact runtime type, and
' a loose form, which also matches subclasses and implementers. The generic overloads without a
' strict flag choose strict only for concrete types. AddRule handles single-usage rules by
' evicting an earlier rule assignable to the type reported by SingleUsageRuleAttribute before
' appending the new one.
Namespace Tools
Public Class ZipDiffRuleCollection
   Implements IEnumerable(Of ZipDiffRule)

#Region "Rule collection"
   Private m_InternalRules As New List(Of ZipDiffRule)

   Public ReadOnly Property Count As Integer
      Get
         Return m_InternalRules.Count
      End Get
   End Property

   Public Sub New()
   End Sub
   Public Sub New(rules As IEnumerable(Of ZipDiffRule))
      AddRules(rules)
   End Sub

   Public Function HasRule(rule As ZipDiffRule) As Boolean
      Return m_InternalRules.Contains(rule)
   End Function
   Public Function HasRule(ruleType As Type, strict As Boolean) As Boolean
      Return m_InternalRules.Any(Function(r) If(strict, r.GetType() Is ruleType, ruleType.IsAssignableFrom(r.GetType)))
   End Function
   Public Function HasRule(Of T)() As Boolean
      Dim ruleType = GetType(T)
      ' For example, HasRule(Of ZipDiffRule)() is loose because ZipDiffRule is abstract, so any
      ' rule matches, while HasRule(Of ZipDiffIgnoreRule)() is strict and matches only that exact
      ' class.
      Dim strict = Not ruleType.IsAbstract AndAlso Not ruleType.IsInterface
      Return HasRule(ruleType, strict)
   End Function
   Public Function HasRule(Of T)(strict As Boolean) As Boolean
      Return HasRule(GetType(T), strict)
   End Function

   Public Function GetRules(ruleType As Type, strict As Boolean) As List(Of ZipDiffRule)
      Return m_InternalRules.Where(Function(r) If(strict, r.GetType() Is ruleType, ruleType.IsAssignableFrom(r.GetType))).ToList()
   End Function
   Public Function GetRules(Of T)() As List(Of T)
      Dim ruleType = GetType(T)
      Dim strict = Not ruleType.IsAbstract AndAlso Not ruleType.IsInterface
      Return GetRules(ruleType, strict).Cast(Of T).ToList()
   End Function
   Public Function GetRules(Of T)(strict As Boolean) As List(Of T)
      Return GetRules(GetType(T), strict).Cast(Of T).ToList()
   End Function

   Public Sub AddRule(rule As ZipDiffRule)
      If (rule Is Nothing) Then Throw New ArgumentNullException(NameOf(rule), "Rule cannot be null.")
      Dim ruleType As Type = Nothing
      ' IsSingleUsage reports through ruleType the type whose instances may appear only once; the
      ' first existing rule assignable to it is removed, and the new rule is then appended at the
      ' end.
      If (SingleUsageRuleAttribute.IsSingleUsage(rule.GetType(), ruleType)) Then
         Dim exist = m_InternalRules.FirstOrDefault(Function(r) ruleType.IsAssignableFrom(r.GetType()))
         If exist IsNot Nothing Then
            RemoveRule(exist)
         End If
      End If
      m_InternalRules.Add(rule)
   End Sub
   Public Sub AddRules(rules As IEnumerable(Of ZipDiffRule))
      For Each rule In rules
         AddRule(rule)
      Next
   End Sub

   Public Function RemoveRule(rule As ZipDiffRule) As Boolean
      Return m_InternalRules.Remove(rule)
   End Function
   Public Function RemoveRules(ruleType As Type, strict As Boolean) As Boolean
      ' Matches are gathered into a list before removal, so the inner list is not changed while it
      ' is being enumerated; the result is True when at least one rule was removed.
      Dim rules = GetRules(ruleType, strict)
      For Each rule In rules
         RemoveRule(rule)
      Next
      Return rules.Count <> 0
   End Function
   Public Function RemoveRules(Of T)() As Boolean
      Dim ruleType = GetType(T)
      Dim strict = Not ruleType.IsAbstract AndAlso Not ruleType.IsInterface
      Return RemoveRules(ruleType, strict)
   End Function
   Public Function RemoveRules(Of T)(strict As Boolean) As Boolean
      Return RemoveRules(GetType(T), strict)
   End Function

   Private Function System_Collections_Generic_IEnumerable_GetEnumerator() As IEnumerator(Of ZipDiffRule) Implements IEnumerable(Of ZipDiffRule).GetEnumerator
      Return m_InternalRules.GetEnumerator()
   End Function

   Private Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
      Return m_InternalRules.GetEnumerator()
   End Function
#End Region

End Class
End Namespace
