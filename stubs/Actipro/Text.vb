' Stand-in for Actipro SyntaxEditor's text model (ActiproSoftware.Text, .Text.Implementation,
' .Text.Parsing): a snapshot of the document text read token by token through the lexer the
' code supplies, positions and ranges, classification types and the parser contract.
Imports ActiproSoftware.Text.Lexing

Namespace ActiproSoftware.Text

    Public Enum CaseSensitivity
        Sensitive
        Insensitive
        AutoCorrect
    End Enum

    Public Interface IClassificationType
        ReadOnly Property Key As String
        ReadOnly Property Description As String
    End Interface

    Public Interface IExampleTextProvider
        ReadOnly Property ExampleText As String
    End Interface

    Public Structure TextPosition
        Public ReadOnly Line As Integer
        Public ReadOnly Character As Integer
        Public Sub New(line As Integer, character As Integer)
            Me.Line = line
            Me.Character = character
        End Sub
    End Structure

    Public Structure TextRange
        Public ReadOnly StartOffset As Integer
        Public ReadOnly EndOffset As Integer
        Public Sub New(startOffset As Integer, endOffset As Integer)
            Me.StartOffset = startOffset
            Me.EndOffset = endOffset
        End Sub
    End Structure

    Public Structure TextPositionRange
        Public ReadOnly StartPosition As TextPosition
        Public ReadOnly EndPosition As TextPosition
        Public Sub New(startPosition As TextPosition, endPosition As TextPosition)
            Me.StartPosition = startPosition
            Me.EndPosition = endPosition
        End Sub
    End Structure

    ''' <summary>The document text at one moment, with its tokens as the lexer gives them.</summary>
    Public Interface ITextSnapshot
        ReadOnly Property Text As String
        Function GetReader(offset As Integer) As ITextSnapshotReader
    End Interface

    ''' <summary>Reads the snapshot's tokens in order; Token and PeekToken give the one ReadToken reads next.</summary>
    Public Interface ITextSnapshotReader
        ReadOnly Property Token As IToken
        ReadOnly Property TokenText As String
        ReadOnly Property IsAtSnapshotEnd As Boolean
        Function PeekToken() As IToken
        Function ReadToken() As IToken
    End Interface

    Public Class TextSnapshot
        Implements ITextSnapshot

        Private ReadOnly m_Text As String
        Private ReadOnly m_Lexer As ILexer
        Private m_Tokens As List(Of IToken)

        Public Sub New(text As String, lexer As ILexer)
            m_Text = If(text, String.Empty)
            m_Lexer = lexer
        End Sub

        Public ReadOnly Property Text As String Implements ITextSnapshot.Text
            Get
                Return m_Text
            End Get
        End Property

        Public ReadOnly Property Tokens As List(Of IToken)
            Get
                If m_Tokens Is Nothing Then
                    m_Tokens = If(m_Lexer Is Nothing, New List(Of IToken), m_Lexer.Tokenize(m_Text))
                End If
                Return m_Tokens
            End Get
        End Property

        Public Function GetReader(offset As Integer) As ITextSnapshotReader Implements ITextSnapshot.GetReader
            Return New Reader(Me, offset)
        End Function

        Private Class Reader
            Implements ITextSnapshotReader

            Private ReadOnly m_Snapshot As TextSnapshot
            Private m_Index As Integer

            Public Sub New(snapshot As TextSnapshot, offset As Integer)
                m_Snapshot = snapshot
                While m_Index < snapshot.Tokens.Count AndAlso snapshot.Tokens(m_Index).EndOffset <= offset
                    m_Index += 1
                End While
            End Sub

            Public ReadOnly Property Token As IToken Implements ITextSnapshotReader.Token
                Get
                    Return If(m_Index < m_Snapshot.Tokens.Count, m_Snapshot.Tokens(m_Index), Nothing)
                End Get
            End Property

            Public ReadOnly Property TokenText As String Implements ITextSnapshotReader.TokenText
                Get
                    Dim t As IToken = Me.Token
                    If t Is Nothing Then Return String.Empty
                    Return m_Snapshot.Text.Substring(t.StartOffset, t.Length)
                End Get
            End Property

            Public ReadOnly Property IsAtSnapshotEnd As Boolean Implements ITextSnapshotReader.IsAtSnapshotEnd
                Get
                    Return m_Index >= m_Snapshot.Tokens.Count
                End Get
            End Property

            Public Function PeekToken() As IToken Implements ITextSnapshotReader.PeekToken
                Return Me.Token
            End Function

            Public Function ReadToken() As IToken Implements ITextSnapshotReader.ReadToken
                Dim t As IToken = Me.Token
                If t IsNot Nothing Then m_Index += 1
                Return t
            End Function
        End Class
    End Class

End Namespace

Namespace ActiproSoftware.Text.Implementation

    Public Class ClassificationType
        Implements IClassificationType

        Private ReadOnly m_Key As String
        Private ReadOnly m_Description As String

        Public Sub New(key As String, description As String)
            m_Key = key
            m_Description = description
        End Sub

        Public ReadOnly Property Key As String Implements IClassificationType.Key
            Get
                Return m_Key
            End Get
        End Property

        Public ReadOnly Property Description As String Implements IClassificationType.Description
            Get
                Return m_Description
            End Get
        End Property
    End Class

End Namespace

Namespace ActiproSoftware.Text.Utility
    Friend Module UtilityNamespace
    End Module
End Namespace

Namespace ActiproSoftware.Text.Parsing

    ''' <summary>Marks what a parser returns.</summary>
    Public Interface IParseData
    End Interface

    Public Interface IParseRequest
        ReadOnly Property Snapshot As ITextSnapshot
    End Interface

    Public Interface IParser
        ReadOnly Property Key As String
        Function Parse(request As IParseRequest) As IParseData
    End Interface

    Public Class ParseRequest
        Implements IParseRequest

        Private ReadOnly m_Snapshot As ITextSnapshot

        Public Sub New(snapshot As ITextSnapshot)
            m_Snapshot = snapshot
        End Sub

        Public ReadOnly Property Snapshot As ITextSnapshot Implements IParseRequest.Snapshot
            Get
                Return m_Snapshot
            End Get
        End Property
    End Class

End Namespace
