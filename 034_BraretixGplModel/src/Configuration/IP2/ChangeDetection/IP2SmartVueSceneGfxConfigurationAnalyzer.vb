' Accepts SmartVue scene configuration resources, including subclasses, for graphics-configuration
' change detection; no diff setup is overridden, so the inherited rules are used as they are.
Imports System
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.ChangeDetection
    Public Class IP2SmartVueSceneGfxConfigurationAnalyzer
        Inherits IP2ResourceGfxConfigurationAnalyzer

#Region "Analysis"
        ''' <summary>
        ''' The same resource type is also handled by IP2SmartVueSceneStoreConfigurationAnalyzer.
        ''' </summary>
        Public Overrides Function CanAnalyze(resourceType As Type) As Boolean
            Return GetType(IP2SmartVueSceneConfigurationResource).IsAssignableFrom(resourceType)
        End Function
#End Region
    End Class
End Namespace
