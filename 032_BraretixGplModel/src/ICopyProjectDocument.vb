''' <summary>
''' Copies a document into a target Project, returning the resulting IDocument.
''' </summary>
Public Interface ICopyProjectDocument
    Function CopyDocumentToProject(ByVal targetProject As Project) As IDocument
End Interface
