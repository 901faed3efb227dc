' Provides a percent-style text encoding and the lexicon key format. DG5.ToText writes text as
' UTF-8 bytes, keeping letters, digits and a few symbols as they are, using '+' for space and %XX
' for every other byte, and FromText reverses this. Gfx builds keys of the form $[name]$ and
' checks that a string has that shape.
Imports System.Text

Namespace Lexicon.Encoding
    Public NotInheritable Class DG5

        Public Shared Function FromText(ByVal value As String) As String
            Dim res As New List(Of Byte)

            ' '+' becomes a space before splitting, so a literal plus must arrive as %2B, which is
            ' how ToText writes it.
            Dim parts() As String = value.Replace("+", " ").Split("%"c)

            'First part is easy as is (eg: soi(se)=>so::).
            If parts(0).Length > 0 Then
                res.AddRange(System.Text.Encoding.UTF8.GetBytes(parts(0)))
            End If

            'Then each parts begin by value to convert and possibly follow by normal text as stated by the 'encoding' definition (eg: %C3%A8 or even %C3id)
            For i As Integer = 1 To parts.Length - 1
                res.Add(CByte(Convert.ToInt32(parts(i).Substring(0, 2), 16)))
                If parts(i).Length > 2 Then
                    res.AddRange(System.Text.Encoding.UTF8.GetBytes(parts(i).Substring(2)))
                End If
            Next

            Return System.Text.Encoding.UTF8.GetString(res.ToArray())
        End Function
        ' FromText

        Public Shared Function FromTexts(ByVal value() As String) As String()
            Dim retVal(value.Length - 1) As String
            For index As Integer = 0 To value.Length - 1
                retVal(index) = FromText(value(index))
            Next
            Return retVal
        End Function
        ' FromTexts

        Public Shared Function ToText(ByVal value As String) As String
            Dim retVal As String = String.Empty

            Dim bytes As Byte() = System.Text.Encoding.UTF8.GetBytes(value)

            For i As Integer = 0 To bytes.Length - 1
                Dim c As Byte = bytes(i)
                If c >= Asc("0"c) AndAlso c <= Asc("9"c) _
                  OrElse c >= Asc("a"c) AndAlso c <= Asc("z"c) _
                  OrElse c >= Asc("A"c) AndAlso c <= Asc("Z"c) _
                  OrElse c = Asc("*"c) OrElse c = Asc("_"c) OrElse c = Asc("-"c) OrElse c = Asc("."c) Then

                    retVal &= CStr(Chr(bytes(i)))

                ElseIf c = Asc(" "c) Then

                    retVal &= "+"

                Else

                    ' Each UTF-8 byte is written separately as two upper-case hex digits, so "é"
                    ' becomes "%C3%A9".
                    retVal &= "%" & bytes(i).ToString("X2")

                End If

            Next

            Return retVal
        End Function
        ' ToText

    End Class

    Public NotInheritable Class Gfx
        Public Const ReplacingSpaceChar As Char = "_"c
        Public Const KeyPrefix As String = "$["
        Public Const KeySuffix As String = "]$"

        Public Shared Function GetLexiconKey(ByVal value As String) As String
            ' Only spaces are trimmed, then inner spaces become '_', so " Room temp " gives
            ' "$[Room_temp]$".
            Return String.Format("{0}{1}{2}", KeyPrefix, value.Trim(" "c).Replace(" "c, ReplacingSpaceChar), KeySuffix)
        End Function

        Public Shared Function IsValidKey(ByVal value As String) As Boolean
            ' The length check rejects "$[]$", which has the prefix and suffix but no name between
            ' them.
            Return Not String.IsNullOrEmpty(value) _
                AndAlso value.StartsWith(KeyPrefix) _
                AndAlso value.EndsWith(KeySuffix) _
                AndAlso value.Length > (KeyPrefix.Length + KeySuffix.Length)
        End Function
    End Class
End Namespace
