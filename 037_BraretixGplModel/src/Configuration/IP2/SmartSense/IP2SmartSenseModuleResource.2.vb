Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Shared.Configuration
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.SmartSense

    Partial Public Class IP2SmartSenseModuleResource

        ''' <summary>
        ''' Whether the module can use a wake up screen, as the Extensions/SmartSense configuration
        ''' section says. Kept out of the module JSON.
        ''' </summary>
        Public ReadOnly Property CanUseWakeUpScreen As GenericProperty(Of Boolean)
            Get
                Return CType(Me.Properties("CanUseWakeUpScreen"), GenericProperty(Of Boolean))
            End Get
        End Property

        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()
            Me.Properties.Add(New GenericProperty(Of Boolean)(Me, "CanUseWakeUpScreen", ConfigurationTools.GetSection(Of SmartSenseConfigurationSection)().CanUseWakeUpScreen))
        End Sub

    End Class

End Namespace
