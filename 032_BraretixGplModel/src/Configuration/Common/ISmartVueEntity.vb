' A SmartVue entity with a Name property, a check for an existing name, and a Remove call.
Imports Braretix.Shared.Properties

Namespace Configuration.Common
    Public Interface ISmartVueEntity

        Property Name As GenericProperty(Of String)

        Function NameAlreadyExist(name As String) As Boolean

        Sub Remove()

    End Interface
End Namespace
