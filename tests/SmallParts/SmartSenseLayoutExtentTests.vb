Imports Braretix.Gpl.SmartSense.Layout.Model

''' <summary>The SmartSense layout extents (018) read from and written to their xml values.</summary>
Public Class SmartSenseLayoutExtentTests

    <Theory>
    <InlineData("50%", GetType(SmartSenseLayoutPercentExtent), 50)>
    <InlineData("250‰", GetType(SmartSenseLayoutPermilleExtent), 250)>
    <InlineData("3*", GetType(SmartSenseLayoutWeightExtent), 3)>
    <InlineData("120", GetType(SmartSenseLayoutAbsoluteExtent), 120)>
    Public Sub EachExtentFormIsParsedAndWrittenBack(xmlValue As String, kind As Type, value As Integer)
        Dim extent = SmartSenseLayoutExtentHelper.FromXmlValue(xmlValue)

        Assert.IsType(kind, extent)
        Assert.Equal(value, extent.Value)
        Assert.Equal(xmlValue, extent.ToXmlValue())
        Assert.Equal(xmlValue, extent.ToString())
    End Sub

    <Fact>
    Public Sub ABareStarIsWeightOne()
        Dim extent = SmartSenseLayoutExtentHelper.FromXmlValue("*")

        Assert.Equal(SmartSenseLayoutExtentHelper.FromWeight(1), extent)
        Assert.NotEqual(SmartSenseLayoutExtentHelper.FromAbsolute(1), extent)
    End Sub

    <Fact>
    Public Sub AnUnknownFormIsRejected()
        Assert.Throws(Of ArgumentException)(Function() SmartSenseLayoutExtentHelper.FromXmlValue("12px"))
    End Sub

    <Fact>
    Public Sub MarginsAreWrittenInTheirShortestForm()
        Dim margins = SmartSenseLayoutMargins.FromXmlValue("10%, 5")

        Assert.Equal(SmartSenseLayoutExtentHelper.FromPercent(10), margins.Right)
        Assert.Equal(SmartSenseLayoutExtentHelper.FromAbsolute(5), margins.Bottom)
        Assert.Equal("10%, 5", margins.ToXmlValue())
        Assert.Equal("100‰", New SmartSenseLayoutMargins(SmartSenseLayoutExtentHelper.FromPermille(100), SmartSenseLayoutExtentHelper.FromPercent(10)).ToXmlValue())
    End Sub

End Class
