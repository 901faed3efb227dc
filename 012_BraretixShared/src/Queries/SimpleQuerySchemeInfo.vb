' Holds key and query string pairs, fixed at construction and read-only afterward, plus a list
' type grouping them.
Namespace Queries
  ''' <summary>
  ''' One key and query pair, written as "key:query" by QuerySchemeFormatingHelper.
  ''' </summary>
  Public Class SimpleQuerySchemeInfo

    Private m_SchemeKey As String
    Private m_SchemeQuery As String

    Public ReadOnly Property SchemeKey As String
      Get
        Return m_SchemeKey
      End Get
    End Property
    Public ReadOnly Property SchemeQuery As String
      Get
        Return m_SchemeQuery
      End Get
    End Property

    ''' <summary>
    ''' Stores both arguments unchecked, so null or empty values pass through.
    ''' </summary>
    Public Sub New(schemeKey As String, schemeQuery As String)
      m_SchemeKey = schemeKey
      m_SchemeQuery = schemeQuery
    End Sub

  End Class

  ''' <summary>
  ''' Adds no members beyond List.
  ''' </summary>
  Public Class SimpleQuerySchemeInfoCollection
    Inherits List(Of SimpleQuerySchemeInfo)
  End Class
End Namespace
