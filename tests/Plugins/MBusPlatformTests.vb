Imports System.Globalization
Imports System.Threading
Imports Braretix.Gpl.Model.Configuration.IP.MBus

''' <summary>The M-Bus plug-in's model side (005).</summary>
Public Class MBusPlatformTests

    <Fact>
    Public Sub ALowerCaseManufacturerIdGivesTheSameValueUnderATurkishCulture()
        Dim culture As CultureInfo = Thread.CurrentThread.CurrentCulture
        Try
            Thread.CurrentThread.CurrentCulture = New CultureInfo("tr-TR")

            Assert.Equal(MBusManufacturerIdHelper.ConvertManufacturerIdFromString("ITW"), MBusManufacturerIdHelper.ConvertManufacturerIdFromString("itw"))
        Finally
            Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

End Class
