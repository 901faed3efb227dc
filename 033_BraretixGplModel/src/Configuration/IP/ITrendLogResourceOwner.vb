' Lets an object own a trend log resource: query it, add or remove it, expose its generation flag,
' and react to description changes.
Imports Braretix.Shared.Properties

Namespace Configuration.IP

    Public Interface ITrendLogResourceOwner

        ReadOnly Property TrendLogEnabled As Boolean
        ReadOnly Property GenerateTrendLogProperty As GenericProperty(Of Boolean)

        Function GetTrendLogResource() As BacnetIPTrendLogResource
        Sub AddTrendLogResource()
        Sub RemoveTrendLogResource()
        Sub OnDescriptionChanged()

    End Interface


End Namespace
