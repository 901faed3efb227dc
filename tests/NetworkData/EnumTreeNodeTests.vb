''' <summary>LON enumeration fields (028 Lon/Drf): a field built from an enumeration's members, as the network field generator builds one.</summary>
Public Class EnumTreeNodeTests

    <Fact>
    Public Sub FieldBuiltFromAnEnumerationIsClonedWithItsFirstMember()
        Dim info As New Braretix.Network.Data.Lon.Drf.UserNodeInfo()
        info.SetName("mode")
        info.SetSize(1)
        info.SetType(Braretix.Network.Data.Lon.Drf.NodeType.BitField)
        Dim enumeration As New Braretix.Network.Data.Lon.Drf.EnumerationInfo()
        enumeration.Members.Add(0, New Braretix.Network.Data.Lon.Drf.EnumMemberInfo(0, "Off"))
        enumeration.Members.Add(1, New Braretix.Network.Data.Lon.Drf.EnumMemberInfo(1, "On"))
        Dim field As New Braretix.Network.Data.Lon.Drf.EnumTreeNode(Nothing, info, -128, 127, enumeration)

        Assert.Equal("Off", field.Clone().Value)
    End Sub

    <Fact>
    Public Sub ScaledFieldTakesARawValueThatScalesIntoTheUpperHalfOfItsRange()
        Dim info As New Braretix.Network.Data.Lon.Drf.UserNodeInfo()
        info.SetName("level")
        info.SetSize(1)
        info.SetType(Braretix.Network.Data.Lon.Drf.NodeType.BitField)
        Dim enumeration As New Braretix.Network.Data.Lon.Drf.EnumerationInfo()
        enumeration.Members.Add(0, New Braretix.Network.Data.Lon.Drf.EnumMemberInfo(0, "Off"))
        ' As the network field generator builds it, numeric values outside the members are taken within the field's range.
        Dim field As New Braretix.Network.Data.Lon.Drf.EnumTreeNode(Nothing, info, -128, 127, enumeration) With {
            .ValidateNumericValues = False, .Scale = New Braretix.Network.Data.Lon.Drf.ScaleInfo(1, 0, 50)}

        field.RawValue = New Byte() {100}

        Assert.Equal(150.0, field.NumericValue)
    End Sub

End Class
