' Gives a calendar's XML configuration as a StringProperty, along with the name and index that
' identify it.
Imports Braretix.Shared.Properties

Namespace Configuration.Common
    Public Interface ICalendarXmlConfigurationResource
        ReadOnly Property XmlConfiguration As StringProperty
        ReadOnly Property Name As String
        ReadOnly Property Index As Integer
    End Interface
End Namespace
