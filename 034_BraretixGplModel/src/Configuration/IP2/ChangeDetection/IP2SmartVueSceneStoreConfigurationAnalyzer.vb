' Accepts SmartVue scene configuration resources, including subclasses, for store-configuration
' change detection and overrides nothing else, so all other behaviour comes from the inherited
' store analyzer.
Imports System
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.ChangeDetection
    Public Class IP2SmartVueSceneStoreConfigurationAnalyzer
        Inherits IP2ResourceStoreConfigurationAnalyzer

#Region "Analysis"
        ''' <summary>
        ''' Shares its resource type with IP2SmartVueSceneGfxConfigurationAnalyzer.
        ''' </summary>
        Public Overrides Function CanAnalyze(resourceType As Type) As Boolean
            Return GetType(IP2SmartVueSceneConfigurationResource).IsAssignableFrom(resourceType)
        End Function
#End Region
    End Class
End Namespace
