Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Shared.Tools

''' <summary>A notification recipient as written to the device (032).</summary>
Public Class BacnetRecipientTests

    <Fact>
    Public Sub DeviceRecipientGoesOutWithItsInstanceInBigEndian()
        Dim recipient As New BacnetRecipientProperty(Nothing, "Recipient")
        recipient.DeviceObjectInstance.Value = 1234

        Dim data As Byte() = recipient.GetBinaryData(Endianness.BigEndian)

        ' The type byte, then the object identifier of Device 1234: &H020004D2.
        Assert.Equal(New Byte() {&H2, &H0, &H4, &HD2}, data.Skip(1).Take(4).ToArray())
    End Sub

End Class
