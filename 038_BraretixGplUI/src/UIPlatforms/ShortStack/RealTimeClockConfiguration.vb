' Edits a short-stack real-time clock resource by mirroring its DST flag into a checkbox on load
' and refresh, then writing it back just before the base class sends configuration. Two buttons
' use the device's LON service directly, one to read its date and time and one to set it.
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Network.Data.Lon

Namespace UIPlatforms.ShortStack
Public Class RealTimeClockConfiguration

    ''' <summary>
    ''' Shadows retypes the base Resource as the clock resource, while the value stays stored in the
    ''' base property.
    ''' </summary>
    Public Shadows Property Resource As ShortStackRealTimeClockResource
        Get
            Return MyBase.Resource
        End Get
        Set(value As ShortStackRealTimeClockResource)
            MyBase.Resource = value
        End Set
    End Property

    Private Sub RealTimeClockConfiguration_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath()

        chkDstEnabled.Checked = Resource.DstEnabled.Value

    End Sub

    Protected Overrides Sub SendConfigurationToDevice()
        ' The checkbox must be copied before the base send runs, or the device would get the stale
        ' DST value.
        Resource.DstEnabled.Value = chkDstEnabled.Checked
        MyBase.SendConfigurationToDevice()
    End Sub

    Private Sub btnReadDateTime_Click(sender As System.Object, e As System.EventArgs) Handles btnReadDateTime.Click
        Dim localTime As Date

        localTime = CType(Application.DevicePlatform.Device, Braretix.Network.Data.INetworkObject).GetService(Of Braretix.Network.Data.Lon.ILonService)().GetDateTime()

        txtDateTime.Text = localTime.ToLongDateString + " " + localTime.ToLongTimeString
    End Sub

    Private Sub btnSynchronize_Click(sender As System.Object, e As System.EventArgs) Handles btnSynchronize.Click
        ' Sends the PC's local time at the moment of the click.
        CType(Application.DevicePlatform.Device, Braretix.Network.Data.INetworkObject).GetService(Of Braretix.Network.Data.Lon.ILonService)().SetDateTime(Date.Now)
    End Sub

    Public Overrides Sub RefreshValue()
        MyBase.RefreshValue()
        chkDstEnabled.Checked = Resource.DstEnabled.Value
    End Sub

End Class
End Namespace
