' Carries the DocumentController an event concerns, returned unchanged through the read-only
' Document property.
Namespace Documents
  Public Class DocumentControllerEventArgs
    Inherits EventArgs

    Private m_Document As DocumentController

    Public Sub New(document As DocumentController)
      m_Document = document
    End Sub

    Public ReadOnly Property Document As DocumentController
      Get
        Return m_Document
      End Get
    End Property
  End Class
End Namespace
