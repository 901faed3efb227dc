Imports Braretix.Gpl.Model.Platforms.NeuronChip

''' <summary>NeuronChip resource ranges (032 Platforms/NeuronChip): raw device limits scaled by A * 10^B (* (raw + C)).</summary>
Public Class NeuronChipRangeTests

    <Fact>
    Public Sub HardwareOutputRawRangeIsScaledToPercent()
        ' NeuronChipPlatform.GetResourceRange gives hardware outputs 0..10000 raw at two decimals, without a C term.
        Dim range As New NeuronChipRange(0, 10000, 1, -2)

        Assert.Equal(0.0F, range.MinValue)
        Assert.Equal(100.0F, range.MaxValue)
        Assert.Equal(10000, range.MaxRawValue)
        Assert.Equal(0.0, range.ScaleC)
    End Sub

End Class
