Imports Braretix.Gpl.Model.Configuration.IP.SmartSense

Namespace Global.Braretix.Gpl.UI.UIPlatforms.IP.SmartSense
''' <summary>
''' Dialog for editing a SmartSenseGroupDefinition: the common dynamic UI form over the group definition.
''' </summary>
Public Class SmartSenseGroupDefinitionConfigurationForm
    Inherits CommonPropertyContainerDynamicUIForm

#Region "Properties"
    Public Property GroupDefinition() As SmartSenseGroupDefinition
        Get
            Return CType(Container, SmartSenseGroupDefinition)
        End Get
        Set(ByVal newValue As SmartSenseGroupDefinition)
            Container = newValue
        End Set
    End Property
#End Region

#Region "Constructor"

    Public Sub New()
        AutoSizeWhenBuilt = True
    End Sub

#End Region

End Class
End Namespace
