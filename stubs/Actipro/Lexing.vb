' Stand-in for Actipro SyntaxEditor's lexing (ActiproSoftware.Text.Lexing and
' .Text.Lexing.Implementation): tokens, and the dynamic lexer whose lexical states, scopes and
' explicit/regex pattern groups the code fills, run over the document text.
Imports System.Collections.ObjectModel
Imports System.Text.RegularExpressions

Namespace ActiproSoftware.Text.Lexing

    Public Interface IToken
        Function Contains(position As TextPosition) As Boolean
        Function Contains(offset As Integer) As Boolean
        ReadOnly Property EndOffset As Integer
        ReadOnly Property EndPosition As TextPosition
        ReadOnly Property Id As Integer
        ReadOnly Property Key As String
        Property Length As Integer
        ReadOnly Property LexicalStateId As Integer
        ReadOnly Property PositionRange As TextPositionRange
        Property StartOffset As Integer
        ReadOnly Property StartPosition As TextPosition
        ReadOnly Property TextRange As TextRange
    End Interface

    Public Interface ILexer
        ''' <summary>Splits the text into tokens that cover it from start to end.</summary>
        Function Tokenize(text As String) As List(Of IToken)
    End Interface

    ''' <summary>A token the lexer made, with the classification its pattern group gives.</summary>
    Public Class LexerToken
        Implements IToken

        Private ReadOnly m_LineStarts As List(Of Integer)

        Public Sub New(id As Integer, key As String, lexicalStateId As Integer, startOffset As Integer, length As Integer, classificationType As IClassificationType, lineStarts As List(Of Integer))
            Me.Id = id
            Me.Key = key
            Me.LexicalStateId = lexicalStateId
            Me.StartOffset = startOffset
            Me.Length = length
            Me.ClassificationType = classificationType
            m_LineStarts = lineStarts
        End Sub

        Public ReadOnly Property ClassificationType As IClassificationType
        Public ReadOnly Property Id As Integer Implements IToken.Id
        Public ReadOnly Property Key As String Implements IToken.Key
        Public ReadOnly Property LexicalStateId As Integer Implements IToken.LexicalStateId
        Public Property StartOffset As Integer Implements IToken.StartOffset
        Public Property Length As Integer Implements IToken.Length

        Public ReadOnly Property EndOffset As Integer Implements IToken.EndOffset
            Get
                Return Me.StartOffset + Me.Length
            End Get
        End Property

        Private Function PositionOf(offset As Integer) As TextPosition
            Dim line As Integer = m_LineStarts.BinarySearch(offset)
            If line < 0 Then line = (Not line) - 1
            Return New TextPosition(line, offset - m_LineStarts(line))
        End Function

        Public ReadOnly Property StartPosition As TextPosition Implements IToken.StartPosition
            Get
                Return PositionOf(Me.StartOffset)
            End Get
        End Property

        Public ReadOnly Property EndPosition As TextPosition Implements IToken.EndPosition
            Get
                Return PositionOf(Me.EndOffset)
            End Get
        End Property

        Public ReadOnly Property PositionRange As TextPositionRange Implements IToken.PositionRange
            Get
                Return New TextPositionRange(Me.StartPosition, Me.EndPosition)
            End Get
        End Property

        Public ReadOnly Property TextRange As TextRange Implements IToken.TextRange
            Get
                Return New TextRange(Me.StartOffset, Me.EndOffset)
            End Get
        End Property

        Public Function Contains(offset As Integer) As Boolean Implements IToken.Contains
            Return offset >= Me.StartOffset AndAlso offset < Me.EndOffset
        End Function

        Public Function Contains(position As TextPosition) As Boolean Implements IToken.Contains
            Dim s As TextPosition = Me.StartPosition
            Dim e As TextPosition = Me.EndPosition
            Dim afterStart As Boolean = position.Line > s.Line OrElse (position.Line = s.Line AndAlso position.Character >= s.Character)
            Dim beforeEnd As Boolean = position.Line < e.Line OrElse (position.Line = e.Line AndAlso position.Character < e.Character)
            Return afterStart AndAlso beforeEnd
        End Function
    End Class

End Namespace

Namespace ActiproSoftware.Text.Lexing.Implementation

    Public Enum DynamicLexicalPatternType
        Explicit
        Regex
    End Enum

    Public Class DynamicLexicalPattern
        Public Sub New(pattern As String)
            Me.Pattern = pattern
        End Sub
        Public Property Pattern As String
    End Class

    ''' <summary>
    ''' Patterns of one token kind. Explicit patterns are literal text (longest tried first), regex
    ''' patterns may use the macros {Digit}, {HexDigit}, {Alpha}, {Word}, {NonWord},
    ''' {LineTerminatorWhitespace}, {Whitespace}, {LineTerminator}; white space in them is ignored.
    ''' </summary>
    Public Class DynamicLexicalPatternGroup

        Private m_Regex As Regex

        Public Sub New(type As DynamicLexicalPatternType, key As String, classificationType As IClassificationType)
            Me.PatternType = type
            Me.Key = key
            Me.ClassificationType = classificationType
        End Sub

        Public ReadOnly Property PatternType As DynamicLexicalPatternType
        Public ReadOnly Property Key As String
        Public ReadOnly Property ClassificationType As IClassificationType
        Public Property TokenId As Integer
        Public Property CaseSensitivity As CaseSensitivity = CaseSensitivity.Sensitive
        Public Property LookAheadPattern As String
        Public Property LookBehindPattern As String
        Public ReadOnly Property Patterns As New List(Of DynamicLexicalPattern)

        Private Shared Function ExpandMacros(pattern As String) As String
            Return pattern.Replace("{LineTerminatorWhitespace}", "\s").Replace("{LineTerminator}", "\n").Replace("{Whitespace}", "[ \t]") _
                          .Replace("{HexDigit}", "[0-9a-fA-F]").Replace("{Digit}", "[0-9]").Replace("{Alpha}", "\p{L}") _
                          .Replace("{NonWord}", "\W").Replace("{Word}", "\w")
        End Function

        ''' <summary>Length of the match starting at offset, or 0 when the group does not match there.</summary>
        Public Function Match(text As String, offset As Integer) As Integer
            If m_Regex Is Nothing Then
                Dim alternatives As IEnumerable(Of String)
                If Me.PatternType = DynamicLexicalPatternType.Explicit Then
                    alternatives = From p In Me.Patterns Order By p.Pattern.Length Descending Select Regex.Escape(p.Pattern)
                Else
                    alternatives = From p In Me.Patterns Select "(?:" & ExpandMacros(p.Pattern) & ")"
                End If
                Dim pattern As String = "\G"
                If Not String.IsNullOrEmpty(Me.LookBehindPattern) Then pattern &= "(?<=" & ExpandMacros(Me.LookBehindPattern) & ")"
                pattern &= "(?:" & String.Join("|", alternatives) & ")"
                If Not String.IsNullOrEmpty(Me.LookAheadPattern) Then pattern &= "(?=" & ExpandMacros(Me.LookAheadPattern) & ")"
                Dim options As RegexOptions = RegexOptions.IgnorePatternWhitespace Or RegexOptions.CultureInvariant
                ' Every setting other than Sensitive only makes the match ignore case here;
                ' SyntaxEditor's AutoCorrect setting also rewrites the matched text to the casing
                ' of the pattern.
                If Me.CaseSensitivity <> CaseSensitivity.Sensitive Then options = options Or RegexOptions.IgnoreCase
                m_Regex = New Regex(pattern, options)
            End If
            Dim m As Match = m_Regex.Match(text, offset)
            Return If(m.Success, m.Length, 0)
        End Function
    End Class

    Public Class DynamicLexicalScope
        Public Property StartLexicalPatternGroup As DynamicLexicalPatternGroup
        Public Property EndLexicalPatternGroup As DynamicLexicalPatternGroup
    End Class

    Public Class LexicalStateBase
        Public Property Id As Integer
        Public Property Key As String
        Public Property DefaultTokenId As Integer
        Public Property DefaultTokenKey As String
        Public Property DefaultClassificationType As IClassificationType
    End Class

    Public Class DynamicLexicalState
        Inherits LexicalStateBase

        Public Sub New(id As Integer, key As String)
            Me.Id = id
            Me.Key = key
            Me.DefaultTokenKey = key & "Text"
        End Sub

        Public ReadOnly Property ChildLexicalStates As New List(Of DynamicLexicalState)
        Public ReadOnly Property LexicalPatternGroups As New List(Of DynamicLexicalPatternGroup)
        Public ReadOnly Property LexicalScopes As New List(Of DynamicLexicalScope)
    End Class

    Public Class DynamicLexicalStateCollection
        Inherits KeyedCollection(Of String, DynamicLexicalState)
        Protected Overrides Function GetKeyForItem(item As DynamicLexicalState) As String
            Return item.Key
        End Function
    End Class

    ''' <summary>
    ''' Lexer built from lexical states. At each offset the current state's scope end is tried
    ''' first, then the scope starts of its child states, then its pattern groups in the order they
    ''' were added; the first that matches makes the token. Text nothing matches becomes the
    ''' state's default token.
    ''' </summary>
    Public Class DynamicLexer
        Implements ILexer

        Private ReadOnly m_LexicalStates As New DynamicLexicalStateCollection
        Private ReadOnly m_DefaultLexicalState As DynamicLexicalState

        Public Sub New()
            m_DefaultLexicalState = New DynamicLexicalState(0, "Default") With {.DefaultTokenKey = "Default"}
            m_LexicalStates.Add(m_DefaultLexicalState)
        End Sub

        Public ReadOnly Property LexicalStates As DynamicLexicalStateCollection
            Get
                Return m_LexicalStates
            End Get
        End Property

        Public ReadOnly Property DefaultLexicalState As DynamicLexicalState
            Get
                Return m_DefaultLexicalState
            End Get
        End Property

        ''' <summary>
        ''' The whole text is lexed again from the default state on every call; SyntaxEditor's
        ''' lexers work incrementally over snapshot ranges rather than through one call returning a
        ''' token list.
        ''' </summary>
        Public Function Tokenize(text As String) As List(Of IToken) Implements ILexer.Tokenize
            text = If(text, String.Empty)
            Dim lineStarts As New List(Of Integer) From {0}
            For i As Integer = 0 To text.Length - 1
                If text(i) = vbLf Then lineStarts.Add(i + 1)
            Next

            Dim tokens As New List(Of IToken)
            Dim states As New Stack(Of KeyValuePair(Of DynamicLexicalState, DynamicLexicalScope))
            states.Push(New KeyValuePair(Of DynamicLexicalState, DynamicLexicalScope)(m_DefaultLexicalState, Nothing))
            Dim offset As Integer = 0
            Dim length As Integer

            While offset < text.Length
                Dim state As DynamicLexicalState = states.Peek().Key
                Dim scope As DynamicLexicalScope = states.Peek().Value
                Dim classification As IClassificationType = state.DefaultClassificationType

                ' End of the current scope
                If scope IsNot Nothing AndAlso scope.EndLexicalPatternGroup IsNot Nothing Then
                    length = scope.EndLexicalPatternGroup.Match(text, offset)
                    If length > 0 Then
                        tokens.Add(New LexerToken(scope.EndLexicalPatternGroup.TokenId, scope.EndLexicalPatternGroup.Key, state.Id, offset, length, If(scope.EndLexicalPatternGroup.ClassificationType, classification), lineStarts))
                        offset += length
                        states.Pop()
                        Continue While
                    End If
                End If

                ' Start of a child state
                Dim entered As Boolean = False
                For Each child As DynamicLexicalState In state.ChildLexicalStates
                    For Each childScope As DynamicLexicalScope In child.LexicalScopes
                        If childScope.StartLexicalPatternGroup Is Nothing Then Continue For
                        length = childScope.StartLexicalPatternGroup.Match(text, offset)
                        If length > 0 Then
                            tokens.Add(New LexerToken(childScope.StartLexicalPatternGroup.TokenId, childScope.StartLexicalPatternGroup.Key, child.Id, offset, length, If(childScope.StartLexicalPatternGroup.ClassificationType, child.DefaultClassificationType), lineStarts))
                            offset += length
                            states.Push(New KeyValuePair(Of DynamicLexicalState, DynamicLexicalScope)(child, childScope))
                            entered = True
                            Exit For
                        End If
                    Next
                    If entered Then Exit For
                Next
                If entered Then Continue While

                ' Pattern groups of the state
                Dim matched As Boolean = False
                For Each group As DynamicLexicalPatternGroup In state.LexicalPatternGroups
                    length = group.Match(text, offset)
                    If length > 0 Then
                        tokens.Add(New LexerToken(group.TokenId, group.Key, state.Id, offset, length, If(group.ClassificationType, classification), lineStarts))
                        offset += length
                        matched = True
                        Exit For
                    End If
                Next
                If matched Then Continue While

                ' Default token, merged with a default token just before it
                Dim last As LexerToken = If(tokens.Count > 0, TryCast(tokens(tokens.Count - 1), LexerToken), Nothing)
                If last IsNot Nothing AndAlso last.Id = state.DefaultTokenId AndAlso last.Key = state.DefaultTokenKey AndAlso last.EndOffset = offset AndAlso last.LexicalStateId = state.Id Then
                    last.Length += 1
                Else
                    tokens.Add(New LexerToken(state.DefaultTokenId, state.DefaultTokenKey, state.Id, offset, 1, classification, lineStarts))
                End If
                offset += 1
            End While

            Return tokens
        End Function
    End Class

End Namespace
