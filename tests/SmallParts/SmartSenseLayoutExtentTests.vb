' Checks that layout extents round-trip through their xml text. FromXmlValue picks the extent type
' from the value's suffix (%, ‰, * or none for absolute), and ToXmlValue must give back the same
' text. Margins parse a comma-separated list of extents and write it back. A form with an unknown
' suffix must throw ArgumentException.
Imports Braretix.Gpl.SmartSense.Layout.Model

''' <summary>The SmartSense layout extents (018) read from and written to their xml values.</summary>
Public Class SmartSenseLayoutExtentTests

    <Fact>
    Public Sub EachExtentFormAndTheMarginsAreParsedAndWrittenBack()
        ' Each tuple holds the xml text, the extent type it must parse to, and its number. For
        ' example, "250‰" must give a permille extent of 250 and write back as "250‰".
        For Each form In {("50%", GetType(SmartSenseLayoutPercentExtent), 50), ("250‰", GetType(SmartSenseLayoutPermilleExtent), 250),
                          ("3*", GetType(SmartSenseLayoutWeightExtent), 3), ("120", GetType(SmartSenseLayoutAbsoluteExtent), 120)}
            Dim extent = SmartSenseLayoutExtentHelper.FromXmlValue(form.Item1)
            Assert.IsType(form.Item2, extent)
            Assert.Equal(form.Item3, extent.Value)
            Assert.Equal(form.Item1, extent.ToXmlValue())
        Next
        ' A bare star carries no number, so it must parse to a weight of 1.
        Assert.Equal(SmartSenseLayoutExtentHelper.FromWeight(1), SmartSenseLayoutExtentHelper.FromXmlValue("*"))

        Dim margins = SmartSenseLayoutMargins.FromXmlValue("10%, 5")
        ' In "10%, 5" the second value must come back as the bottom margin, an absolute 5.
        Assert.Equal(SmartSenseLayoutExtentHelper.FromAbsolute(5), margins.Bottom)
        Assert.Equal("10%, 5", margins.ToXmlValue())
        Assert.Equal("100‰", New SmartSenseLayoutMargins(SmartSenseLayoutExtentHelper.FromPermille(100), SmartSenseLayoutExtentHelper.FromPercent(10)).ToXmlValue())
    End Sub

    <Fact>
    Public Sub AnUnknownFormIsRejected()
        ' A pixel suffix is not one of the four recognised forms, so parsing it must throw.
        Assert.Throws(Of ArgumentException)(Function() SmartSenseLayoutExtentHelper.FromXmlValue("12px"))
    End Sub

End Class
