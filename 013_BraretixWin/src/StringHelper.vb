Module ProviderHelpers
    ''' <summary>
    ''' Quick-info HTML: the type label followed by the token text in bold blue. Tokens keyed
    ''' PrimaryStringText or AlternateStringText are shown inside double or single quotes, so
    ''' type String and text hi give String "hi" in the span.
    ''' </summary>
    Public Function GetHtmlContent(type As String, token As JavaScript.Language.JavaScriptToken) As ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt.Implementation.HtmlContentProvider
        Dim value As String = token.TokenText
        Select Case token.Key
            Case "PrimaryStringText"
                value = String.Format("""{0}""", value)
            Case "AlternateStringText"
                value = String.Format("'{0}'", value)
        End Select
        Dim info As String = String.Format("{0} <span style='color:Blue;font-weight:bold'>{1}</span>", type, value)
        Return New ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt.Implementation.HtmlContentProvider(info)
    End Function
    Public Function GetHtmlContent(type As String, name As String) As ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt.Implementation.HtmlContentProvider
        Dim info As String = String.Format("{0} <span style='color:Blue;font-weight:bold'>{1}</span>", type, name)
        Return New ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt.Implementation.HtmlContentProvider(info)
    End Function
End Module

Public Module StringHelper

    ''' <summary>
    ''' Removes the specified characters from the text.
    ''' </summary>
    ''' <param name="text"></param>
    ''' <param name="chr"></param>
    ''' <remarks>chr must not equal the first or last char of any other character removed with this method. i.e. TrimCharacters("""Hello""", ["""].ToArray) will not work as the first " removes the start of innerdoublequotes plus the end doubleqoute too. This will result in an invalid javascript string</remarks>
    Public Function TrimCharacters(text As String, chr() As Char) As String

        'trim from start
        Return TrimCharactersRight(TrimCharactersLeft(text, chr), chr)
    End Function

    ''' <summary>
    ''' Removes every leading character found in chr, not just one: "''a'" with {'} gives "a'".
    ''' Empty text returns empty; Nothing text throws.
    ''' </summary>
    Public Function TrimCharactersLeft(text As String, chr() As Char) As String
        While text.Length > 0 AndAlso chr.Contains(text.First)
            text = text.Remove(startIndex:=0, count:=1)
        End While
        Return text
    End Function

    Public Function TrimCharactersRight(text As String, chr() As Char) As String
        While text.Length > 0 AndAlso chr.Contains(text.Last)
            text = text.Remove(startIndex:=text.Length - 1, count:=1)
        End While
        Return text
    End Function

End Module
