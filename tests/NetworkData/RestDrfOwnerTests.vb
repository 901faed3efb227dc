Imports Braretix.Network.Data.Rest.Services.V1.Lon

''' <summary>A REST data object (009) owns its Drf root field (028) and hears its value changes.</summary>
Public Class RestDrfOwnerTests

    <Fact>
    Public Sub RestNetworkVariableOwnsItsRootFieldAndIsToldOfChanges()
        Dim nv As New RestLonNetworkVariable(Nothing)
        Dim changes As Integer = 0
        AddHandler nv.ValueChanged, Sub(s, e) changes += 1
        Dim root = DirectCast(nv.RootFieldNode, Braretix.Network.Data.Lon.Drf.UnknownTreeNode)
        Assert.Same(nv, root.OwnerEntity)
        root.SetSize(2)
        nv.RawValue = New Byte() {1, 2}
        Assert.Equal(New Byte() {1, 2}, nv.RawValue)
        Assert.True(changes > 0)
    End Sub

End Class
