Namespace Platforms.Common
    ''' <summary>
    ''' Kind of device a template describes, compared with DeviceTemplate.Type: Built_in_Sensor
    ''' follows DeviceTemplateType's Device (0) and Extension (1).
    ''' </summary>
    Public Enum DeviceType
        Built_in_Sensor = 2
    End Enum
End Namespace
