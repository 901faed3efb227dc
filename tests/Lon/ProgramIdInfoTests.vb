Imports Braretix.Network.Data.Lon

''' <summary>Program ids (028 Lon/ProgramIdInfo): the fields decoded from the 16 hex digits.</summary>
Public Class ProgramIdInfoTests

    <Fact>
    Public Sub IdWhoseFirstDigitIsALetterIsDecoded()
        Dim id As New ProgramIdInfo("A0000C503C030422")
        Assert.False(id.StandardDevelopment)
        Assert.Equal(12L, id.ManufacturerNumber)
        Assert.True(New ProgramIdInfo("90000C503C030422").StandardDevelopment)
    End Sub

End Class
