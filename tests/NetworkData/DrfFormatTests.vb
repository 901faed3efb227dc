Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Drf

''' <summary>LON formats (028): a format's conversion of a value out of its type's base units.</summary>
Public Class DrfFormatTests

    <Fact>
    Public Sub AFormatWithOnlyAnExponentScalesByThatPowerOfTen()
        Dim format As New RootFormatConversionInfo(Nothing, "SNVT_level#SI", "*e1", ProgramIdInfo.Empty, True)

        Assert.Equal(20.0, format.ConvertValueFromBase(2.0))
    End Sub

End Class
