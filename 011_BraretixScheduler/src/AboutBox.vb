''' <summary>
''' The Help/About dialog: product name, version and company.
''' </summary>
Public Class AboutBox

    Public Property Application As SchedulerApplication

    Private Sub AboutBox_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The title and product name come from the Scheduler's branding class.
        Me.Text = String.Format("About {0}", Braretix.Scheduler.Info.Odm.OdmInfo.ProductName)
        Me.LabelProductName.Text = Braretix.Scheduler.Info.Odm.OdmInfo.ProductName
        ' Shows the version of the assembly that holds AboutBox.
        Me.LabelVersion.Text = String.Format("Version {0}", GetType(AboutBox).Assembly.GetName().Version)
        ' The company name comes from the GPL branding class.
        Me.LabelCompanyName.Text = Braretix.Gpl.Info.Odm.OdmInfo.CompanyName
    End Sub
End Class
