Imports System.Runtime.CompilerServices
Imports Braretix.[Shared].Tools

Namespace Json

   ''' <summary>
   ''' Manage a list of JsonDiffRules that can be passed to the Json Diff Engine to control how specific 
   ''' parts of a Json Document are traversed, filtered, and compared.
   ''' </summary>
   Public Class JsonDiffRuleCollection
      Implements IEnumerable(Of JsonDiffRule)

      ''' <summary>
      ''' Insertion order is kept, and enumeration returns rules in that order. A replaced
      ''' single-usage rule ends up at the end, because AddRule removes the old rule and appends the
      ''' new one.
      ''' </summary>
      Private m_InternalRules As List(Of JsonDiffRule)

      ''' <summary>
      ''' Creates a new empty <see cref="JsonDiffRuleCollection"/>.
      ''' </summary>
      Public Sub New()
         MyBase.New
         m_InternalRules = New List(Of JsonDiffRule)
      End Sub

      ''' <summary>
      ''' Creates a new <see cref="JsonDiffRuleCollection" /> and initialize it with the rules specified.
      ''' </summary>
      ''' <param name="rules">The rules added to the collection.</param>
      Public Sub New(rules As IEnumerable(Of JsonDiffRule))
         MyBase.New
         m_InternalRules = New List(Of JsonDiffRule)
         ' This goes through AddRule, so single-usage replacement applies here too. If the
         ' sequence holds two rules of the same single-usage family, only the later one remains. A
         ' Nothing rule throws ArgumentNullException after the earlier rules were already added.
         AddRules(rules)
      End Sub

      ''' <summary>
      ''' Gets the total number of rules in the collection.
      ''' </summary>
      Public ReadOnly Property Count As Integer
         Get
            Return m_InternalRules.Count
         End Get
      End Property

      ''' <summary>
      ''' Determines if the collection has the specific rule.
      ''' </summary>
      ''' <param name="rule">The rule to be verified.</param>
      ''' <returns>True if the rule has been found; otherwise return false.</returns>
      Public Function HasRule(rule As JsonDiffRule) As Boolean
         ' This matches with the rule's Equals, not by type. Use the Type overloads to test by
         ' kind.
         Return m_InternalRules.Contains(rule)
      End Function

      ''' <summary>
      ''' Determines if the collection has any rule of the specified type.
      ''' </summary>
      ''' <param name="ruleType">The rule type.</param>
      ''' <param name="strict">Controls if the match is based on the exact type or if it also checks for inheritance chain. True to match the exact type; false to also check inheritance.</param>
      Public Function HasRule(ruleType As Type, strict As Boolean) As Boolean
         ' Strict compares the exact runtime type, so a subclass of ruleType does not match.
         ' Non-strict also accepts subclasses and implemented interfaces. An empty collection
         ' returns False without reading ruleType.
         Return m_InternalRules.Any(Function(r)
                                       Dim matches As Boolean

                                       If strict Then
                                          matches = r.GetType() Is ruleType
                                       Else
                                          matches = ruleType.IsAssignableFrom(r.GetType())
                                       End If

                                       Return matches
                                    End Function)
      End Function

      ''' <summary>
      ''' Determines if the collection has any rule of the specified type.
      ''' </summary>
      ''' <typeparam name="T">The rule type.</typeparam>
      Public Function HasRule(Of T)() As Boolean
         Dim ruleType As Type = GetType(T)
         ' An abstract class or interface can never be an exact runtime type, so strict matching
         ' would always fail for it. Such a T switches to inheritance matching instead. For
         ' example, an interface T matches every rule implementing it, while a concrete T matches
         ' only that class.
         Dim strict As Boolean = Not ruleType.IsAbstract AndAlso Not ruleType.IsInterface

         Return HasRule(ruleType, strict)
      End Function

      ''' <summary>
      ''' Determines if the collection has any rule of the specified type.
      ''' </summary>
      ''' <typeparam name="T">The rule type.</typeparam>
      ''' <param name="strict">Controls if the match is based on the exact type or if it also checks for inheritance chain. True to match the exact type; false to also check inheritance.</param>
      Public Function HasRule(Of T)(strict As Boolean) As Boolean
         Return HasRule(GetType(T), strict)
      End Function

      ''' <summary>
      ''' Gets the collection of rules of the specified type.
      ''' </summary>
      ''' <typeparam name="T">The rule type.</typeparam>
      ''' <returns>The collection of rules of the specified type if any; otherwise return an empty collection.</returns>
      Public Function GetRules(Of T)() As List(Of T)
         Dim returnType As Type = GetType(T)
         Dim strict As Boolean = Not returnType.IsAbstract AndAlso Not returnType.IsInterface

         ' The cast cannot fail, because the filter only returns rules that are T or assignable to
         ' T.
         Return GetRules(returnType, strict).Cast(Of T)().ToList()
      End Function

      ''' <summary>
      ''' Gets the collection of rules of the specified type.
      ''' </summary>
      ''' <typeparam name="T">The rule type.</typeparam>
      ''' <param name="strict">Controls if the match is based on the exact type or if it also checks for inheritance chain. True to match the exact type; false to also check inheritance.</param>
      ''' <returns>The collection of rules of the specified type if any; otherwise return an empty collection.</returns>
      Public Function GetRules(Of T)(strict As Boolean) As List(Of T)
         Return GetRules(GetType(T), strict).Cast(Of T)().ToList()
      End Function

      ''' <summary>
      ''' Gets the collection of rules of the specified type.
      ''' </summary>
      ''' <param name="ruleType">The rule type.</param>
      ''' <param name="strict">Controls if the match is based on the exact type or if it also checks for inheritance chain. True to match the exact type; false to also check inheritance.</param>
      ''' <returns>The collection of rules of the specified type if any; otherwise return an empty collection.</returns>
      Public Function GetRules(ruleType As Type, strict As Boolean) As List(Of JsonDiffRule)
         ' This is the same predicate as in HasRule(Type, Boolean), so keep the two in sync. A new
         ' list is returned, so callers may modify the collection while walking the result.
         Return m_InternalRules.Where(Function(r)
                                         Dim matches As Boolean

                                         If strict Then
                                            matches = r.GetType() Is ruleType
                                         Else
                                            matches = ruleType.IsAssignableFrom(r.GetType())
                                         End If

                                         Return matches
                                      End Function).ToList()
      End Function

      ''' <summary>
      ''' Add the specific rule to the collection.
      ''' </summary>
      ''' <param name="rule">The rule to be added.</param>
      Public Sub AddRule(rule As JsonDiffRule)
         If (rule Is Nothing) Then Throw New ArgumentNullException(NameOf(rule), "Rule cannot be null.")

         Dim attributeType As Type = Nothing
         ' For a single-usage rule type, at most one rule assignable to attributeType may exist.
         ' The existing one is removed before the new rule is added, so the newest rule wins.
         ' FirstOrDefault removes only one match, which is enough while every add passes through
         ' here.
         If SingleUsageRuleAttribute.IsSingleUsage(rule.GetType(), attributeType) Then
            Dim originalRule As JsonDiffRule = m_InternalRules.FirstOrDefault(Function(r)
                                                                                 Return attributeType.IsAssignableFrom(r.GetType())
                                                                              End Function)

            If originalRule IsNot Nothing Then
               Me.RemoveRule(originalRule)
            End If
         End If

         m_InternalRules.Add(rule)
      End Sub

      ''' <summary>
      ''' Adds the collection of rules to the collection.
      ''' </summary>
      ''' <param name="rules">The list of rules to be added.</param>
      Public Sub AddRules(rules As IEnumerable(Of JsonDiffRule))
         For Each toAdd As JsonDiffRule In rules
            Me.AddRule(toAdd)
         Next
      End Sub

      ''' <summary>
      ''' Remove the specified rule from the collection.
      ''' </summary>
      ''' <param name="rule">The rule to be removed.</param>
      ''' <returns>True if the rule has been removed; otherwise return false.</returns>
      Public Function RemoveRule(rule As JsonDiffRule) As Boolean
         ' Only the first equal occurrence is removed. Rules that are not single usage can be
         ' added more than once.
         Return m_InternalRules.Remove(rule)
      End Function

      ''' <summary>
      ''' Removes all rules of the specified types.
      ''' </summary>
      ''' <param name="ruleType">The rule type.</param>
      ''' <param name="strict">Controls if the match is based on the exact type or if it also checks for inheritance chain. True to match the exact type; false to also check inheritance</param>
      ''' <returns>True if one or more rules have been found; otherwise return false.</returns>
      Public Function RemoveRules(ruleType As Type, strict As Boolean) As Boolean
         Dim rules As List(Of JsonDiffRule) = GetRules(ruleType, strict)

         ' This iterates the snapshot from GetRules, so removing from m_InternalRules does not
         ' invalidate the loop.
         For Each rule In rules
            RemoveRule(rule)
         Next

         Return rules.Count <> 0
      End Function

      ''' <summary>
      ''' Removes all rules of the specified types.
      ''' </summary>
      ''' <typeparam name="T">The rule type.</typeparam>
      ''' <returns>True if one or more rules have been found; otherwise return false.</returns>
      Public Function RemoveRules(Of T)() As Boolean
         Dim ruleType As Type = GetType(T)
         Dim strict As Boolean = Not ruleType.IsAbstract AndAlso Not ruleType.IsInterface

         Return RemoveRules(ruleType, strict)
      End Function

      ''' <summary>
      ''' Removes all rules of the specified types.
      ''' </summary>
      ''' <typeparam name="T">The rule type.</typeparam>
      ''' <param name="strict">Controls if the match is based on the exact type or if it also checks for inheritance chain. True to match the exact type; false to also check inheritance.</param>
      ''' <returns>True if one or more rules have been found; otherwise return false.</returns>
      Public Function RemoveRules(Of T)(strict As Boolean) As Boolean
         Return RemoveRules(GetType(T), strict)
      End Function

      ''' <summary>
      ''' The implementation is explicit and private, but For Each and LINQ still work through the
      ''' interface. The list enumerator throws InvalidOperationException if rules are added or
      ''' removed during enumeration.
      ''' </summary>
      Private Function GetEnumerator() As IEnumerator(Of JsonDiffRule) Implements IEnumerable(Of JsonDiffRule).GetEnumerator
         Return m_InternalRules.GetEnumerator
      End Function

      Private Function IEnumerable_GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
         Return m_InternalRules.GetEnumerator
      End Function

   End Class

End Namespace
