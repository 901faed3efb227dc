' Models the fourth digital input of a smart button as a dynamic BACnet object resource. The
' resource has a name, a unit, an object type, a visibility flag and three change-of-value
' settings. InitializeProperties creates every property under a string name, and the read-only
' accessors look each one up by that name. The BACnet identifier is calculated from the resource
' index. CovIncrement follows the unit chosen in ObjectUnit, refreshed on each ObjectUnit change
' and after deserialization.
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties

Namespace Configuration.Bacnet
    <Serializable()> _
    <System.ComponentModel.Description("Smart Button Digital Input 4 Object")> _
    <DefaultResourceMode(ResourceMode.MultipleIndexes Or ResourceMode.MultipleResources Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed Or ResourceMode.Dynamic)> _
    <FixedResourceQuantity(Integer.MaxValue)> _
    Public Class BacnetSmartButtonDigitalInput4ObjectResource
        Inherits BacnetObjectResource

        ''' <summary>
        ''' Base of the instance number: index 0 maps to 4008, index 1 to 4108 and index 2 to 4208.
        ''' The input 2 and input 3 classes take 4006 and 4007 in the same block.
        ''' </summary>
        Private Const ObjectInstanceIdOffset As Integer = 4008
        ''' <summary>
        ''' Step between indexes; each index spans 100 numbers that the smart button inputs share.
        ''' </summary>
        Private Const IndexOffsetMultiplier As Integer = 100

        ''' <summary>
        ''' Each accessor resolves its property from the collection by exact name and casts it, so a
        ''' mismatch with InitializeProperties throws when read.
        ''' </summary>
        Public Overrides ReadOnly Property ObjectName() As StringProperty
            Get
                Return DirectCast(Me.Properties("ObjectName"), StringProperty)
            End Get
        End Property

        Public ReadOnly Property ObjectUnit() As ScalarProperty
            Get
                Return DirectCast(Me.Properties("ObjectUnit"), ScalarProperty)
            End Get
        End Property

        Public ReadOnly Property CovPeriod() As Braretix.Gpl.Model.Configuration.Common.ScalarWithUnitsProperty
            Get
                Return DirectCast(Me.Properties("CovPeriod"), Braretix.Gpl.Model.Configuration.Common.ScalarWithUnitsProperty)
            End Get
        End Property

        Public ReadOnly Property CovMinSendTime() As Braretix.Gpl.Model.Configuration.Common.ScalarWithUnitsProperty
            Get
                Return DirectCast(Me.Properties("CovMinSendTime"), Braretix.Gpl.Model.Configuration.Common.ScalarWithUnitsProperty)
            End Get
        End Property

        Public ReadOnly Property CovIncrement() As Braretix.Gpl.Model.Configuration.Common.ScalarWithUnitsProperty
            Get
                Return DirectCast(Me.Properties("CovIncrement"), Braretix.Gpl.Model.Configuration.Common.ScalarWithUnitsProperty)
            End Get
        End Property

        Public Overrides ReadOnly Property ObjectType() As ScalarProperty
            Get
                Return DirectCast(Me.Properties("ObjectType"), ScalarProperty)
            End Get
        End Property

        Public Overrides ReadOnly Property Visible() As BooleanProperty
            Get
                Return DirectCast(Me.Properties("Visible"), BooleanProperty)
            End Get
        End Property

        ''' <summary>
        ''' Constant Binary, so GetObjectIdentifier in this class yields a BinaryInput unless a
        ''' derived class overrides this.
        ''' </summary>
        Public Overrides Function GetObjectType() As BacnetObjectType
            Return BacnetObjectType.Binary
        End Function

        Public Sub New(ByVal index As Integer)
            MyBase.New(index)
        End Sub

        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' Every property is added first, because the default assignments below go through
        ''' accessors that search by name.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            Me.Properties.Add(New StringProperty(Me, "ObjectName", 32))
            Me.Properties.Add(New ScalarProperty(Me, "ObjectUnit", ScalarPropertyType.UnsignedInteger8Bits))
            ' CovPeriod and CovMinSendTime carry NoUnits, while CovIncrement has no unit until
            ' UpdateCovIncrementUnit sets it from ObjectUnit.
            Me.Properties.Add(New Braretix.Gpl.Model.Configuration.Common.ScalarWithUnitsProperty(Me, "CovPeriod", ScalarPropertyType.UnsignedInteger16Bits, UnitsManager.GetUnit(EngineeringUnits.NoUnits)))
            Me.Properties.Add(New Braretix.Gpl.Model.Configuration.Common.ScalarWithUnitsProperty(Me, "CovMinSendTime", ScalarPropertyType.UnsignedInteger16Bits, UnitsManager.GetUnit(EngineeringUnits.NoUnits)))
            Me.Properties.Add(New Braretix.Gpl.Model.Configuration.Common.ScalarWithUnitsProperty(Me, "CovIncrement", ScalarPropertyType.Real32Bits))
            Me.Properties.Add(New ScalarProperty(Me, "ObjectType", ScalarPropertyType.UnsignedInteger8Bits))
            Me.Properties.Add(New BooleanProperty(Me, "Visible"))

            ' Visible is kept as a property but not written to the binary stream.
            Me.Visible.IncludeInBinaryStream = False
            Me.CovMinSendTime.Value = 5
            Me.CovPeriod.Value = 300
            Me.CovIncrement.Value = 1
            ' FreezeUnits is set for CovIncrement alone; its base unit is still switched by
            ' SetBaseUnits in UpdateCovIncrementUnit.
            Me.CovIncrement.FreezeUnits = True

            ' Save is called once, at the end, after all defaults are assigned.
            Me.Save()
        End Sub

        Public Overrides Function GetDefaultNameToDisplay() As String
            ' With at least one relation targeting this resource, the display name is taken from
            ' the first relation's source. That source must be a BacnetSmartButtonResource, or
            ' DirectCast throws.
            If (Me.GetRelationsAsTarget.Count > 0) Then
                Return DirectCast(Me.GetRelationsAsTarget.Item(0).FromResource, BacnetSmartButtonResource).GetDefaultNameToDisplay
            Else
                Return MyBase.GetDefaultNameToDisplay
            End If
        End Function

        ''' <summary>
        ''' Instance number is 4008 plus Index times 100, so Index 3 gives 4308 as a BinaryInput;
        ''' only the object type changes between the cases.
        ''' </summary>
        Public Overrides Function GetObjectIdentifier() As ObjectIdentifier
            Select Case Me.GetObjectType
                Case BacnetObjectType.Binary
                    Return New ObjectIdentifier(Braretix.Network.Data.Bacnet.ObjectType.BinaryInput, ObjectInstanceIdOffset + (Me.Index * IndexOffsetMultiplier))
                Case BacnetObjectType.MultiState
                    Return New ObjectIdentifier(Braretix.Network.Data.Bacnet.ObjectType.MultiStateInput, ObjectInstanceIdOffset + (Me.Index * IndexOffsetMultiplier))
                Case Else
                    Return New ObjectIdentifier(Braretix.Network.Data.Bacnet.ObjectType.AnalogInput, ObjectInstanceIdOffset + (Me.Index * IndexOffsetMultiplier))
            End Select
        End Function

        ''' <summary>
        ''' The base handler runs first. A change to the ObjectUnit property, identified by
        ''' reference, triggers a recalculation of the CovIncrement unit.
        ''' </summary>
        Protected Overrides Sub OnResourcePropertyChanged(ByVal e As ResourcePropertyChangedEventArgs)
            MyBase.OnResourcePropertyChanged(e)

            If Object.ReferenceEquals(e.Property, Me.ObjectUnit) Then
                Me.UpdateCovIncrementUnit()
            End If
        End Sub

        ''' <summary>
        ''' After loading, the CovIncrement unit is rebuilt from the stored ObjectUnit value.
        ''' </summary>
        Protected Overrides Sub OnAfterDeserialization(ByVal info As System.Runtime.Serialization.SerializationInfo)
            MyBase.OnAfterDeserialization(info)

            Me.UpdateCovIncrementUnit()
        End Sub

        ''' <summary>
        ''' A value of 95 in ObjectUnit sets no base unit. Any other value is converted to
        ''' EngineeringUnits and resolved, so a value of 62 calls UnitsManager.GetUnit(CType(62,
        ''' EngineeringUnits)).
        ''' </summary>
        Private Sub UpdateCovIncrementUnit()
            ' Update the unit on CovIncrement depending of the selected property unit
            If (Me.ObjectUnit.Value = 95) Then
                Me.CovIncrement.SetBaseUnits(Nothing)
            Else
                Me.CovIncrement.SetBaseUnits(UnitsManager.GetUnit(CType(CInt(Me.ObjectUnit.Value), EngineeringUnits)))
            End If

            ' Fires a value change on CovIncrement with the same number, so its observers react to
            ' the new unit.
            Me.CovIncrement.NotifyValueChanged(Me.CovIncrement, Nothing)
        End Sub
    End Class
End Namespace
