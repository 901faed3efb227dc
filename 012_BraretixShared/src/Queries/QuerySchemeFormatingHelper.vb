' Converts between scheme objects and their text forms. A simple scheme is written key:query, and
' a complex scheme joins simple ones with "|". Scanning a complex scheme splits on each "|" that
' is not escaped by an odd run of "^" and scans every part as a simple scheme.
' IsComplexQueryScheme uses the same escape rule to decide which scanner fits.
Imports System.Text.RegularExpressions

Namespace Queries
  Public Class QuerySchemeFormatingHelper

    Public Shared Function FormatSimpleQueryScheme(schemeInfo As SimpleQuerySchemeInfo) As String
      Return String.Format("{0}:{1}", schemeInfo.SchemeKey, schemeInfo.SchemeQuery)
    End Function
    Public Shared Function ScanSimpleQueryScheme(schemedQuery As String) As SimpleQuerySchemeInfo
      ' The key is everything before the first colon, then trimmed, so " db : items/x" gives key
      ' "db" and query " items/x". Input with no colon throws InvalidQueryException.
      Const expression As String = "^\s*(?<Key>.+?):(?<Query>.*)"
      Dim match As Match = Regex.Match(schemedQuery, expression)
      If (match.Success = False) Then
        Throw New InvalidQueryException(String.Format("Failed to parse query: {0}", schemedQuery))
      End If

      Dim key As String = match.Groups("Key").Value.Trim()
      Dim query As String = match.Groups("Query").Value

      Return New SimpleQuerySchemeInfo(key, query)
    End Function

    Public Shared Function IsComplexQueryScheme(schemedQuery As String) As Boolean
      'Search for unescaped separator parts
      Const expression As String = "(?<Separator>\|(?<!(?<!\^)\^(?:\^\^)*\|))"
      ' "a|b" counts as complex, "a^|b" does not, and "a^^|b" does, because an even run of "^"
      ' escapes only itself.
      Dim matches As MatchCollection = Regex.Matches(schemedQuery, expression)
      Return (matches.Count <> 0)
    End Function
    Public Shared Function FormatComplexQueryScheme(schemeInfo As ComplexQuerySchemeInfo) As String
      Dim result = New System.Text.StringBuilder
      For Each part In schemeInfo.SchemeParts
        ' The separator goes only between parts, so one part formats exactly as
        ' FormatSimpleQueryScheme does, and no parts give an empty string.
        If (result.Length <> 0) Then
          result.Append("|")
        End If
        result.Append(FormatSimpleQueryScheme(part))
      Next
      Return result.ToString
    End Function
    Public Shared Function ScanComplexQueryScheme(schemedQuery As String) As ComplexQuerySchemeInfo
      Dim schemeInfo As New ComplexQuerySchemeInfo
      ' Each part runs lazily up to the next unescaped "|" or the end, so "db:x|fs:y" yields two
      ' simple schemes; an empty input yields no matches and no parts.
      Const expression As String = "(?<Part>.+?)(?<Separator>\|(?<!(?<!\^)\^(?:\^\^)*\|)|$)"
      Dim matches As MatchCollection = Regex.Matches(schemedQuery, expression)

      For Each m In matches
        If (Not m.Success) Then
          Throw New InvalidQueryException(String.Format("Failed to parse query: {0}", schemedQuery))
        End If
        Dim queryScheme As SimpleQuerySchemeInfo = ScanSimpleQueryScheme(m.Groups("Part").Value)
        schemeInfo.SchemeParts.Add(queryScheme)
      Next

      Return schemeInfo
    End Function

  End Class
End Namespace
