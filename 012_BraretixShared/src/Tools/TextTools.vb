Imports System.Text.RegularExpressions
Imports System.Globalization

Namespace Tools

	''' <summary>
	''' Provides conversion and cleaning utilities to handle piece of text
	''' </summary>
	Public NotInheritable Class TextTools


		Private Sub New()

		End Sub

		Public Shared Function ToUserFriendlyText(ByVal str As String) As String
			Return TextTools.ToUserFriendlyText(str, True)
		End Function

		Public Shared Function ToUserFriendlyText(ByVal str As String,
																							ByVal capitalizeWords As Boolean) As String

			If (String.IsNullOrEmpty(str)) Then
				Return String.Empty
			End If

			' Splits after runs of capitals or digits, before a capital that starts a lowercase
			' run, and at '.', '_', '/' and '\'. Runs of spaces are then collapsed. Examples:
			' "maxValue" becomes "max Value" and "HTTPServer" becomes "HTTP Server".
			str = Regex.Replace(Regex.Replace(str, "([\p{Lu}0-9]*)(?:(?:[._/\\])|(\p{Lu})(?!\p{Lu})|$)", " $1 $2"), "\s+", " ")
			str = str.Trim()

			' Input made only of separators, such as "_", is empty at this point.
			If (String.IsNullOrEmpty(str)) Then
				Return str
			End If

			If capitalizeWords Then
				' Invariant title casing lowercases the rest of mixed-case words but keeps
				' all-capital words such as HTTP.
				Return CultureInfo.InvariantCulture.TextInfo.ToTitleCase(str.Trim())
			Else
				' Only the first letter of the first word is raised and later words are fully
				' lowercased. Example: "maxValue" gives "Max value".
				Dim parts As String() = str.Split(" ".ToCharArray(), StringSplitOptions.RemoveEmptyEntries)
				str = Char.ToUpper(parts(0)(0)) & parts(0).Substring(1)

				For i As Integer = 1 To parts.Length - 1
					str &= " " & parts(i).ToLower()
				Next
			End If

			Return str

		End Function

		''' <summary>
		''' Zero means split into lines without wrapping.
		''' </summary>
		Public Shared Function WrapText(ByVal text As String) As List(Of String)
			Return TextTools.WrapText(text, 0)
		End Function

		''' <summary>
		''' Provides a way to ensure that text is enclosed in a maximum line length
		''' </summary>
		''' <param name="text">the text string to format</param>
		''' <param name="maxLineLength">the maximum number of characters in the line</param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Shared Function WrapText(ByVal text As String, _
																		ByVal maxLineLength As Integer) As List(Of String)

			' text must not be Nothing, because Length is read before any other check.
			If (text.Length = 0) Then
				Return New List(Of String)
			End If

			'/* CLEAR CONTENT IF NECESSARY */
			text = text.Replace(ControlChars.CrLf, vbLf)
			' CRLF, LFCR and a lone CR all become LF, so each line break gives exactly one split.
			' Empty lines are kept.
			text = text.Replace(ControlChars.Lf & ControlChars.Cr, vbLf)
			text = text.Replace(ControlChars.Cr, vbLf)

			Dim textList As New List(Of String)(text.Split(vbLf.ToCharArray()))

			If maxLineLength > 0 Then

				Dim i As Integer = 0
				While i < textList.Count
					Dim textItem As String = textList(i)

					If textItem.Length > maxLineLength Then
						Dim headText As String
						Dim tailText As String

						' The backward search starts at index maxLineLength - 2, so a head ending
						' in its break character is at most maxLineLength - 1 long. maxLineLength
						' must be at least 2, because LastIndexOfAny rejects a start index of -1.
						Dim endOfHeadPosition As Integer =
									textItem.LastIndexOfAny({" "c, "-"c}, maxLineLength - 2)

						' A break at index 0, or no break at all, forces a hard cut at
						' maxLineLength. Example: with max 10, "alpha beta gamma" becomes "alpha "
						' and "beta gamma".
						If endOfHeadPosition > 0 Then
							endOfHeadPosition += 1
						Else
							endOfHeadPosition = maxLineLength
						End If

						headText = textItem.Substring(0, endOfHeadPosition)
						tailText = textItem.Substring(endOfHeadPosition)
						textList(i) = headText
						' The tail is checked on the next pass, so one long line is cut
						' repeatedly.
						textList.Insert(i + 1, tailText)
					End If
					i += 1
				End While
			End If

			Return textList

		End Function

		''' <summary>
		''' Provides a way to position a string in relation to a given ength
		''' </summary>
		''' <param name="text">the string to position</param>
		''' <param name="length">the length of the line where text will be justified in</param>
		''' <param name="justify">the value to position the text</param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Shared Function JustifyText(ByVal text As String,
																		ByVal length As Integer,
																		ByVal justify As TextJustification) As String

			Dim finalText As String = String.Empty

			Select Case justify

				Case TextJustification.Left
					' Alignment pads but never truncates, so text longer than length comes back
					' unchanged.
					finalText = String.Format("{0,-" & length & "}", text)

				Case TextJustification.Right
					finalText = String.Format("{0," & length & "}", text)

				Case TextJustification.Center
					' Example: length 10 and "abc" give 13 / 2 = 6.5, formatted as 7. The result
					' has 4 leading and 3 trailing spaces.
					finalText = String.Format("{0," & ((length + text.Length) / 2).ToString("F0") & "}", text)
					finalText = String.Format("{0,-" & length & "}", finalText)

			End Select

			Return finalText

		End Function

		''' <summary>
		''' Ensures that there is a clean way to deal with the definitions of the same item in different forms of writtings
		''' </summary>
		''' <param name="nameToSummarize"></param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Shared Function SummarizeName(ByVal nameToSummarize As String) As String

			' Keeps only capitals and digits. Example: "Air Handling Unit-2" gives "AHU2". Nothing
			' throws.
			Dim nameParts As String() = nameToSummarize.Split(" "c, "-"c)
			Dim summaryName As String = String.Empty

			For Each namePart As String In nameParts

				For i As Integer = 0 To namePart.Length - 1
					Dim c As Char = namePart(i)

					If (Char.IsUpper(c)) OrElse Char.IsNumber(c) Then summaryName &= c
				Next
			Next

			Return summaryName

		End Function

		''' <summary>
		''' Matches text against a pattern with the VB Like rules (* ? # [..]).
		''' </summary>
		Public Shared Function IsTextLike(ByVal text As String, ByVal pattern As String) As Boolean
			Return text Like pattern
		End Function

	End Class
End Namespace
