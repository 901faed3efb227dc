''' <summary>
''' Matches command line arguments of the forms "-name" and "-name:value" ("/" may stand for "-",
''' "=" for ":"); names compare without regard to case.
''' </summary>
Public NotInheritable Class ArgumentParsingHelper

    Private Shared ReadOnly ArgumentPrefixes As Char() = {"-"c, "/"c}
    Private Shared ReadOnly ValueSeparators As Char() = {":"c, "="c}

    Private Sub New()
    End Sub

    ''' <summary>
    ''' True when arg is exactly the named switch, e.g. "-F" for "F" but not "-FA".
    ''' </summary>
    Public Shared Function MatchesArgument(arg As String, name As String) As Boolean
        Return Not String.IsNullOrEmpty(arg) AndAlso
               ArgumentPrefixes.Contains(arg(0)) AndAlso
               String.Equals(arg.Substring(1), name, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' True when arg is the named argument followed by a separator; value then receives the text
    ''' after the separator, which may be empty. "-src:C:\Drf" gives "C:\Drf" for "src".
    ''' </summary>
    Public Shared Function MatchesdArgumentWithValue(arg As String, name As String, ByRef value As String) As Boolean
        If String.IsNullOrEmpty(arg) OrElse Not ArgumentPrefixes.Contains(arg(0)) OrElse
           arg.Length < name.Length + 2 OrElse
           Not String.Equals(arg.Substring(1, name.Length), name, StringComparison.OrdinalIgnoreCase) OrElse
           Not ValueSeparators.Contains(arg(name.Length + 1)) Then
            Return False
        End If
        value = arg.Substring(name.Length + 2)
        Return True
    End Function

End Class
