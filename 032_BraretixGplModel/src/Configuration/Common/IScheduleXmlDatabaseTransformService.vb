Imports Braretix.Gpl.Model.Shapes.Blocks

Namespace Configuration.Common
    ''' <summary>
    ''' Represents a set of methods to transform schedule/calendar data
    ''' </summary>
    Public Interface IScheduleXmlDatabaseTransformService

        ''' <summary>
        ''' Gets the default schedule xml in project schema. Index 0 for default schdule, Index 1 for default calendar
        ''' </summary>
        Function GetDefaultScheduleXml(index As Integer) As String

        ''' <summary>
        ''' Transform schedule xml from project XML schema to device XML schema.
        ''' Used in ModbusDatabase to convert the schedule xml from project schema to device schema
        ''' </summary>
        ''' <param name="xml"></param>
        ''' <returns>The schedule xml in device schema</returns>
        Function TransformScheduleXmlToDeviceXml(xml As String, resourceReferences As List(Of ResourceUsageInfo)) As String

        ''' <summary>
        ''' Transform schedule xml from project XML schema to device JSON schema.
        ''' </summary>
        ''' <param name="xml"></param>
        ''' <returns>The schedule xml in JSON schema</returns>
        Function TransformScheduleXmlToDeviceJson(xml As String, resourceReferences As List(Of ResourceUsageInfo)) As String


        ''' <summary>
        ''' Gets the PortFormat of the object whose XML configuration is given
        ''' </summary>
        ''' <param name="xml">Schedule or Calendar XML string</param>
        ''' <param name="project">Project required to get property such as Project.DeviceUnit</param>
        Function GetFormat(ByVal xml As String, project As Project) As PortFormat
    End Interface
End Namespace
