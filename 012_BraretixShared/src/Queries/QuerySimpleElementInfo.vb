' Element info for a path segment without an indexer. QueryReader.CreateElementInfo returns it
' when the segment has no trailing [index].
Namespace Queries
  Public Class QuerySimpleElementInfo
    Implements IQueryElementInfo

    Private m_Name As QueryIdentifierInfo
    Public ReadOnly Property Name As QueryIdentifierInfo Implements IQueryElementInfo.Name
      Get
        Return m_Name
      End Get
    End Property

    Public Sub New(name As String, representation As QueryRepresentation)
      m_Name = New QueryIdentifierInfo(name, representation)
    End Sub
    Public Sub New(name As QueryIdentifierInfo)
      m_Name = name
    End Sub

  End Class
End Namespace
