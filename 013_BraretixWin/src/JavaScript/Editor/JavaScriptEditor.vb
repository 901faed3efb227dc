Imports System.Text.RegularExpressions
Imports System.Xml
Imports ActiproSoftware.Windows.Controls.SyntaxEditor
Imports ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt
Imports ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt.Implementation
Imports Braretix.Win.JavaScript.Language

Namespace JavaScript.Editor

    ''' <summary>
    ''' JavaScript editor for expressions and event scripts: a syntax editor running the JavaScript
    ''' lexer and parser over its text, with quick info on the tokens and a completion list of the
    ''' built-in objects, the external variables and the script's own variables and functions.
    ''' </summary>
    Public Class JavaScriptEditor
        Inherits UserControl

#Region "Shared intellisense data"

        Private Shared s_BuiltInObjects As BuiltInObject
        Private Shared s_KeywordQuickInfo As Dictionary(Of String, HtmlContentProvider)
        Private Shared s_OperatorsQuickInfo As Dictionary(Of String, HtmlContentProvider)
        Private Shared s_IgnoredKeys As HashSet(Of String)

        ''' <summary>The tree of built-in objects read from the BuiltInObjects resource (root has no name).</summary>
        Public Shared ReadOnly Property BuiltInObjects As BuiltInObject
            Get
                If s_BuiltInObjects Is Nothing Then
                    Dim doc As New XmlDocument
                    doc.LoadXml(My.Resources.IntellisenseResource.BuiltInObjects)
                    s_BuiltInObjects = New BuiltInObject(doc.DocumentElement, Nothing)
                End If
                Return s_BuiltInObjects
            End Get
        End Property

        ''' <summary>Quick info of a keyword token key, Nothing for a key the KeyWords resource does not hold.</summary>
        Public Shared Function KeywordQuickInfo(key As String) As HtmlContentProvider
            If s_KeywordQuickInfo Is Nothing Then s_KeywordQuickInfo = ReadQuickInfo(My.Resources.IntellisenseResource.KeyWords)
            Return If(s_KeywordQuickInfo.ContainsKey(key), s_KeywordQuickInfo(key), Nothing)
        End Function

        ''' <summary>Quick info of an operator token key, Nothing for a key the Operators resource does not hold.</summary>
        Public Shared Function OperatorsQuickInfo(key As String) As HtmlContentProvider
            If s_OperatorsQuickInfo Is Nothing Then s_OperatorsQuickInfo = ReadQuickInfo(My.Resources.IntellisenseResource.Operators)
            Return If(s_OperatorsQuickInfo.ContainsKey(key), s_OperatorsQuickInfo(key), Nothing)
        End Function

        ''' <summary>Reads &lt;item key="..."&gt;html&lt;/item&gt; entries.</summary>
        Private Shared Function ReadQuickInfo(xml As String) As Dictionary(Of String, HtmlContentProvider)
            Dim result As New Dictionary(Of String, HtmlContentProvider)
            Dim doc As New XmlDocument
            doc.LoadXml(xml)
            For Each node As XmlNode In doc.DocumentElement.SelectNodes("item")
                result(node.Attributes("key").Value) = New HtmlContentProvider(node.InnerXml.Trim)
            Next
            Return result
        End Function

        ''' <summary>Token keys inside which no completion list is offered (strings, comments).</summary>
        Private Shared ReadOnly Property IgnoredKeys As HashSet(Of String)
            Get
                If s_IgnoredKeys Is Nothing Then
                    s_IgnoredKeys = New HashSet(Of String)(My.Resources.IntellisenseResource.IgnoredKeys.Split({vbCr, vbLf, ",", " "}, StringSplitOptions.RemoveEmptyEntries))
                End If
                Return s_IgnoredKeys
            End Get
        End Property

#End Region

