Imports Braretix.Gpl.Model.Configuration.IP.SmartSense

Namespace Global.Braretix.Gpl.UI.UIPlatforms.IP.SmartSense
''' <summary>
''' Dialog for editing a SmartSenseCustomAction: the common dynamic UI form over the custom action.
''' </summary>
Public Class SmartSenseCustomActionConfigurationForm
    Inherits CommonPropertyContainerDynamicUIForm

#Region "Properties"
    Public Property CustomAction() As SmartSenseCustomAction
        Get
            Return CType(Container, SmartSenseCustomAction)
        End Get
        Set(ByVal newValue As SmartSenseCustomAction)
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
