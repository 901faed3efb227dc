' Declares one read-only text that summarizes the identity of an object.
Namespace Properties

  Public Interface ISummarizedObjectIdentification

    ReadOnly Property SummarizedObjectIdentification() As String

  End Interface
End Namespace
