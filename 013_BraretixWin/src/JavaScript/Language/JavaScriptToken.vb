' Wraps a lexer token taken from a snapshot reader, keeps its text, and forwards every IToken
' member to the wrapped token. It adds analysis state on top: links to neighbouring tokens,
' classification flags, a block scope id and a QuickInfo provider. The links and flags are plain
' settable properties, so other code must fill them in. GetMultiDottedKey and isLocalVar give
' meaningful results only after that. JavaScriptTokenComparer lets collections treat tokens as
' equal by key, by text or by hash code.
Imports System.ComponentModel
Imports ActiproSoftware.Text
Imports ActiproSoftware.Text.Lexing
Imports ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt.Implementation

Namespace JavaScript.Language

    Public Class JavaScriptToken : Implements IToken

        ''' <summary>
        ''' Type inferred for a value assigned to the token; undefined is what AssignedType holds
        ''' until something sets it.
        ''' </summary>
        Public Enum TokenTypeAssignation

            undefined
            Array
            [Boolean]
            [Date]
            Number
            [String]

        End Enum


        ''' <summary>
        ''' The reader's current token at construction; the IToken members delegate to it, so
        ''' setting Length or StartOffset here changes the wrapped token too.
        ''' </summary>
        Private m_Token As IToken
        Private m_Text As String

        Public ReadOnly Property TokenText As String
            Get
                Return Me.m_Text
            End Get
        End Property

        ''' <summary>
        ''' GetMultiDottedKey walks PreviousToken backwards, so these links must be set before it is
        ''' called.
        ''' </summary>
        Private m_PreviousToken As JavaScriptToken = Nothing
        Public Property PreviousToken As JavaScriptToken
            Get
                Return Me.m_PreviousToken
            End Get
            Set(value As JavaScriptToken)
                Me.m_PreviousToken = value
            End Set
        End Property

        Private m_NextToken As JavaScriptToken = Nothing
        Public Property NextToken As JavaScriptToken
            Get
                Return Me.m_NextToken
            End Get
            Set(value As JavaScriptToken)
                Me.m_NextToken = value
            End Set
        End Property

        Public Property Assigns As Boolean = False
        Public Property AssignedType As TokenTypeAssignation = TokenTypeAssignation.undefined
        Public Property BlockScopeId As Integer = 0

        Public ReadOnly Property BlockScopedKey As String
            Get
                ' Appends the scope id padded to six digits, so text "count" in scope 12 gives
                ' "count000012". The same name in different blocks therefore gets distinct keys.
                Return String.Format("{0}{1:000000}", Me.TokenText, Me.BlockScopeId)
            End Get
        End Property

        Public Property IsAtEnd As Boolean
        Public Property IsAtStart As Boolean
        Public Property isFunction As Boolean
        Public Property isFunctionDeclaration As Boolean
        Public Property isLiteral As Boolean
        Public ReadOnly Property isLocalVar As Boolean
            Get
                ' A token left in the default scope 0 is never local, even when isVariable is set.
                Return Me.isVariable And Me.BlockScopeId > 0
            End Get
        End Property
        Public Property isMember As Boolean
        Public Property isNumber As Boolean

        Public ReadOnly Property isNumericConvertible As Boolean
            Get
                ' Strips leading and trailing double and single quotes before IsNumeric, so a
                ' literal written as '42' counts as convertible and 'abc' does not.
                Return IsNumeric(StringHelper.TrimCharacters(TokenText, {""""c, "'"c}))
            End Get
        End Property

        Public Property isOperator As Boolean
        Public Property isParameter As Boolean
        Public Property isString As Boolean
        Public Property isVariable As Boolean
        Public Property PGroupId As Integer


        ''' <summary>
        ''' Builds a dotted name by walking back from token, prepending the text of each preceding
        ''' Dot or Identifier token until another kind or the start of the chain is reached. For
        ''' tokens "a", "." and "b" with token = b, the walk first gives ".b" and then "a.b". The
        ''' starting token's own kind is not checked.
        ''' </summary>
        Public Shared Function GetMultiDottedKey(token As JavaScriptToken) As String

            Dim key As String = token.TokenText

            'dotted variable chain
            Dim parentToken As JavaScriptToken = token.PreviousToken

            Do While parentToken IsNot Nothing

                If parentToken.Key = "Dot" Or parentToken.Key = "Identifier" Then
                    key = parentToken.TokenText & key
                    parentToken = parentToken.PreviousToken
                Else
                    'end of variable chain found
                    Exit Do
                End If

            Loop

            Return key

        End Function


        Public Property QuickInfo As HtmlContentProvider

        ''' <summary>
        ''' Reads reader.Token and reader.TokenText once, so the wrapper keeps the reader's position
        ''' at that moment; moving the reader afterwards doesn't change it.
        ''' </summary>
        Public Sub New(reader As ITextSnapshotReader)
            Me.m_Token = reader.Token
            Me.m_Text = reader.TokenText
        End Sub

        Public Overloads Function Contains(position As TextPosition) As Boolean Implements IToken.Contains
            Return Me.m_Token.Contains(position)
        End Function

        Public Overloads Function Contains(offset As Integer) As Boolean Implements IToken.Contains
            Return Me.m_Token.Contains(offset)
        End Function

        Public Overloads Function ToString() As String
            ' Doubled braces are literal braces in String.Format, giving for example
            ' {JavaScriptToken: key="Identifier", text="x"}.
            Return String.Format("{{JavaScriptToken: key=""{0}"", text=""{1}""}}", Me.m_Token.Key, Me.m_Text)
        End Function

        '<IToken Members>

        Public ReadOnly Property EndOffset As Integer Implements IToken.EndOffset
            Get
                Return m_Token.EndOffset
            End Get
        End Property

        Public ReadOnly Property EndPosition As TextPosition Implements IToken.EndPosition
            Get
                Return m_Token.EndPosition
            End Get
        End Property

        Public ReadOnly Property Id As Integer Implements IToken.Id
            Get
                Return m_Token.Id
            End Get
        End Property

        Public ReadOnly Property Key As String Implements IToken.Key
            Get
                Return m_Token.Key
            End Get
        End Property

        Public Property Length As Integer Implements IToken.Length
            Get
                Return m_Token.Length
            End Get
            Set(value As Integer)
                m_Token.Length = value
            End Set
        End Property

        Public ReadOnly Property LexicalStateId As Integer Implements IToken.LexicalStateId
            Get
                Return m_Token.LexicalStateId
            End Get
        End Property

        Public ReadOnly Property PositionRange As TextPositionRange Implements IToken.PositionRange
            Get
                Return m_Token.PositionRange
            End Get
        End Property

        Public Property StartOffset As Integer Implements IToken.StartOffset
            Get
                Return m_Token.StartOffset
            End Get
            Set(value As Integer)
                m_Token.StartOffset = value
            End Set
        End Property

        Public ReadOnly Property StartPosition As TextPosition Implements IToken.StartPosition
            Get
                Return m_Token.StartPosition
            End Get
        End Property

        Public ReadOnly Property TextRange As TextRange Implements IToken.TextRange
            Get
                Return m_Token.TextRange
            End Get
        End Property

    End Class

End Namespace

Namespace JavaScript.Language

    Public Class JavaScriptTokenComparer
        Implements IEqualityComparer(Of JavaScriptToken)

        ''' <summary>
        ''' Values are 0, 1 and 2, and Equals tests them as bits, so the combined Key Or Text value
        ''' 3 arises only by converting an integer to the enum.
        ''' </summary>
        Public Enum JavaScriptTokenMatchMask
            HashCode
            Key
            Text
        End Enum

        Private m_Match As JavaScriptTokenMatchMask = JavaScriptTokenMatchMask.HashCode

        Public Sub New(match As JavaScriptTokenMatchMask)
            Me.m_Match = match
        End Sub

        Public Function Equals(x As JavaScriptToken, y As JavaScriptToken) As Boolean Implements IEqualityComparer(Of JavaScriptToken).Equals
            ' Mask 3 compares both key and text. Key (1) passes only the second test, and Text (2)
            ' only the third, since 2 And 1 is 0. HashCode (0) fails every test and falls through
            ' to the last branch.
            If (Me.m_Match And (JavaScriptTokenMatchMask.Key Or JavaScriptTokenMatchMask.Text)) = (JavaScriptTokenMatchMask.Key Or JavaScriptTokenMatchMask.Text) Then
                Return x.Key = y.Key AndAlso x.TokenText = y.TokenText
            ElseIf Me.m_Match And JavaScriptTokenMatchMask.Key Then
                Return x.Key = y.Key
            ElseIf Me.m_Match And JavaScriptTokenMatchMask.Text Then
                Return x.TokenText = y.TokenText
            Else
                ' Uses the tokens' own GetHashCode, which JavaScriptToken inherits from Object,
                ' not the comparer's method below.
                Return x.GetHashCode = y.GetHashCode
            End If
        End Function

        Public Function GetHashCode(obj As JavaScriptToken) As Integer Implements IEqualityComparer(Of JavaScriptToken).GetHashCode
            ' Returns 1 for every token, so hashed collections such as HashSet or Dictionary place
            ' all tokens in one bucket and decide equality by Equals alone, whatever the mask.
            Return 1
        End Function

    End Class

End Namespace
