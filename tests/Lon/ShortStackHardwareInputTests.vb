Imports System.ComponentModel
Imports Braretix.Gpl.Model.Shapes.Blocks.ShortStack

''' <summary>
''' A ShortStack hardware input block (032) with no input resource attached, as the property grid reads it through the
''' block's own property descriptors: its network name is empty and counts as unchanged.
''' </summary>
Public Class ShortStackHardwareInputTests

    <Fact>
    Public Sub TheNetworkNameOfABlockWithoutItsResourceIsUnchanged()
        Dim block As New ShortStackHardwareInput()
        Dim networkName = TypeDescriptor.GetProperties(block)("NetworkName")

        Assert.Equal(String.Empty, networkName.GetValue(block))
        Assert.False(networkName.ShouldSerializeValue(block))
        Assert.False(networkName.CanResetValue(block))
    End Sub

End Class
