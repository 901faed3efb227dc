' Holds a one-byte enumeration constant for a Neuron Chip constant resource and moves it between
' the saved project, this object and the device. The value lives in ConstantValue, a scalar node
' created by InitializeObjects from every constructor. It is serialized as a hex string under
' "VALUE". After deserialization, the raw bytes are applied only when InternalSetupResource runs.
' Device writes and reads go through the NeuronChipPlatform constant field at this resource's
' Index.
Imports Braretix.Gpl.Model.Platforms.NeuronChip
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Drf
Imports System.ComponentModel

Namespace Configuration.NeuronChip
''' <summary>
''' For a drf type_ref field in the NVI section only.
''' </summary>
''' <remarks></remarks>
<Serializable()> _
<Description("Constant Enum")>
<LegacyTypeSupported(ResourceType.GlobalEnumConstant)>
Public Class NeuronChipConstantEnum
    Inherits NeuronChipConstantResource
#Region "Private members"
    ''' <summary>
    ''' Set only by the deserialization constructor and cleared once InternalSetupResource has
    ''' applied it, so a non-null value means restored bytes are still pending.
    ''' </summary>
    <NonSerialized()> Private m_SerializedData As System.Runtime.Serialization.SerializationInfo
#End Region

#Region "Public Interface"

    Public Sub New(ByVal index As Integer)
        MyBase.New(index)
        InitializeObjects()
    End Sub
#End Region

#Region "Protected Interface"

    ''' <summary>
    ''' ConstantValue must exist before the stored bytes can be assigned, so InitializeObjects runs
    ''' here and the SerializationInfo is kept for InternalSetupResource.
    ''' </summary>
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
        InitializeObjects()
        m_SerializedData = info
    End Sub
#End Region

#Region "Private interface"

    Private Sub InitializeObjects()
        Dim nodeInfo As New UserNodeInfo
        nodeInfo.SetSize(1)
        nodeInfo.SetType(NodeType.EnumerationSet)

        ' The -128 to 127 bounds fit the one-byte size set on nodeInfo above.
        ConstantValue = New ScalarTreeNode(Nothing, nodeInfo, -128, 127, 1, 0, 0)

    End Sub

    Protected Overrides Sub InternalSetupResource()

        ' Runs only after deserialization; clearing the field stops a later call from overwriting
        ' edits with the old bytes, and Save commits the restored value.
        If m_SerializedData IsNot Nothing Then
            ConstantValue.RawValue = NeuronChipSerializer.ConvertHexStringToByteArray(m_SerializedData.GetString("VALUE"))
            m_SerializedData = Nothing
            Save()
        End If
    End Sub

    Protected Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.GetObjectData(info, context)
        ' Written as hex text under the same "VALUE" key that InternalSetupResource reads back.
        info.AddValue("VALUE", NeuronChipSerializer.ConvertByteArrayToHexString(ConstantValue.RawValue))
    End Sub

#End Region

#Region "Public methods and properties"

#Region "Import / Export Methods"


    Protected Overrides Sub InternalConfigureDevice(ByVal platform As Platforms.Platform)

        ' When the device is offline nothing is sent, and the base configuration is skipped as
        ' well.
        If Not platform.DeviceIsOnline Then Exit Sub

        MyBase.InternalConfigureDevice(platform)


        ' The local value is copied onto the platform's constant field, whose owning entity is
        ' then saved.
        Dim currentValue = DirectCast(platform, NeuronChipPlatform).GetConstantField(Index, False)
        currentValue.Value = ConstantValue.Value

        'Config file MUST be rewriten

        currentValue.OwnerEntity.Save()


    End Sub

    Public Sub ConfigureDevice(ByVal platform As Platforms.Platform, ByVal forcesave As Boolean)

        ' Unlike the override, this path has no online check, and it saves the owning entity only
        ' when forcesave is True.
        MyBase.InternalConfigureDevice(platform)

        Dim currentValue = DirectCast(platform, NeuronChipPlatform).GetConstantField(Index, False)
        currentValue.Value = ConstantValue.Value
        If forcesave Then
            currentValue.OwnerEntity.Save()
        End If


    End Sub
    Public Overrides Sub ReadConfigurationFromDevice(platform As Platforms.Platform)
        ' The single-argument form always refreshes before reading.
        ReadConfigurationFromDevice(platform, True)
    End Sub
    Public Overloads Sub ReadConfigurationFromDevice(platform As Platforms.Platform, forceupdate As Boolean)
        Dim currentValue = DirectCast(platform, NeuronChipPlatform).GetConstantField(Index, False)
        If forceupdate Then
            ' Refreshing the owning entity first makes currentValue reflect that entity's
            ' refreshed state; with forceupdate False, whatever it already holds is copied.
            DirectCast(currentValue.OwnerEntity, IConfigurationPropertyElement).Refresh(True)
        End If
        ConstantValue.Value = currentValue.Value
        ConstantValue.Save()

    End Sub
#End Region

#Region "Persistence"
    Public Overrides Sub Save()
        ' Save and Cancel act on ConstantValue alone.
        ConstantValue.Save()
    End Sub

    Public Overrides Sub Cancel()
        ConstantValue.Cancel()
    End Sub

#End Region
#End Region

End Class
End Namespace
