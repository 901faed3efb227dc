' Restricts the inherited configuration analysis to BACnet notification class resources and their
' subtypes, keeping the inherited diff rules unchanged.
Imports System

Namespace Configuration.IP2.ChangeDetection
    Public Class IP2NotificationClassGfxConfigurationAnalyzer
        Inherits IP2ResourceGfxConfigurationAnalyzer

#Region "Analysis"
        Public Overrides Function CanAnalyze(resourceType As Type) As Boolean
            Return GetType(IP2BacnetNotificationClassResource).IsAssignableFrom(resourceType)
        End Function
#End Region
    End Class
End Namespace
