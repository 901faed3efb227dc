Namespace Configuration.IP2.ChangeDetection
    ''' <summary>
    ''' Covers IP2BacnetDeviceResource and its subclasses, using only the base rules.
    ''' </summary>
    Public Class IP2DeviceGfxConfigurationAnalyzer
        Inherits IP2ResourceGfxConfigurationAnalyzer

        Public Overrides Function CanAnalyze(resourceType As Type) As Boolean
            Return GetType(IP2BacnetDeviceResource).IsAssignableFrom(resourceType)
        End Function
    End Class
End Namespace
