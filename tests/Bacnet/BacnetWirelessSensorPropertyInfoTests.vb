' Reads minValue and maxValue from an XML element while the thread culture uses a comma as its
' decimal separator.
Imports System.Globalization
Imports System.Threading
Imports System.Xml
Imports Braretix.Gpl.Model.Configuration.Bacnet

''' <summary>A property of the wireless sensors definition file (032), read under the user's culture.</summary>
Public Class BacnetWirelessSensorPropertyInfoTests

    <Fact>
    Public Sub DecimalBoundsAreReadTheSameUnderACommaDecimalCulture()
        Dim culture As CultureInfo = Thread.CurrentThread.CurrentCulture
        Try
            ' Under de-DE the dot is not the decimal separator, so parsing by the current culture
            ' would not give 2.5.
            Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE")
            Dim document As New XmlDocument()
            document.LoadXml("<UserProperty name=""Offset"" minValue=""-2.5"" maxValue=""2.5"" />")

            Dim info As New BacnetWirelessSensorPropertyInfo(document.DocumentElement)

            Assert.Equal(-2.5, info.MinimumValue)
            Assert.Equal(2.5, info.MaximumValue)
        Finally
            ' Puts back the saved culture so later tests on this thread are unaffected.
            Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

End Class
