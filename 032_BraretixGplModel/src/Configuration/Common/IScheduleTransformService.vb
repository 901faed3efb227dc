Imports Braretix.Gpl.Model.Shapes.Blocks

Namespace Configuration.Common
    ''' <summary>
    ''' Represents a set of methods to transform schedule/calendar data
    ''' </summary>
    Public Interface IScheduleTransformService

        ''' <summary>
        ''' Transform Schedule or Calendar binary into XML string
        ''' </summary>
        ''' <param name="data">The binary data representing the Schedule or Calendar</param>
        ''' <remarks>This method throws an exception if data is nothing</remarks>
        Function TransformScheduleBinaryToXml(data() As Byte) As String

        ''' <summary>
        ''' Transform Schedule or Calendar XML into binary
        ''' </summary>
        ''' <param name="xml">The XML string representing the Schedule or Calendar</param>
        ''' <remarks>This method throws an exception if xml is nothing</remarks>
        Function TransformScheduleXmlToBinary(xml As String) As Byte()

        ''' <summary>
        ''' Gets the PortFormat of the object whose XML configuration is given
        ''' </summary>
        ''' <param name="xml">Schedule or Calendar XML string</param>
        ''' <param name="project">Project required to get property such as Project.DeviceUnit</param>
        Function GetFormat(ByVal xml As String, project As Project) As PortFormat
    End Interface
End Namespace
