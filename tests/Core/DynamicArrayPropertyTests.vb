' Round-trips a list of 8-bit unsigned scalar properties through its serialized text into a fresh
' property built the same way.
Imports Braretix.Gpl.Model.Configuration

''' <summary>A resource list property saved as text and read back.</summary>
Public Class DynamicArrayPropertyTests

    <Fact>
    Public Sub SerializedTextKeepsEveryElementAndReplacesTheOldOnes()
        Dim values As New DynamicArrayProperty(Of ScalarProperty)(Nothing, "Values", 2, 4, ScalarPropertyType.UnsignedInteger8Bits)
        ' An element set to 0 checks that a zero value is still written and read back.
        values.Item(0).Value = 0
        values.Item(1).Value = 7

        Dim read As New DynamicArrayProperty(Of ScalarProperty)(Nothing, "Values", 2, 4, ScalarPropertyType.UnsignedInteger8Bits)
        read.SetSerializedValue(values.GetSerializedValue())

        Assert.Equal(2, read.Elements.Count)
        Assert.Equal(0.0, read.Item(0).Value)
        Assert.Equal(7.0, read.Item(1).Value)
    End Sub

End Class
