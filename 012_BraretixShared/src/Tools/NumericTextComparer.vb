' Orders strings so that runs of digits compare by numeric value rather than character by
' character, through either the generic or the non-generic comparer interface. Compare walks both
' strings with separate positions, using PeekChar to inspect one character and PeekNumericChars to
' read a whole digit run. The two positions can drift apart because runs of different lengths are
' consumed in one step. The only state is the zero-padding flag, which is read on every digit run.
Imports System.Collections
Imports System.Collections.Generic
Imports System.Text

Namespace Tools
    ''' <summary>
    ''' Implements <see cref="IComparer"/> and <see cref="IComparer(Of String)"/> to take into account the numeric content of text strings being compared.
    ''' </summary>
    Public Class NumericTextComparer
        Implements IComparer(Of String)
        Implements IComparer

        Private _ConsiderZeroPaddingAsPlainText As Boolean = False

        ''' <summary>
        ''' When True, numeric groups with zero paddings are compared as plain text. E.G. 03 and 003 are two different entities. When False, they are equivalent and the tie-breaking would be that the smaller padding should come first (002, 003, 03, 3).
        ''' </summary>
        Public Property ConsiderZeroPaddingAsPlainText() As Boolean
            Get
                Return _ConsiderZeroPaddingAsPlainText
            End Get
            Set(ByVal value As Boolean)
                _ConsiderZeroPaddingAsPlainText = value
            End Set
        End Property

        ''' <summary>
        ''' Non-string objects go through ToString; a Nothing argument becomes a null string, which
        ''' the string overload sorts as empty.
        ''' </summary>
        Private Overloads Function Compare(ByVal obj1 As Object, ByVal obj2 As Object) As Integer Implements IComparer.Compare
            Dim text1 As String = If(obj1?.ToString(), Nothing)
            Dim text2 As String = If(obj2?.ToString(), Nothing)

            Return Compare(text1, text2)
        End Function

        Public Overloads Function Compare(ByVal text1 As String, ByVal text2 As String) As Integer Implements IComparer(Of String).Compare
            Dim isEmpty1 As Boolean = String.IsNullOrEmpty(text1)
            Dim isEmpty2 As Boolean = String.IsNullOrEmpty(text2)

            ' Null and empty are treated alike and sort before any non-empty text.
            If isEmpty1 AndAlso isEmpty2 Then
                Return 0
            End If

            If isEmpty1 AndAlso Not isEmpty2 Then
                Return -1
            End If

            If Not isEmpty1 AndAlso isEmpty2 Then
                Return 1
            End If

            Dim pos1 As Integer = 0
            Dim pos2 As Integer = 0
            Dim numChar1, numChar2 As Char

            Do
                Dim exists1 As Boolean = False
                Dim isNumeric1 As Boolean = False
                Dim exists2 As Boolean = False
                Dim isNumeric2 As Boolean = False
                Dim resultOfComparison As Integer

                exists1 = PeekChar(text1, pos1, numChar1, isNumeric1)
                exists2 = PeekChar(text2, pos2, numChar2, isNumeric2)

                ' When one string runs out while the other still has characters, the shorter one
                ' sorts first, so "ab" comes before "abc".
                If Not exists1 AndAlso exists2 Then Return -1
                If exists1 AndAlso Not exists2 Then Return 1
                If Not exists1 AndAlso Not exists2 Then Return 0

                ' Digit runs are compared as numbers. When ConsiderZeroPaddingAsPlainText is set,
                ' a run starting with '0' on either side is compared character by character
                ' instead, to its last digit. Char.IsDigit also accepts non-ASCII decimal digits.
                If isNumeric1 AndAlso isNumeric2 AndAlso (Not ConsiderZeroPaddingAsPlainText OrElse numChar1 <> "0"c AndAlso numChar2 <> "0"c AndAlso (pos1 = 0 OrElse Not Char.IsDigit(text1(pos1 - 1)))) Then
                    Dim numString1 As String = PeekNumericChars(text1, pos1)
                    Dim numString2 As String = PeekNumericChars(text2, pos2)
                    pos1 += numString1.Length
                    pos2 += numString2.Length
                    ' The shorter run is left-padded with zeros to a common length so that a
                    ' string comparison yields numeric order: for "file2" vs "file10", "02" is
                    ' compared with "10", and "file2" comes first.
                    Dim maxLen As Integer = Math.Max(numString1.Length, numString2.Length)
                    Dim padCount1 As Integer = maxLen - numString1.Length
                    Dim padCount2 As Integer = maxLen - numString2.Length
                    Dim padded1 As String = numString1.PadLeft(padCount1 + numString1.Length, "0"c)
                    Dim padded2 As String = numString2.PadLeft(padCount2 + numString2.Length, "0"c)
                    resultOfComparison = Comparer.Default.Compare(padded1, padded2)

                    If resultOfComparison <> 0 Then Return resultOfComparison

                    ' Runs with equal values that needed padding are tie-broken on the unpadded
                    ' runs, so more leading zeros sort first: "003" vs "03" pads to an equal
                    ' "003", then "003" is less than "03" at the second character.
                    If padCount1 <> 0 OrElse padCount2 <> 0 Then
                        resultOfComparison = Comparer.Default.Compare(numString1, numString2)

                        If resultOfComparison <> 0 Then Return resultOfComparison
                    End If

                    ' Both positions were already advanced past their runs, whose lengths may
                    ' differ.
                    Continue Do
                End If

                ' Non-digit characters, and digit runs excluded above, are ordered by character
                ' code, so the comparison is case-sensitive.
                If numChar1 < numChar2 Then Return -1
                If numChar1 > numChar2 Then Return 1

                pos1 += 1
                pos2 += 1
            Loop
        End Function

        Private Function PeekNumericChars(ByVal text As String, ByVal pos As Integer) As String
            Dim numericCharsBuilder As StringBuilder = New StringBuilder
            Dim currentChar As Char

            Do
                Dim isNumeric As Boolean = False

                ' Stops at the end of the text or at the first non-digit; pos is a local copy, so
                ' the caller advances its own position by the returned length.
                If Not PeekChar(text, pos, currentChar, isNumeric) OrElse Not isNumeric Then
                    Exit Do
                End If

                numericCharsBuilder.Append(currentChar)
                pos += 1
            Loop

            Return numericCharsBuilder.ToString
        End Function

        Private Function PeekChar(ByVal text As String, ByVal pos As Integer, ByRef peekedChar As Char, ByRef isNumeric As Boolean) As Boolean
            ' Past the end, False is returned and the ByRef outputs keep their previous values.
            If pos >= text.Length Then
                Return False
            End If

            peekedChar = text(pos)
            isNumeric = Char.IsDigit(peekedChar)

            Return True
        End Function
    End Class
End Namespace
