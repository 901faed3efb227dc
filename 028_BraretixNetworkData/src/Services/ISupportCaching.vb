' Caching contract with an IsRefreshed flag and the RefreshInformation and SetRefreshed calls.
Namespace Services
    Public Interface ISupportCaching

        ReadOnly Property IsRefreshed() As Boolean

        Sub RefreshInformation()

        Sub SetRefreshed()

    End Interface
End Namespace
