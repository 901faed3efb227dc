' Tests that the M-Bus manufacturer-id conversion does not depend on a Turkish culture, and that a
' disposed point selection form stops reacting to its device's point list.
Imports System.Globalization
Imports System.Threading
Imports Braretix.Gpl.Model.Configuration.IP.MBus

''' <summary>The M-Bus plug-in (005): its model side and its point selection form.</summary>
Public Class MBusPlatformTests

    <Fact>
    Public Sub ALowerCaseManufacturerIdGivesTheSameValueUnderATurkishCulture()
        ' The culture is restored in Finally because the same thread may run other tests
        ' afterwards.
        Dim culture As CultureInfo = Thread.CurrentThread.CurrentCulture
        Try
            Thread.CurrentThread.CurrentCulture = New CultureInfo("tr-TR")

            ' Under tr-TR, upper-casing "i" gives a dotted capital İ, so a culture-sensitive
            ' conversion would give different values for these two strings.
            Assert.Equal(MBusManufacturerIdHelper.ConvertManufacturerIdFromString("ITW"), MBusManufacturerIdHelper.ConvertManufacturerIdFromString("itw"))
        Finally
            Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    <Fact>
    Public Sub ADisposedPointSelectionFormNoLongerFollowsTheDevicePoints()
        Dim device As New Braretix.Gpl.Network.Data.MBus.MBusDeviceInfo()
        device.Points.Add(New Braretix.Gpl.Network.Data.MBus.MBusPointInfo() With {.Index = 1, .VIF = &HFB})
        Dim tree As Windows.Forms.TreeView
        Using form As New Braretix.Gpl.UI.UIPlatforms.IP.MBus.MBusPointSelectionForm()
            form.Resource = New MBusDeviceResource(1)
            form.DeviceInfo = device
            form.Show()
            Windows.Forms.Application.DoEvents()
            tree = CType(form.Controls.Find("treeView", True).Single(), Windows.Forms.TreeView)
            Assert.Equal(1, tree.Nodes.Count)
        End Using
        ' The count is read after disposal; the tree control object is still reachable through the
        ' local variable.
        Dim count = tree.Nodes.Count

        ' The device info outlives the form: a point found later is not put into the disposed form.
        device.Points.Add(New Braretix.Gpl.Network.Data.MBus.MBusPointInfo() With {.Index = 2, .VIF = &HFB})
        Assert.Equal(count, tree.Nodes.Count)
    End Sub

End Class
