' Turns a JsonDiffCollection into readable text, either as a nested tree that mirrors the JSON
' shape or as a flat list of JSON paths. WriteDiffs owns a StringWriter wrapped in an
' IndentedTextWriter, optionally writes a header showing both full documents, and then hands each
' top-level diff to the recursive writer for the chosen mode. The tree writer raises indentation
' for nested objects and arrays through IndentScope, which restores the previous level when
' disposed. The list writer descends into inner diffs and writes only leaf entries, each labelled
' with its token path or with "Root" when the path is empty, formatting values through
' FormatValue.
Option Strict On

Imports System.CodeDom.Compiler
Imports System.IO
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Namespace Json

   Public NotInheritable Class JsonDiffTextWritingHelper

      ' -- Fields --

      Private Const IndentTabString As String = "  "

      ' -- Enum --

      Public Enum WriteMode
         ''' <summary>
         ''' Nested output with braces, brackets and indentation that follow the document structure.
         ''' </summary>
         AsTree = 0
         ''' <summary>
         ''' One line per leaf difference, each prefixed with the token's JSON path.
         ''' </summary>
         AsList = 1
      End Enum

      ' -- Class --

      Private Class IndentScope
         Implements IDisposable

         ' -- Ctor --

         Public Sub New(indentedWriter As IndentedTextWriter, indentOffset As Integer)
            ' The starting indent is captured before the offset is added, so Dispose can return to
            ' exactly this level even when inner scopes are nested.
            _Writer = indentedWriter
            _InitialIndent = Writer.Indent
            Writer.Indent += indentOffset
         End Sub

         ' -- Properties --

         Private Property Disposed As Boolean

         Private ReadOnly Property InitialIndent As Integer

         Private ReadOnly Property Writer As IndentedTextWriter

         ' -- Methods --

         Public Sub Dispose() Implements IDisposable.Dispose
            ' The Disposed guard makes a second Dispose call a no-op, so the indent is never reset
            ' twice.
            If Not Disposed Then
               Writer.Indent = InitialIndent
               Disposed = True
            End If
         End Sub

      End Class

      ' -- Methods --

      Public Shared Function WriteDiffs(diffs As JsonDiffCollection, mode As WriteMode, writeHeader As Boolean) As String
         Dim sw As New StringWriter()
         Dim itw As New IndentedTextWriter(sw, IndentTabString)

         ' An empty collection returns an empty string before any header is written, so
         ' writeHeader has no effect when there are no diffs.
         If (diffs.Count = 0) Then
            Return sw.ToString()
         End If

         If writeHeader Then
            WriteDiffHeader(itw, diffs)
         End If

         Dim modeAsEnum = mode

         ' Only the two WriteMode members produce body output; any other value leaves just the
         ' header, if one was requested.
         Select Case modeAsEnum
            Case WriteMode.AsTree
               For Each diff In diffs
                  WriteDiffTree(itw, diff)
               Next
            Case WriteMode.AsList
               For Each diff In diffs
                  WriteDiffList(itw, diff)
               Next
         End Select

         Return sw.ToString()
      End Function

      Private Shared Sub WriteDiffHeader(writer As IndentedTextWriter, diffs As JsonDiffCollection)
         ' Root climbs from the first diff's tokens up to the whole compared documents. When a
         ' token is Nothing, ?. gives Nothing and WriteLine emits an empty line.
         Dim actualRoot As JToken = diffs(0).Actual?.Root
         Dim expectedRoot As JToken = diffs(0).Expected?.Root

         writer.WriteLine("-----------------------------------------------")
         writer.WriteLine(" J S O N   C O M P A R I S O N   R E S U L T S")
         writer.WriteLine("-----------------------------------------------")
         writer.WriteLine("actual: ")
         writer.WriteLine(actualRoot?.ToString())
         writer.WriteLine("-----------------------------------------------")
         writer.WriteLine("expected: ")
         writer.WriteLine(expectedRoot?.ToString())
         writer.WriteLine("-----------------------------------------------")
         writer.WriteLine("diffs:")
      End Sub

      Private Shared Sub WriteDiffTree(writer As IndentedTextWriter, diff As JsonDiff)
         Select Case diff.DiffType
            ' With inner diffs the object is wrapped in braces and its children are indented one
            ' level; with none, a single comment line names the mismatch.
            Case JsonDiffType.ObjectMismatch, JsonDiffType.KeyedCollectionMismatch
               If diff.InnerDiffs.Count <> 0 Then
                  writer.WriteLine("{")

                  Using New IndentScope(writer, 1)
                     For Each innerDiff In diff.InnerDiffs
                        WriteDiffTree(writer, innerDiff)
                     Next
                  End Using

                  writer.WriteLine("}")
               Else
                  writer.WriteLine($"// {If(diff.DiffType = JsonDiffType.KeyedCollectionMismatch, "collection", "object")} mismatch")
               End If

            Case JsonDiffType.ObjectPropertyMissing
               ' Expected must be a JProperty here, because DirectCast throws on any other token
               ' type. The same holds for Actual in the three cases below.
               writer.WriteLine($"""{DirectCast(diff.Expected, JProperty).Name}"": // missing property")

            Case JsonDiffType.KeyedCollectionItemMissing
               writer.WriteLine($"""{DirectCast(diff.Expected, JProperty).Name}"": // missing element")

            Case JsonDiffType.ObjectPropertyUnexpected
               writer.WriteLine($"""{DirectCast(diff.Actual, JProperty).Name}"": // unexpected property")

            Case JsonDiffType.KeyedCollectionItemUnexpected
               writer.WriteLine($"""{DirectCast(diff.Actual, JProperty).Name}"": // unexpected element")

            Case JsonDiffType.ObjectPropertyMismatch, JsonDiffType.KeyedCollectionItemMismatch
               ' Write leaves the line open so the first inner diff continues after the name. For
               ' example, a DataMismatch of 31 against 30 yields "age": 31 // value mismatch from
               ' expected 30.
               writer.Write($"""{DirectCast(diff.Actual, JProperty).Name}"": ")

               For Each innerDiff In diff.InnerDiffs
                  WriteDiffTree(writer, innerDiff)
               Next

               If diff.InnerDiffs.Count = 0 Then
                  writer.WriteLine($"// {If(diff.DiffType = JsonDiffType.KeyedCollectionItemMismatch, "element", "property")} mismatch")
               End If

            Case JsonDiffType.ArrayMismatch
               If diff.InnerDiffs.Count <> 0 Then
                  writer.WriteLine("[")
               Else
                  ' Without inner diffs the comment sits on the opening bracket line, but the
                  ' closing bracket below is still written.
                  writer.WriteLine("[ // array mismatch")
               End If

               Using New IndentScope(writer, 1)
                  For Each innerDiff In diff.InnerDiffs
                     WriteDiffTree(writer, innerDiff)
                  Next
               End Using

               writer.WriteLine("]")

            Case JsonDiffType.ArrayItemMissing
               ' The index comes from the item's position in its parent JArray. For example, a
               ' missing 3 in expected [1,2,3] writes 3 // [2] missing item.
               writer.WriteLine($"{diff.Expected.ToString(Formatting.None)} // [{CType(diff.Expected.Parent, JArray).IndexOf(diff.Expected)}] missing item")

            Case JsonDiffType.ArrayItemUnexpected
               writer.WriteLine($"{diff.Actual.ToString(Formatting.None)} // [{CType(diff.Actual.Parent, JArray).IndexOf(diff.Actual)}] unexpected item")

            Case JsonDiffType.ArrayItemMismatch
               If diff.InnerDiffs.Count <> 0 Then
                  For Each innerDiff In diff.InnerDiffs
                     WriteDiffTree(writer, innerDiff)
                  Next
               Else
                  ' The item's position is looked up in the actual parent array, which must be a
                  ' JArray for the cast.
                  writer.WriteLine($"// [{CType(diff.Actual.Parent, JArray).IndexOf(diff.Actual)}] // item mismatch")
               End If

            Case JsonDiffType.DataTypeMismatch
               writer.WriteLine($"{diff.Actual.ToString(Formatting.None)} // type {diff.Actual.Type} mismatch from expected {diff.Expected.Type}")

            Case JsonDiffType.DataMismatch
               ' The null-conditional calls let one side be absent, and the interpolation then
               ' renders that side as empty text.
               Dim currentValue As String = diff.Actual?.ToString(Formatting.None)
               Dim expectedValue As String = diff.Expected?.ToString(Formatting.None)

               writer.WriteLine($"{currentValue} // value mismatch from expected {expectedValue}")
         End Select
      End Sub

      Private Shared Sub WriteDiffList(writer As IndentedTextWriter, diff As JsonDiff)
         Select Case diff.DiffType
            Case JsonDiffType.ObjectMismatch, JsonDiffType.KeyedCollectionMismatch
               If diff.InnerDiffs.Count <> 0 Then
                  For Each innerDiff In diff.InnerDiffs
                     WriteDiffList(writer, innerDiff)
                  Next
               ElseIf Not String.IsNullOrEmpty(diff.Actual.Path) Then
                  writer.WriteLine($"{diff.Actual.Path} // {If(diff.DiffType = JsonDiffType.KeyedCollectionMismatch, "collection", "object")} mismatch")
               Else
                  writer.WriteLine($"Root {If(diff.DiffType = JsonDiffType.KeyedCollectionMismatch, "collection", "object")} mismatch")
               End If

            Case JsonDiffType.ObjectPropertyMissing
               ' The path comes from the JProperty itself. For example, a missing "name": "Bob"
               ' under the root writes name // missing property (expected=Bob).
               writer.WriteLine($"{diff.Expected.Path} // missing property (expected={FormatValue(TryCast(diff.Expected, JProperty).Value)})")

            Case JsonDiffType.KeyedCollectionItemMissing
               writer.WriteLine($"{diff.Expected.Path} // missing element (expected={FormatValue(TryCast(diff.Expected, JProperty).Value)})")

            Case JsonDiffType.ObjectPropertyUnexpected
               writer.WriteLine($"{diff.Actual.Path} // unexpected property (actual={FormatValue(TryCast(diff.Actual, JProperty).Value)})")

            Case JsonDiffType.KeyedCollectionItemUnexpected
               writer.WriteLine($"{diff.Actual.Path} // unexpected element (actual={FormatValue(TryCast(diff.Actual, JProperty).Value)})")

            Case JsonDiffType.ObjectPropertyMismatch, JsonDiffType.KeyedCollectionItemMismatch
               ' Only leaves are written. A property mismatch with children contributes nothing
               ' itself and lets the children's paths locate the problem.
               If diff.InnerDiffs.Count <> 0 Then
                  For Each innerDiff In diff.InnerDiffs
                     WriteDiffList(writer, innerDiff)
                  Next
               Else
                  writer.WriteLine($"{diff.Actual.Path} // {If(diff.DiffType = JsonDiffType.KeyedCollectionItemMismatch, "element", "property")} mismatch")
               End If

            Case JsonDiffType.ArrayMismatch
               If diff.InnerDiffs.Count <> 0 Then
                  For Each innerDiff In diff.InnerDiffs
                     WriteDiffList(writer, innerDiff)
                  Next
               ElseIf Not String.IsNullOrEmpty(diff.Actual.Path) Then
                  writer.WriteLine($"{diff.Actual.Path} // array mismatch")
               Else
                  writer.WriteLine($"Root array mismatch")
               End If

            Case JsonDiffType.ArrayItemMissing
               ' Item paths carry the index, for example tags[2] // missing item (expected=3).
               writer.WriteLine($"{diff.Expected.Path} // missing item (expected={FormatValue(diff.Expected)})")

            Case JsonDiffType.ArrayItemUnexpected
               writer.WriteLine($"{diff.Actual.Path} // unexpected item (actual={FormatValue(diff.Actual)})")

            Case JsonDiffType.ArrayItemMismatch
               If diff.InnerDiffs.Count <> 0 Then
                  For Each innerDiff In diff.InnerDiffs
                     WriteDiffList(writer, innerDiff)
                  Next
               Else
                  writer.WriteLine($"{diff.Actual.Path} // item mismatch")
               End If

            Case JsonDiffType.DataTypeMismatch
               If Not String.IsNullOrEmpty(diff.Actual.Path) Then
                  writer.WriteLine($"{diff.Actual.Path} // type mismatch (actual={diff.Actual.Type}, expected={diff.Expected.Type})")
               Else
                  writer.WriteLine($"Root type mismatch (actual={diff.Actual.Type}, expected={diff.Expected.Type})")
               End If

            Case JsonDiffType.DataMismatch
               ' Actual?.Path sends a missing actual token to the Root branch, where FormatValue
               ' returns Nothing for it.
               If Not String.IsNullOrEmpty(diff.Actual?.Path) Then
                  writer.WriteLine($"{diff.Actual.Path} // value mismatch (actual={FormatValue(diff.Actual)}, expected={FormatValue(diff.Expected)})")
               Else
                  writer.WriteLine($"Root value mismatch (actual={FormatValue(diff.Actual)}, expected={FormatValue(diff.Expected)})")
               End If
         End Select
      End Sub

      ''' <summary>
      ''' Nothing in, Nothing out. Scalars are rendered as their bare text, and any other token type
      ''' is shown as its bracketed type name.
      ''' </summary>
      Public Shared Function FormatValue(token As JToken) As String
         If token Is Nothing Then Return Nothing

         Select Case token.Type
            Case JTokenType.String
               ' ToObject returns the string without JSON quotes, so a string "30" and an integer
               ' 30 both print as 30.
               Return token.ToObject(Of String)()

            Case JTokenType.Integer, JTokenType.Float, JTokenType.Boolean
               Return token.ToString(Formatting.None)

            Case Else
               ' Objects, arrays, nulls and other non-scalar types print as their type name, for
               ' example [Object] or [Null].
               Return $"[{token.Type}]"
         End Select
      End Function

   End Class

End Namespace
