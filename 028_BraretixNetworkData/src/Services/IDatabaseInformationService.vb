' Combines IService and ISupportCaching and adds a UniqueIdentifier string.
Namespace Services
    Public Interface IDatabaseInformationService
        Inherits IService, ISupportCaching

        ReadOnly Property UniqueIdentifier() As String

    End Interface
End Namespace
