' Models a numeric constant resource whose value is a signed 24-bit scalar node, and moves that
' value between saved project data, the in-memory node and a NeuronChip device. Both constructors
' build the node through InitializeObjects. The deserializing constructor also keeps the
' SerializationInfo so that InternalSetupResource can later load the stored hex bytes into the
' node and commit them. ConfigureDevice writes the node's value to the platform's constant field
' at Index, and ReadConfigurationFromDevice copies that field back, saves it and raises the change
' notification.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.NeuronChip
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Configuration
Imports Braretix.Network.Data.Lon.Drf

Namespace Configuration.NeuronChip

    <Serializable()>
    <Description("Constant Numeric")>
    <LegacyTypeSupported(ResourceType.GlobalNumericConstant)>
    Public Class NeuronChipConstantNumeric
        Inherits NeuronChipConstantResource

        ''' <summary>
        ''' Set only by the deserializing constructor and cleared once consumed, so the stored value
        ''' is applied at most once.
        ''' </summary>
        <NonSerialized()>
        Private m_SerializedData As SerializationInfo

        Public Sub New(index As Integer)
            MyBase.New(index)
            InitializeObjects()
        End Sub

        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
            InitializeObjects()
            m_SerializedData = info
        End Sub

        Private Sub InitializeObjects()
            ' Value
            Dim valueInfo As New Drf.UserNodeInfo()
            valueInfo.SetSize(3)
            valueInfo.SetType(CByte(Drf.NodeType.S24))
            ' The limits are the full signed 24-bit range, -2^23 to 2^23-1, which matches the
            ' 3-byte S24 size set above.
            ConstantValue = New Drf.ScalarTreeNode(Nothing, valueInfo, -8388608, 8388607, 1, -2, 0)
        End Sub

        Protected Overrides Sub InternalSetupResource()
            If (m_SerializedData IsNot Nothing) Then
                CType(ConstantValue, TreeNodeBase).RawValue = NeuronChipSerializer.ConvertHexStringToByteArray(m_SerializedData.GetString("VALUE"))

                m_SerializedData = Nothing
                Save()
            End If
        End Sub

        Protected Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
            MyBase.GetObjectData(info, context)
            ' Written under the same "VALUE" key that InternalSetupResource reads, so renaming
            ' either side stops saved data from reloading.
            info.AddValue("VALUE", NeuronChipSerializer.ConvertByteArrayToHexString(CType(ConstantValue, TreeNodeBase).RawValue))
        End Sub

        Protected Overrides Sub InternalConfigureDevice(platform As Platforms.Platform)
            ' Configuring through this path always saves the field's owner entity.
            ConfigureDevice(platform, True)
        End Sub

        Public Overloads Sub ConfigureDevice(platform As Platforms.Platform, forcesave As Boolean)
            If (platform.DeviceIsOnline) Then
                ' Calls the base implementation, not this class's override, which would loop
                ' straight back into ConfigureDevice.
                MyBase.InternalConfigureDevice(platform)

                ' Configure value
                Dim field As TreeNodeBase = CType(platform, NeuronChipPlatform).GetConstantField(Index, True)
                ' The platform must be a NeuronChipPlatform; with any other type the cast above
                ' throws InvalidCastException.
                field.Value = ConstantValue.Value
                If (forcesave) Then
                    field.OwnerEntity.Save(True)
                End If
            End If
        End Sub

        Public Overrides Sub ReadConfigurationFromDevice(platform As Platform)
            ReadConfigurationFromDevice(platform, True)
        End Sub

        Public Overloads Sub ReadConfigurationFromDevice(platform As Platform, forceupdate As Boolean)
            ' Get platform field
            Dim field As TreeNodeBase = CType(platform, NeuronChipPlatform).GetConstantField(Index, True)
            If (forceupdate) Then
                ' The owner entity is refreshed first, so the copy below takes the field's value
                ' after that refresh.
                CType(field.OwnerEntity, IConfigurationPropertyElement).Refresh(True)
            End If
            ConstantValue.Value = field.Value
            ConstantValue.Save()
            ' Unlike ConfigureDevice, this path does not check DeviceIsOnline before reading.
            NotifyValueChanged()
        End Sub

        Public Overrides Sub Save()
            ConstantValue.Save()
        End Sub

        Public Overrides Sub Cancel()
            ' Reverts edits to the value node that Save has not yet committed.
            CType(ConstantValue, TreeNodeBase).Cancel()
        End Sub

    End Class

End Namespace
