' Compares an actual JSON token with an expected one and builds a tree of differences. Analyze
' calls Compare on the two roots. Compare looks up the rules for the actual token's path, then
' checks ignore rules, compare rules, type, and finally structure or value. CompareObject and
' CompareArray call Compare again for child pairs and wrap each child diff in a property or item
' diff, so the result follows the JSON nesting. DiffFound is set by each diff anywhere in the run;
' when StopOnFirstDiff is on, it ends every loop still running.
Imports Newtonsoft.Json.Linq

Namespace Json

   ''' <summary>
   ''' Compares two JSON tokens and reports their differences as a tree of <see cref="JsonDiff"/>.
   ''' Rules are matched against the JSON path of the actual token (JToken.Path).
   ''' </summary>
   Public Class JsonDiffAnalyzer

      ' -- Properties --

      ''' <summary>
      ''' The live list; several rules of one type may stand here for different paths.
      ''' </summary>
      Public ReadOnly Property Rules As List(Of JsonDiffRule) = New List(Of JsonDiffRule)

      ''' <summary>
      ''' Loops check this only at the start of each step, so the current child is still finished.
      ''' The diffs already collected are returned as a partial tree.
      ''' </summary>
      Public Property StopOnFirstDiff As Boolean

      ''' <summary>
      ''' The mode used for objects that no <see cref="JsonDiffModeRule"/> covers.
      ''' </summary>
      Public Property ObjectDiffMode As JsonDiffMode = JsonDiffMode.AllKeys

      ''' <summary>
      ''' Shared by all recursive calls of one run and cleared only in Analyze.
      ''' </summary>
      Private Property DiffFound As Boolean

      ' -- Methods --

      ''' <summary>
      ''' Returns no diff when both tokens match, else a single diff for the root.
      ''' </summary>
      Public Function Analyze(actual As JToken, expected As JToken) As JsonDiffCollection
         ' The reset lets the analyzer be reused; a True left from an earlier run would cut the
         ' next run short when StopOnFirstDiff is set.
         DiffFound = False
         Dim result As New JsonDiffCollection
         ' Compare returns Nothing for equal or ignored tokens, so an empty collection means a
         ' match.
         Dim diff As JsonDiff = Compare(actual, expected)
         If diff IsNot Nothing Then
            result.Add(diff)
         End If
         Return result
      End Function

      ''' <summary>
      ''' The rules whose path matches; a later single-usage rule replaces an earlier one.
      ''' </summary>
      Private Function ResolveRules(path As String) As JsonDiffRuleCollection
         Dim result As New JsonDiffRuleCollection
         For Each rule In Rules
            If rule.Path.Matches(path) Then result.AddRule(rule)
         Next
         Return result
      End Function

      Private Function Compare(actual As JToken, expected As JToken) As JsonDiff
         ' Rules are looked up only by the actual token's path. A renamed property therefore takes
         ' the rules of its actual name.
         Dim rules As JsonDiffRuleCollection = ResolveRules(actual.Path)
         ' An ignore rule overrides every other rule at this path and sets no DiffFound.
         If rules.HasRule(Of JsonDiffIgnoreRule)() Then Return Nothing

         Dim diff As JsonDiff = Nothing
         ' Only the first compare rule is used. It replaces the type and structure checks, so no
         ' rules deeper in this token are consulted.
         Dim compareRule As JsonDiffCompareRule = rules.GetRules(Of JsonDiffCompareRule)().FirstOrDefault()
         If compareRule IsNot Nothing Then
            If Not compareRule.AreEqual(Me, actual, expected) Then diff = New JsonDiff(actual, expected, JsonDiffType.DataMismatch)
         ElseIf GetTypeFamily(actual) <> GetTypeFamily(expected) Then
            diff = New JsonDiff(actual, expected, JsonDiffType.DataTypeMismatch)
         ElseIf actual.Type = JTokenType.Object Then
            diff = CompareObject(DirectCast(actual, JObject), DirectCast(expected, JObject), rules)
         ElseIf actual.Type = JTokenType.Array Then
            diff = CompareArray(DirectCast(actual, JArray), DirectCast(expected, JArray), rules)
         ElseIf Not JToken.DeepEquals(actual, expected) Then
            diff = New JsonDiff(actual, expected, JsonDiffType.DataMismatch)
         End If

         ' Setting the flag here also covers diffs built by CompareObject and CompareArray.
         If diff IsNot Nothing Then DiffFound = True
         Return diff
      End Function

      ''' <summary>
      ''' Integers and floats compare as one numeric type.
      ''' </summary>
      Private Shared Function GetTypeFamily(token As JToken) As JTokenType
         ' Only Integer is remapped. Every other type is its own family.
         Return If(token.Type = JTokenType.Integer, JTokenType.Float, token.Type)
      End Function

      Private Function CompareObject(actual As JObject, expected As JObject, rules As JsonDiffRuleCollection) As JsonDiff
         ' The keyed rule changes only the diff types reported, not how properties are paired.
         Dim keyed As Boolean = rules.HasRule(Of JsonDiffKeyedCollectionRule)()
         Dim modeRule As JsonDiffModeRule = rules.GetRules(Of JsonDiffModeRule)().FirstOrDefault()
         ' A mode rule applies to this object only and overrides the analyzer-wide default.
         Dim mode As JsonDiffMode = If(modeRule Is Nothing, ObjectDiffMode, modeRule.Mode)
         Dim innerDiffs As New JsonDiffCollection
         Dim matchedNames As New List(Of String)

         For Each actualProperty In actual.Properties()
            If StopOnFirstDiff AndAlso DiffFound Then Exit For
            Dim propertyRules As JsonDiffRuleCollection = ResolveRules(actualProperty.Path)
            ' An ignored actual property is not added to matchedNames. An expected property of the
            ' same name is skipped below only if its own path also matches an ignore rule.
            If propertyRules.HasRule(Of JsonDiffIgnoreRule)() Then Continue For

            Dim renameRule As JsonDiffRenameRule = propertyRules.GetRules(Of JsonDiffRenameRule)().FirstOrDefault()
            ' With a rename rule whose NewName is "id" on actual property "key", actual.key is
            ' compared with expected.id.
            Dim expectedName As String = If(renameRule Is Nothing, actualProperty.Name, renameRule.NewName)
            Dim expectedProperty As JProperty = expected.Property(expectedName)
            If expectedProperty Is Nothing Then
               innerDiffs.Add(New JsonDiff(actualProperty, Nothing, If(keyed, JsonDiffType.KeyedCollectionItemUnexpected, JsonDiffType.ObjectPropertyUnexpected)))
               DiffFound = True
               Continue For
            End If

            ' The expected name, after any rename, is recorded so the missing-key pass skips it.
            matchedNames.Add(expectedProperty.Name)
            ' The value diff is wrapped in a property diff, so the tree holds the property and
            ' then its value.
            Dim valueDiff As JsonDiff = Compare(actualProperty.Value, expectedProperty.Value)
            If valueDiff IsNot Nothing Then
               innerDiffs.Add(New JsonDiff(actualProperty, expectedProperty, If(keyed, JsonDiffType.KeyedCollectionItemMismatch, JsonDiffType.ObjectPropertyMismatch), {valueDiff}))
            End If
         Next

         ' With KeysInFirstSection this pass is skipped, and keys found only in expected are never
         ' reported.
         If mode = JsonDiffMode.AllKeys Then
            For Each expectedProperty In expected.Properties()
               If StopOnFirstDiff AndAlso DiffFound Then Exit For
               If matchedNames.Contains(expectedProperty.Name) Then Continue For
               If ResolveRules(expectedProperty.Path).HasRule(Of JsonDiffIgnoreRule)() Then Continue For

               innerDiffs.Add(New JsonDiff(Nothing, expectedProperty, If(keyed, JsonDiffType.KeyedCollectionItemMissing, JsonDiffType.ObjectPropertyMissing)))
               DiffFound = True
            Next
         End If

         ' Nothing when every compared property matched.
         If innerDiffs.Count = 0 Then Return Nothing
         Return New JsonDiff(actual, expected, If(keyed, JsonDiffType.KeyedCollectionMismatch, JsonDiffType.ObjectMismatch), innerDiffs)
      End Function

      Private Function CompareArray(actual As JArray, expected As JArray, rules As JsonDiffRuleCollection) As JsonDiff
         Dim algorithmRule As JsonDiffArrayDiffAlgorithmRule = rules.GetRules(Of JsonDiffArrayDiffAlgorithmRule)().FirstOrDefault()
         ' Without an algorithm rule, items are paired by position.
         Dim algorithm As JsonArrayDiffAlgorithm = If(algorithmRule Is Nothing, JsonArrayDiffAlgorithm.ByIndex, algorithmRule.Algorithm)
         Dim innerDiffs As New JsonDiffCollection

         If algorithm = JsonArrayDiffAlgorithm.ByIndex Then
            ' The loop runs to the longer length. With 3 actual items and 5 expected, indexes 3
            ' and 4 are missing; with the counts swapped, they are unexpected.
            For index As Integer = 0 To Math.Max(actual.Count, expected.Count) - 1
               If StopOnFirstDiff AndAlso DiffFound Then Exit For
               If index >= expected.Count Then
                  innerDiffs.Add(New JsonDiff(actual(index), Nothing, JsonDiffType.ArrayItemUnexpected))
                  DiffFound = True
               ElseIf index >= actual.Count Then
                  innerDiffs.Add(New JsonDiff(Nothing, expected(index), JsonDiffType.ArrayItemMissing))
                  DiffFound = True
               Else
                  Dim itemDiff As JsonDiff = Compare(actual(index), expected(index))
                  If itemDiff IsNot Nothing Then
                     innerDiffs.Add(New JsonDiff(actual(index), expected(index), JsonDiffType.ArrayItemMismatch, {itemDiff}))
                  End If
               End If
            Next
         Else
            ' Each actual item takes the first still unpaired expected item equal to it.
            Dim unpaired As New List(Of JToken)(expected)
            For Each actualItem In actual
               If StopOnFirstDiff AndAlso DiffFound Then Exit For
               ' Items are paired by DeepEquals only, so no rules apply inside items and no item
               ' mismatch is reported. For actual [1,2,2] against expected [2,1,3], 1 and 2 pair,
               ' the second 2 is unexpected and 3 is missing.
               Dim match As JToken = unpaired.FirstOrDefault(Function(e) JToken.DeepEquals(actualItem, e))
               If match Is Nothing Then
                  innerDiffs.Add(New JsonDiff(actualItem, Nothing, JsonDiffType.ArrayItemUnexpected))
                  DiffFound = True
               Else
                  ' Removing the match keeps one expected item from pairing with two equal actual
                  ' items.
                  unpaired.Remove(match)
               End If
            Next
            ' Expected items still unpaired after all actual items were tried have no counterpart.
            For Each expectedItem In unpaired
               If StopOnFirstDiff AndAlso DiffFound Then Exit For
               innerDiffs.Add(New JsonDiff(Nothing, expectedItem, JsonDiffType.ArrayItemMissing))
               DiffFound = True
            Next
         End If

         If innerDiffs.Count = 0 Then Return Nothing
         Return New JsonDiff(actual, expected, JsonDiffType.ArrayMismatch, innerDiffs)
      End Function

   End Class

End Namespace
