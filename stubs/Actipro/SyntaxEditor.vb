' Stand-in for Actipro SyntaxEditor's editor control (ActiproSoftware.Windows.Controls.SyntaxEditor
' .SyntaxEditor): a text editor holding the document text, running the lexer and parser it is
' given over that text on each change, colouring tokens from the highlighting style registry.
Imports ActiproSoftware.Text
Imports ActiproSoftware.Text.Lexing
Imports ActiproSoftware.Text.Parsing
Imports ActiproSoftware.Windows.Controls.SyntaxEditor.Highlighting

Namespace ActiproSoftware.Windows.Controls.SyntaxEditor

    ''' <summary>The view of the editor: its selection.</summary>
    Public Class EditorView
        Private ReadOnly m_Editor As SyntaxEditor

        Friend Sub New(editor As SyntaxEditor)
            m_Editor = editor
        End Sub

        ''' <summary>
        ''' Reading gives the selected text. Setting selects that text where it first stands in the
        ''' document (the whole script when given the document text), or puts it in place of the
        ''' selection when the document does not hold it.
        ''' </summary>
        Public Property SelectedText As String
            Get
                Return m_Editor.SelectedText
            End Get
            Set(value As String)
                Dim index As Integer = If(String.IsNullOrEmpty(value), -1, m_Editor.Text.IndexOf(value, StringComparison.Ordinal))
                If index >= 0 Then
                    m_Editor.Select(index, value.Length)
                Else
                    m_Editor.SelectedText = value
                End If
            End Set
        End Property
    End Class

    Public Class SyntaxEditor
        Inherits RichTextBox

        Private ReadOnly m_ActiveView As EditorView
        Private m_Snapshot As TextSnapshot
        Private m_ParseData As IParseData
        Private m_Colouring As Boolean

        Public Event ParseDataChanged As EventHandler

        Public Sub New()
            m_ActiveView = New EditorView(Me)
            Me.DetectUrls = False
            Me.HideSelection = False
            Me.HighlightingStyleRegistry = AmbientHighlightingStyleRegistry.Instance
        End Sub

        Public ReadOnly Property ActiveView As EditorView
            Get
                Return m_ActiveView
            End Get
        End Property

        Public Property Lexer As ILexer
        Public Property Parser As IParser
        Public Property HighlightingStyleRegistry As IHighlightingStyleRegistry

        ''' <summary>The text as last lexed.</summary>
        Public ReadOnly Property CurrentSnapshot As TextSnapshot
            Get
                If m_Snapshot Is Nothing Then m_Snapshot = New TextSnapshot(Me.Text, Me.Lexer)
                Return m_Snapshot
            End Get
        End Property

        ''' <summary>What the parser returned for the current text.</summary>
        Public ReadOnly Property ParseData As IParseData
            Get
                Return m_ParseData
            End Get
        End Property

        Protected Overrides Sub OnTextChanged(e As EventArgs)
            If m_Colouring Then Return
            Me.Reparse()
            MyBase.OnTextChanged(e)
        End Sub

        ''' <summary>Lexes and parses the text again and colours its tokens.</summary>
        Public Sub Reparse()
            m_Snapshot = New TextSnapshot(Me.Text, Me.Lexer)
            If Me.Parser IsNot Nothing Then
                m_ParseData = Me.Parser.Parse(New ParseRequest(m_Snapshot))
                RaiseEvent ParseDataChanged(Me, EventArgs.Empty)
            End If
            Me.Colour()
        End Sub

        Private Sub Colour()
            If Me.Lexer Is Nothing OrElse Me.HighlightingStyleRegistry Is Nothing OrElse Me.TextLength = 0 Then Return
            m_Colouring = True
            Dim selectionStart As Integer = Me.SelectionStart
            Dim selectionLength As Integer = Me.SelectionLength
            Try
                Me.SelectAll()
                Me.SelectionColor = Me.ForeColor
                For Each token As IToken In m_Snapshot.Tokens
                    Dim lexerToken As LexerToken = TryCast(token, LexerToken)
                    If lexerToken Is Nothing Then Continue For
                    Dim style As IHighlightingStyle = Me.HighlightingStyleRegistry.GetStyle(lexerToken.ClassificationType)
                    If style Is Nothing Then Continue For
                    Dim foreground As System.Windows.Media.SolidColorBrush = TryCast(style.Foreground, System.Windows.Media.SolidColorBrush)
                    Dim background As System.Windows.Media.SolidColorBrush = TryCast(style.Background, System.Windows.Media.SolidColorBrush)
                    If foreground Is Nothing AndAlso background Is Nothing Then Continue For
                    Me.Select(token.StartOffset, token.Length)
                    If foreground IsNot Nothing Then Me.SelectionColor = Color.FromArgb(foreground.Color.A, foreground.Color.R, foreground.Color.G, foreground.Color.B)
                    If background IsNot Nothing Then Me.SelectionBackColor = Color.FromArgb(background.Color.A, background.Color.R, background.Color.G, background.Color.B)
                Next
            Finally
                Me.Select(selectionStart, selectionLength)
                m_Colouring = False
            End Try
        End Sub

        ''' <summary>The identifier characters (with dots) just before the caret.</summary>
        Public Function WordBeforeCaret() As String
            Dim start As Integer = Me.WordStartBeforeCaret()
            Return Me.Text.Substring(start, Me.SelectionStart - start)
        End Function

        Private Function WordStartBeforeCaret() As Integer
            Dim start As Integer = Math.Min(Me.SelectionStart, Me.TextLength)
            While start > 0 AndAlso (Char.IsLetterOrDigit(Me.Text(start - 1)) OrElse Me.Text(start - 1) = "_"c)
                start -= 1
            End While
            Return start
        End Function

        Public Sub ReplaceWordBeforeCaret(text As String)
            Dim start As Integer = Me.WordStartBeforeCaret()
            Me.Select(start, Me.SelectionStart + Me.SelectionLength - start)
            Me.SelectedText = text
        End Sub
    End Class

End Namespace