#Region "Fields and events"

        Private WithEvents m_Editor As SyntaxEditor
        Private ReadOnly m_CompletionSession As New CompletionSession
        Private ReadOnly m_ExternalVariables As New ExternalVariables
        Private ReadOnly m_QuickInfoTip As New ToolTip
        Private m_QuickInfoToken As JavaScriptToken
        Private m_ShowScrollBars As System.Windows.Controls.ScrollBarVisibility = System.Windows.Controls.ScrollBarVisibility.Auto

        Public Shadows Event Click As MouseEventHandler
        ''' <summary>The user asks for the larger editor (double click, or Shift+Enter on a single line).</summary>
        Public Event RequestEditor As EventHandler
        Public Event EditorEntered As EventHandler

#End Region

        Public Sub New()
            m_Editor = New SyntaxEditor With {.Dock = DockStyle.Fill, .BorderStyle = Windows.Forms.BorderStyle.None, .Multiline = False, .WordWrap = False}
            m_Editor.Lexer = New JavaScriptLexer(New JavaScriptClassificationTypeProvider())
            m_Editor.Parser = New JavaScriptParser()
            Me.Controls.Add(m_Editor)
        End Sub

#Region "Properties"

        Public ReadOnly Property Editor As SyntaxEditor
            Get
                Return m_Editor
            End Get
        End Property

        Public ReadOnly Property CompletionSession As CompletionSession
            Get
                Return m_CompletionSession
            End Get
        End Property

        ''' <summary>Variables the script can use besides its own, offered in the completion list.</summary>
        Public ReadOnly Property ExternalVariables As ExternalVariables
            Get
                Return m_ExternalVariables
            End Get
        End Property

        Public ReadOnly Property ParseData As JavaScriptParseData
            Get
                Return TryCast(m_Editor.ParseData, JavaScriptParseData)
            End Get
        End Property

        Public Overrides Property Text As String
            Get
                Return m_Editor.Text
            End Get
            Set(value As String)
                m_Editor.Text = value
            End Set
        End Property

        Public Property [ReadOnly] As Boolean
            Get
                Return m_Editor.ReadOnly
            End Get
            Set(value As Boolean)
                m_Editor.ReadOnly = value
            End Set
        End Property

        Public Property MultiLine As Boolean
            Get
                Return m_Editor.Multiline
            End Get
            Set(value As Boolean)
                m_Editor.Multiline = value
                m_Editor.WordWrap = False
                Me.ShowScrollBars = m_ShowScrollBars
            End Set
        End Property

        Public Property ShowScrollBars As System.Windows.Controls.ScrollBarVisibility
            Get
                Return m_ShowScrollBars
            End Get
            Set(value As System.Windows.Controls.ScrollBarVisibility)
                m_ShowScrollBars = value
                If Not m_Editor.Multiline OrElse value = System.Windows.Controls.ScrollBarVisibility.Disabled OrElse value = System.Windows.Controls.ScrollBarVisibility.Hidden Then
                    m_Editor.ScrollBars = RichTextBoxScrollBars.None
                ElseIf value = System.Windows.Controls.ScrollBarVisibility.Visible Then
                    m_Editor.ScrollBars = RichTextBoxScrollBars.ForcedBoth
                Else
                    m_Editor.ScrollBars = RichTextBoxScrollBars.Both
                End If
            End Set
        End Property

        Public Property CanSplitHorizontally As Boolean
        Public Property CanSplitVertically As Boolean

        Public Overrides Property Font As Font
            Get
                Return MyBase.Font
            End Get
            Set(value As Font)
                MyBase.Font = value
                m_Editor.Font = value
            End Set
        End Property

        Public Overrides Property BackColor As Color
            Get
                Return MyBase.BackColor
            End Get
            Set(value As Color)
                MyBase.BackColor = value
                If m_Editor IsNot Nothing Then m_Editor.BackColor = value
            End Set
        End Property

#End Region

