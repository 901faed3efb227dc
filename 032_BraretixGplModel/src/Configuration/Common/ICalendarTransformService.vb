' Converts calendar data between a binary byte array and an XML string, in both directions.
Namespace Configuration.Common
    Public Interface ICalendarTransformService
        Function TransformCalendarBinaryToXml(data As Byte()) As String
        Function TransformCalendarXmlToBinary(xml As String) As Byte()

    End Interface
End Namespace
