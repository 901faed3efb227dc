' Holds an identifier's text together with its representation mode;
' QueryReader.CreateIdentifierInfo marks quoted identifiers Weak and bare ones Strong, and both
' values are fixed by the constructor.
Namespace Queries
  Public Class QueryIdentifierInfo

    Private m_Value As String
    Private m_RepresentationMode As QueryRepresentation

    Public ReadOnly Property Value As String
      Get
        Return m_Value
      End Get
    End Property
    Public ReadOnly Property RepresentationMode As QueryRepresentation
      Get
        Return m_RepresentationMode
      End Get
    End Property

    Public Sub New(value As String, representationMode As QueryRepresentation)
      m_Value = value
      m_RepresentationMode = representationMode
    End Sub

  End Class
End Namespace
