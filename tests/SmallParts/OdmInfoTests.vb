Imports Braretix.Gpl.Info.Odm

''' <summary>The branding resources (029) every program reads.</summary>
Public Class OdmInfoTests

    <Fact>
    Public Sub StringsAndImagesLoadFromTheEmbeddedResources()
        Assert.False(String.IsNullOrEmpty(OdmInfo.CompanyName))
        Assert.Equal(New Drawing.Size(210, 90), OdmInfo.SmartSenseCompanyLogo.Size)
        Assert.NotNull(OdmInfo.MainIcon.ToBitmap())
    End Sub

End Class
