Imports Braretix.Gpl.Model.Configuration.IP.SmartSense

Namespace Global.Braretix.Gpl.UI.UIPlatforms.IP.SmartSense
''' <summary>
''' Dialog for editing a SmartSenseCustomActionComponent: the common dynamic UI form over the custom action component.
''' </summary>
Public Class SmartSenseCustomActionComponentConfigurationForm
    Inherits CommonPropertyContainerDynamicUIForm

#Region "Properties"
    Public Property CustomActionComponent() As SmartSenseCustomActionComponent
        Get
            Return CType(Container, SmartSenseCustomActionComponent)
        End Get
        Set(ByVal newValue As SmartSenseCustomActionComponent)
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
