' Puts script text into the JavaScript editor and checks four results: its parse data (functions,
' variables, parameters and quick info), the token keys of a lexed line, and the completion lists
' after a dot for an external variable and for the built-in Math object. The completion tests host
' the editor on a shown form and place the caret at the end before opening completion.
Imports System.Windows.Forms
Imports Braretix.Win.JavaScript.Editor
Imports Braretix.Win.JavaScript.Language
Imports Xunit

''' <summary>The JavaScript editor of the property grid's expression and event editors (013).</summary>
Public Class JavaScriptEditorTests

    ''' <summary>
    ''' Returns the key of every parse token in the order the parse data gives them.
    ''' </summary>
    Private Shared Function Keys(editor As JavaScriptEditor) As List(Of String)
        Return editor.ParseData.Select(Function(t) t.Key).ToList()
    End Function

    <Fact>
    Public Sub ParsesTheScriptsVariablesAndFunctions()
        Using editor As New JavaScriptEditor()
            ' MultiLine is set so that the vbLf line breaks of the script stay in the text.
            editor.MultiLine = True
            editor.Text = "var total = 1;" & vbLf & "function add(a, b) {" & vbLf & "  return a + b + total;" & vbLf & "}"

            Dim data As JavaScriptParseData = editor.ParseData
            Assert.True(data.ScriptFunctions.ContainsKey("add"))
            ' Functions are looked up by the bare name "add", but the variable "total" is found
            ' under the key "total000000".
            Assert.True(data.ScriptVariables.ContainsKey("total000000"))
            ' The parameter "a" of add is marked as a parameter in the tokens.
            Assert.Contains(data, Function(t) t.TokenText = "a" AndAlso t.isParameter)
            Assert.StartsWith("Variable ", data.First(Function(t) t.TokenText = "total").QuickInfo.HtmlSnippet)
        End Using
    End Sub

    <Fact>
    Public Sub LexesKeywordsOnlyAsWholeWordsAndStringsWithEscapedQuotes()
        Using editor As New JavaScriptEditor()
            ' "double" begins like the keyword "do" but must lex as an identifier. The \" inside
            ' the string splits its text into two PrimaryStringText tokens around a
            ' PrimaryStringEscapedDelimiter.
            editor.Text = "if (double == ""a\""b"") x(); // note"

            Assert.Equal({"KeywordIf", "OpenParenthesis", "Identifier", "OperatorEqual",
                          "PrimaryStringStartDelimiter", "PrimaryStringText", "PrimaryStringEscapedDelimiter", "PrimaryStringText", "PrimaryStringEndDelimiter",
                          "CloseParenthesis", "Identifier", "OpenParenthesis", "CloseParenthesis",
                          "SingleLineCommentStartDelimiter", "SingleLineCommentText"},
                         Keys(editor).Where(Function(k) k <> "Default"))
        End Using
    End Sub

    <Fact>
    Public Sub OffersTheMembersOfAnExternalVariable()
        Using form As New Form(), editor As New JavaScriptEditor()
            form.Controls.Add(editor)
            form.Show()
            ' The external variable's value is a dictionary, and its keys are what completion must
            ' offer after "device.".
            editor.ExternalVariables.Add(New KeyValuePair(Of String, Object)("device", New Dictionary(Of String, Object) From {{"temperature", 21.5}, {"setpoint", 20}}))
            editor.Text = "device."
            ' With the caret after the dot, completion lists the members of what comes before the
            ' dot.
            editor.Editor.SelectionStart = editor.Text.Length

            editor.OpenCompletion()

            ' The items are sorted before comparing, so only the set of members is checked, not
            ' the order they are shown in.
            Assert.Equal({"setpoint", "temperature"}, editor.CompletionSession.Items.Select(Function(i) i.Text).OrderBy(Function(s) s))
            ' The completion session is closed before the editor and form are disposed.
            editor.CompletionSession.Close()
        End Using
    End Sub

    <Fact>
    Public Sub OffersTheMembersOfABuiltInObject()
        Using form As New Form(), editor As New JavaScriptEditor()
            form.Controls.Add(editor)
            form.Show()
            editor.Text = "Math."
            editor.Editor.SelectionStart = editor.Text.Length

            editor.OpenCompletion()

            ' A function member carries "abs(" as its pre-text, so choosing it also types the
            ' opening parenthesis.
            Assert.Contains(editor.CompletionSession.Items, Function(i) i.Text = "abs" AndAlso i.AutoCompletePreText = "abs(")
            editor.CompletionSession.Close()
        End Using
    End Sub

End Class
