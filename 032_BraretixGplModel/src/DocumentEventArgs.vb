	''' <summary>
	''' Document Event Args Class
	''' </summary>
Public Class DocumentEventArgs
  Inherits EventArgs

	Private m_Document As IDocument

	''' <summary>
	''' Document for the Event Args
	''' </summary>
  Public ReadOnly Property Document() As IDocument
    Get
      Return m_Document
    End Get
  End Property


	''' <summary>
	''' Constructor for the Document Event Args
	''' </summary>
  Public Sub New(ByVal document As IDocument)
    ' The document is stored as given. Nothing is not rejected here.
    Me.m_Document = document
  End Sub

End Class
