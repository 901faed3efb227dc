' Appends formatted query elements to a caller-owned StringBuilder, putting "/" before each
' element unless the builder is empty. WriteIndexer appends with no separator, so calling it right
' after WriteElement attaches the indexer to that element.
Imports System.Text

Namespace Queries
  Public Class QueryWriter

    Private m_QueryBuilder As StringBuilder

    Public Sub New(queryBuilder As StringBuilder)
      m_QueryBuilder = queryBuilder
    End Sub

    Public Sub Clear()
      m_QueryBuilder.Clear()
    End Sub
    Public Sub WriteElement(elementName As QueryIdentifierInfo)
      If (m_QueryBuilder.Length <> 0) Then
        m_QueryBuilder.Append("/")
      End If
      m_QueryBuilder.Append(QueryFormatingHelper.FormatIdentifier(elementName))
    End Sub
    Public Sub WriteIndexer(index As QueryIdentifierInfo)
      m_QueryBuilder.Append(QueryFormatingHelper.FormatIndexer(index))
    End Sub

  End Class
End Namespace
