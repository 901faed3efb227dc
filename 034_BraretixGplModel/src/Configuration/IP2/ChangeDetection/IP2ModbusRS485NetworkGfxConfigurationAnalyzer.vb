' Restricts the inherited configuration analysis to Modbus RS485 network resources and their
' subtypes, leaving the inherited diff rules unchanged.
Imports System

Namespace Configuration.IP2.ChangeDetection
    Public Class IP2ModbusRS485NetworkGfxConfigurationAnalyzer
        Inherits IP2ResourceGfxConfigurationAnalyzer

#Region "Analysis"
        Public Overrides Function CanAnalyze(resourceType As Type) As Boolean
            Return GetType(IP2ModbusRS485NetworkResource).IsAssignableFrom(resourceType)
        End Function
#End Region
    End Class
End Namespace
