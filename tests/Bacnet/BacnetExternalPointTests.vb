' Checks where fields sit in a BacnetExternalPointResource built with index 0, and which data type
' it reports, using its own offset and type helpers.
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Network.Data.Bacnet

''' <summary>The record of a BACnet network value (external point) as written to the device (032).</summary>
Public Class BacnetExternalPointTests

    <Fact>
    Public Sub AccessTypeAndDataTypeTakeOneByteEach()
        Dim point As New BacnetExternalPointResource(0)

        ' ServiceTime comes right after AccessType, so a difference of 1 means AccessType takes
        ' one byte.
        Assert.Equal(1, point.GetPropertyMemoryOffset(point.ServiceTime) - point.GetPropertyMemoryOffset(point.AccessType))
        Assert.Equal(1, point.GetPropertyMemoryOffset(point.DefaultValue) - point.GetPropertyMemoryOffset(point.DataType))
    End Sub

    <Fact>
    Public Sub PresentValueOfTheDefaultAnalogInputIsASupportedDataType()
        Dim point As New BacnetExternalPointResource(0)

        ' The answer must equal the point's own DataType setting.
        Dim dataType = point.GetDataTypeForProperty(PropertyIdentifier.PresentValue)

        Assert.Equal(point.DataType.Value, dataType)
        Assert.True(point.IsPrimitiveTypeSupported(dataType))
    End Sub

End Class
