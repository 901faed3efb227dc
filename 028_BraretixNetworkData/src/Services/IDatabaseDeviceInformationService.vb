' Database device information that inherits UniqueIdentifier and caching from
' IDatabaseInformationService. ChangeModelId sits beside a ModelIdChanged event that reports model
' ID changes.
Namespace Services
    Public Interface IDatabaseDeviceInformationService
        Inherits IDatabaseInformationService

        ReadOnly Property Online() As Boolean

        ReadOnly Property DeviceName() As String

        ReadOnly Property ModelName() As String

        ReadOnly Property ModelId() As String

        ReadOnly Property ThirdParty() As Boolean

        Sub ChangeModelId(ByVal id As String)

        Event ModelIdChanged(ByVal sender As Object, ByVal e As EventArgs)
    End Interface
End Namespace
