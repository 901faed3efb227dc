Namespace UIPlatforms
    Partial Class PidMonitoringForm
        Inherits Braretix.Gpl.UI.Forms.TrendLogBaseForm

        Private WithEvents m_ConfigurationApply As System.Windows.Forms.Button
    End Class
End Namespace
