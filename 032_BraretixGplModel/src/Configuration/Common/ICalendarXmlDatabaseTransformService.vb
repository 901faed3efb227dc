Namespace Configuration.Common
    Public Interface ICalendarXmlDatabaseTransformService
        Function GetDefaultCalendarXml(index As Integer) As String

        ''' <summary>
        ''' Transform calendar xml from project XML schema to device XML schema.
        ''' </summary>
        Function TransformCalendarXmlToDeviceXml(xml As String) As String

        ''' <summary>
        ''' Takes the same XML input as TransformCalendarXmlToDeviceXml but returns JSON instead of
        ''' device XML.
        ''' </summary>
        Function TransformCalendarXmlToDeviceJson(xml As String) As String
    End Interface
End Namespace
