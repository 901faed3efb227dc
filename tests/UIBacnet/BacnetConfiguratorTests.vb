Imports System.Windows.Forms
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.UI.UIPlatforms.Bacnet
Imports Braretix.Network.Win

''' <summary>The BACnet configurators and editors of 038, bound to a resource or property the way their forms bind them.</summary>
Public Class BacnetConfiguratorTests

    <Fact>
    Public Sub CorrectingALowLimitAboveTheHighLimitClearsItsError()
        Dim value As New BacnetAnalogValueResource(0)
        ' The limit editors are greyed out while the alarms are off.
        value.AlarmEnable.Value = True
        Using form As New Form()
            ' As on the alarm tab of the analog value form: a panel bound to the resource holds the configurator.
            Dim panel As New ObjectPanel() With {.Dock = DockStyle.Fill}
            Dim configurator As New AnalogValueAlarmConfigurator()
            panel.Controls.Add(configurator)
            form.Controls.Add(panel)
            panel.ObjectToBind = value
            form.Show()
            Application.DoEvents()

            Dim highLimit = CType(configurator.Controls.Find("npeHighLimit", True).Single(), NumericPropertyEditor)
            Dim lowLimit = CType(configurator.Controls.Find("npeLowLimit", True).Single(), NumericPropertyEditor)
            highLimit.GetActiveControl().Text = "40"
            highLimit.PerformValidation()
            lowLimit.GetActiveControl().Text = "50"
            lowLimit.PerformValidation()
            Assert.Equal("Low limit must be less than high limit.", lowLimit.EffectiveError)

            lowLimit.GetActiveControl().Text = "30"
            lowLimit.PerformValidation()
            Assert.Equal(30.0, CDbl(value.AlarmParameters.LowLimit.Value))
            Assert.Equal(String.Empty, lowLimit.EffectiveError)
        End Using
    End Sub

End Class
