' Exposes the canUseWakeUpScreen attribute of the Extensions/SmartSense configuration section as a
' read-only Boolean, read through the section's indexer and defaulting to False when the attribute
' is absent.
Imports System.Configuration
Imports Braretix.Shared.Configuration

Namespace Configuration.IP.SmartSense
    <ConfigurationSectionName("Extensions/SmartSense")>
    Public Class SmartSenseConfigurationSection
        Inherits WritableSection

        Private Shared _CanUseWakeUpScreen As New ConfigurationProperty("canUseWakeUpScreen", GetType(Boolean), False)

        ''' <summary>
        ''' Gets whether we can use a wake up screen or not. 
        ''' </summary>
        <ConfigurationProperty("canUseWakeUpScreen")>
        Public ReadOnly Property CanUseWakeUpScreen() As Boolean
            Get
                Return CBool(Me(_CanUseWakeUpScreen))
            End Get
        End Property

    End Class
End Namespace
