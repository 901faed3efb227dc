Imports Braretix.Shared.Properties

Namespace Configuration.Common
    ''' <summary>
    ''' Represents a Schedule Xml Resource defined in the current project
    ''' </summary>
    Public Interface IScheduleXmlConfigurationResource
        ''' <summary>
        ''' Members match ICalendarXmlConfigurationResource: XML configuration, name and index.
        ''' </summary>
        ReadOnly Property XmlConfiguration As StringProperty
        ReadOnly Property Name As String
        ReadOnly Property Index As Integer

    End Interface
End Namespace
