' Escapes and unescapes query text and formats identifiers and indexers. Escaping puts '^' before
' each reserved character, and unescaping removes it. A strong identifier is the escaped text
' alone, and a weak one is the escaped text inside double quotes. Indexers wrap either form in
' square brackets, so FormatWeakIndexer("a/b") gives ["a^/b"].
Namespace Queries

    Public Class QueryFormatingHelper

        Public Const EscapeCharacter As Char = "^"c
        ''' <summary>
        ''' The escape character is itself reserved, so a literal '^' becomes '^^' and unescaping
        ''' stays unambiguous.
        ''' </summary>
        Public Shared ReadOnly ReservedCharacters() As Char = New Char() {EscapeCharacter, "/"c, "["c, "]"c, "|"c, ":"c, """"c}

        ''' <summary>
        ''' Empty input gives an empty string. A quote inside an identifier is escaped too, so x"y
        ''' becomes x^"y.
        ''' </summary>
        Public Shared Function EscapeReservedCharacters(ByVal query As String) As String
            Dim escapedQuery As New System.Text.StringBuilder(query.Length)
            Dim c As Char
            For i As Integer = 0 To query.Length - 1
                c = query(i)
                If ReservedCharacters.Contains(c) Then
                    escapedQuery.Append(EscapeCharacter)
                End If
                escapedQuery.Append(c)
            Next
            Return escapedQuery.ToString
        End Function

        ''' <summary>
        ''' Reads from the end towards the start and drops one '^' that comes just before a reserved
        ''' character. "a^/b" gives "a/b", and "^^^/" gives "^/".
        ''' </summary>
        Public Shared Function UnescapeReservedCharacters(ByVal escapedQuery As String) As String
            Dim index As Integer = escapedQuery.Length
            Dim query As New System.Text.StringBuilder(index)
            Dim c As Char
            While index > 0
                index -= 1
                c = escapedQuery(index)
                query.Insert(0, c)
                ' Skipping the escape here keeps it from being read again as a character of its
                ' own on the next pass.
                If ReservedCharacters.Contains(c) AndAlso index > 0 AndAlso escapedQuery(index - 1) = EscapeCharacter Then
                    index -= 1
                End If
            End While

            Return query.ToString
        End Function

        Public Shared Function FormatIdentifier(ByVal identifier As QueryIdentifierInfo) As String
            Select Case identifier.RepresentationMode
                Case QueryRepresentation.Strong
                    Return FormatStrongIdentifier(identifier.Value)
                Case QueryRepresentation.Weak
                    Return FormatWeakIdentifier(identifier.Value)
                ' Any mode other than Strong or Weak throws instead of returning text.
                Case Else
                    Throw New System.InvalidOperationException(String.Format("Unsuported QueryRepresentation of {0}", identifier.RepresentationMode.ToString))
            End Select
        End Function

        Public Shared Function FormatStrongIdentifier(ByVal identifier As String) As String
            Return EscapeReservedCharacters(identifier)
        End Function

        Public Shared Function FormatWeakIdentifier(ByVal identifier As String)
            Return String.Format("""{0}""", EscapeReservedCharacters(identifier))
        End Function

        Public Shared Function FormatIndexer(ByVal index As QueryIdentifierInfo) As String
            Select Case index.RepresentationMode
                Case QueryRepresentation.Strong
                    Return FormatStrongIndexer(index.Value)
                Case QueryRepresentation.Weak
                    Return FormatWeakIndexer(index.Value)
                Case Else
                    Throw New System.InvalidOperationException(String.Format("Unsuported QueryRepresentation of {0}", index.RepresentationMode.ToString))
            End Select
        End Function

        Public Shared Function FormatStrongIndexer(ByVal index As String) As String
            Return String.Format("[{0}]", FormatStrongIdentifier(index))
        End Function

        Public Shared Function FormatWeakIndexer(ByVal index As String) As String
            Return String.Format("[{0}]", FormatWeakIdentifier(index))
        End Function

    End Class

End Namespace
