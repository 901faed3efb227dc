' Splits a slash-separated query path into element infos one element at a time, keeping the unread
' tail in RemainingQuery. ReadElement consumes one element and passes it to CreateElementInfo,
' which turns a trailing unescaped [index] into an indexed element and anything else into a simple
' one. CreateIdentifierInfo then unescapes each name or index and marks it Weak if quoted, Strong
' otherwise. Once the remaining text is empty, ReadElement returns Nothing, so repeated calls walk
' the whole path.
Imports System.Text.RegularExpressions

Namespace Queries
  Public Class QueryReader

    Private m_RemainingQuery As String

    Public ReadOnly Property RemainingQuery As String
      Get
        Return m_RemainingQuery
      End Get
    End Property

    Public Sub New(query As String)
      m_RemainingQuery = query
    End Sub

    Public Function ReadElement() As IQueryElementInfo
      ' An element ends at the first "/" not escaped by an odd run of "^", so "a/b[1]/c" returns
      ' "a" and leaves "b[1]/c", and "a^^/b" returns "a^^".
      Const expression As String = "^(?<Element>.+?)(?<Separator>/(?<=(?<!\^)(?:\^\^)*/)|$)(?<Remaining>.*)"
      Dim matchResult As Match = Regex.Match(m_RemainingQuery, expression)

      ' An empty remaining query cannot match, because the element needs at least one character;
      ' RemainingQuery is then left unchanged.
      If (Not matchResult.Success) Then
        Return Nothing
      End If

      If (matchResult.Groups("Remaining").Success AndAlso Not String.IsNullOrEmpty(matchResult.Groups("Remaining").Value)) Then
        m_RemainingQuery = matchResult.Groups("Remaining").Value
      Else
        m_RemainingQuery = String.Empty
      End If

      Return CreateElementInfo(matchResult.Groups("Element").Value)
    End Function
    Public Function CreateElementInfo(queryElement As String) As IQueryElementInfo
      ' The indexer must end the element, and its brackets must not be escaped by an odd run of
      ' "^". "items[2]" gives name "items" and index "2". Because the name is matched lazily,
      ' "a[b][c]" gives name "a" and index "b][c".
      Const expression As String = "(?<Name>.+?)(?<IndexerStart>\[(?<=(?<!\^)(?:\^\^)*\[))(?<Index>.+?)(?<IndexerEnd>\](?<=(?<!\^)(?:\^\^)*\]))$"
      Dim matchResult As Match = Regex.Match(queryElement, expression)
      If (matchResult.Success) Then
        Dim elementName As String = matchResult.Groups("Name").Value
        Dim elementIndex As String = matchResult.Groups("Index").Value
        Return New QueryIndexedElementInfo(CreateIdentifierInfo(elementName), CreateIdentifierInfo(elementIndex))
      End If
      Return New QuerySimpleElementInfo(CreateIdentifierInfo(queryElement))
    End Function
    Public Function CreateIdentifierInfo(queryIdentifier As String) As QueryIdentifierInfo
      ' Quotes count only when not escaped by an odd run of "^". For "\"my item\"", the text
      ' between the quotes is unescaped and marked Weak.
      Const expression As String = "(?<WeakIdentifierStart>""(?<=(?<!\^)(?:\^\^)*""))(?<WeakIdentifier>.*?)(?<WeakIdentifierEnd>""(?<=(?<!\^)(?:\^\^)*""))"
      Dim matchResult As Match = Regex.Match(queryIdentifier, expression)
      If (matchResult.Success) Then
        Dim elementName As String = QueryFormatingHelper.UnescapeReservedCharacters(matchResult.Groups("WeakIdentifier").Value)
        Return New QueryIdentifierInfo(elementName, QueryRepresentation.Weak)
      Else
        Dim elementName As String = QueryFormatingHelper.UnescapeReservedCharacters(queryIdentifier)
        Return New QueryIdentifierInfo(elementName, QueryRepresentation.Strong)
      End If
    End Function

  End Class
End Namespace