#Region "Editor events"

        Private Sub m_Editor_TextChanged(sender As Object, e As EventArgs) Handles m_Editor.TextChanged
            Me.OnTextChanged(e)
        End Sub

        Private Sub m_Editor_PreviewKeyDown(sender As Object, e As PreviewKeyDownEventArgs) Handles m_Editor.PreviewKeyDown
            Me.OnPreviewKeyDown(e)
        End Sub

        Private Sub m_Editor_KeyDown(sender As Object, e As KeyEventArgs) Handles m_Editor.KeyDown
            If e.KeyCode = Keys.Space AndAlso e.Control Then
                e.SuppressKeyPress = True
                Me.OpenCompletion()
            ElseIf e.KeyCode = Keys.Enter AndAlso e.Shift AndAlso Not Me.MultiLine Then
                e.SuppressKeyPress = True
                RaiseEvent RequestEditor(Me, EventArgs.Empty)
            End If
            Me.OnKeyDown(e)
        End Sub

        Private Sub m_Editor_KeyUp(sender As Object, e As KeyEventArgs) Handles m_Editor.KeyUp
            If e.KeyCode = Keys.OemPeriod OrElse e.KeyCode = Keys.Decimal Then Me.OpenCompletion()
            Me.OnKeyUp(e)
        End Sub

        Private Sub m_Editor_MouseClick(sender As Object, e As MouseEventArgs) Handles m_Editor.MouseClick
            RaiseEvent Click(Me, e)
        End Sub

        Private Sub m_Editor_MouseUp(sender As Object, e As MouseEventArgs) Handles m_Editor.MouseUp
            Me.OnMouseUp(e)
        End Sub

        Private Sub m_Editor_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles m_Editor.MouseDoubleClick
            RaiseEvent RequestEditor(Me, EventArgs.Empty)
        End Sub

        Private Sub m_Editor_Enter(sender As Object, e As EventArgs) Handles m_Editor.Enter
            RaiseEvent EditorEntered(Me, EventArgs.Empty)
        End Sub

        ''' <summary>Shows the quick info of the token under the mouse.</summary>
        Private Sub m_Editor_MouseMove(sender As Object, e As MouseEventArgs) Handles m_Editor.MouseMove
            Dim token As JavaScriptToken = Nothing
            If Me.ParseData IsNot Nothing AndAlso m_Editor.TextLength > 0 Then
                Dim offset As Integer = m_Editor.GetCharIndexFromPosition(e.Location)
                token = Me.ParseData.FirstOrDefault(Function(t) t.Contains(offset) AndAlso t.QuickInfo IsNot Nothing)
            End If
            If token Is m_QuickInfoToken Then Return
            m_QuickInfoToken = token
            m_QuickInfoTip.SetToolTip(m_Editor, If(token Is Nothing, Nothing, token.QuickInfo.GetPlainText()))
        End Sub

#End Region

#Region "Completion"

        ''' <summary>
        ''' Offers what may follow the dotted name before the caret: its members among the built-in
        ''' objects and external variables, or with no dotted name the top-level objects, the
        ''' external variables and the script's variables and functions.
        ''' </summary>
        Public Sub OpenCompletion()
            If Me.ReadOnly Then Return
            Dim caret As Integer = m_Editor.SelectionStart
            Dim tokenAtCaret As JavaScriptToken = Me.ParseData?.FirstOrDefault(Function(t) t.StartOffset < caret AndAlso caret <= t.EndOffset)
            If tokenAtCaret IsNot Nothing AndAlso IgnoredKeys.Contains(tokenAtCaret.Key) Then Return

            Dim chain As String = Regex.Match(m_Editor.Text.Substring(0, caret), "[\w\.]*$").Value
            Dim parentKey As String = If(chain.Contains("."), chain.Substring(0, chain.LastIndexOf("."c)), String.Empty)

            m_CompletionSession.Items.Clear()
            If parentKey.Length = 0 Then
                For Each obj As BuiltInObject In BuiltInObjects.Values
                    m_CompletionSession.Items.Add(obj.CompletionItem)
                Next
                For Each name As String In m_ExternalVariables.Keys
                    m_CompletionSession.Items.Add(New CompletionItem(name, New CommonImageSourceProvider(CommonImage.FieldPublic), ProviderHelpers.GetHtmlContent("Variable", name), name, String.Empty))
                Next
                If Me.ParseData IsNot Nothing Then
                    For Each token As JavaScriptToken In Me.ParseData.ScriptVariables.Values.Concat(Me.ParseData.ScriptFunctions.Values)
                        If m_CompletionSession.Items.Any(Function(i) i.Text = token.TokenText) Then Continue For
                        m_CompletionSession.Items.Add(New CompletionItem(token.TokenText, New CommonImageSourceProvider(If(token.isFunction, CommonImage.MethodPublic, CommonImage.FieldPrivate)), token.QuickInfo, token.TokenText, String.Empty))
                    Next
                End If
            Else
                If BuiltInObjects.FlatList.ContainsKey(parentKey) Then
                    For Each obj As BuiltInObject In BuiltInObjects.FlatList(parentKey).Values
                        m_CompletionSession.Items.Add(obj.CompletionItem)
                    Next
                End If
                For Each name As String In m_ExternalVariables.FlatList.Keys
                    If name.StartsWith(parentKey & ".") AndAlso Not name.Substring(parentKey.Length + 1).Contains(".") Then
                        Dim member As String = name.Substring(parentKey.Length + 1)
                        m_CompletionSession.Items.Add(New CompletionItem(member, New CommonImageSourceProvider(CommonImage.PropertyPublic), ProviderHelpers.GetHtmlContent("Variable", name), member, String.Empty))
                    End If
                Next
            End If
            m_CompletionSession.Open(m_Editor)
        End Sub

#End Region

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then
                m_CompletionSession.Close()
                m_QuickInfoTip.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub

    End Class

End Namespace
