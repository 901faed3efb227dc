' Models a smart button temperature object as a BACnet object resource with its own name, unit,
' type, visibility and COV settings. InitializeProperties registers the properties by name and
' sets the COV defaults. Both ObjectUnit changes and deserialization derive the CovIncrement base
' unit again through UpdateCovIncrementUnit. The object identifier is computed from the resource
' index. The display name is taken from the smart button resource related to this one when such a
' relation exists.
Imports System.ComponentModel
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Units

Namespace Configuration.Bacnet

    <Serializable()> _
    <Description("Smart Button Temperature Object")> _
    <DefaultResourceMode(ResourceMode.MultipleIndexes Or ResourceMode.MultipleResources Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed Or ResourceMode.Dynamic)> _
    <FixedResourceQuantity(Integer.MaxValue)> _
    Public Class BacnetSmartButtonTemperatureObjectResource
        Inherits BacnetObjectResource

        ''' <summary>
        ''' Instance numbers start at 4001 and step by 100 per index, so index 0 maps to 4001 and
        ''' index 3 maps to 4301.
        ''' </summary>
        Private Const ObjectInstanceIdOffset As Integer = 4001
        Private Const IndexOffsetMultiplier As Integer = 100

#Region " Properties "

        ''' <summary>
        ''' Each accessor DirectCasts the property registered under the same name in
        ''' InitializeProperties, so both strings must match.
        ''' </summary>
        Public Overrides ReadOnly Property ObjectName() As StringProperty
            Get
                Return DirectCast(Properties.Item("ObjectName"), StringProperty)
            End Get
        End Property

        Public ReadOnly Property ObjectUnit() As ScalarProperty
            Get
                Return DirectCast(Properties.Item("ObjectUnit"), ScalarProperty)
            End Get
        End Property

        Public ReadOnly Property CovPeriod() As Common.ScalarWithUnitsProperty
            Get
                Return DirectCast(Properties.Item("CovPeriod"), Common.ScalarWithUnitsProperty)
            End Get
        End Property

        Public ReadOnly Property CovMinSendTime() As Common.ScalarWithUnitsProperty
            Get
                Return DirectCast(Properties.Item("CovMinSendTime"), Common.ScalarWithUnitsProperty)
            End Get
        End Property

        Public ReadOnly Property CovIncrement() As Common.ScalarWithUnitsProperty
            Get
                Return DirectCast(Properties.Item("CovIncrement"), Common.ScalarWithUnitsProperty)
            End Get
        End Property

        Public Overrides ReadOnly Property ObjectType() As ScalarProperty
            Get
                Return DirectCast(Properties.Item("ObjectType"), ScalarProperty)
            End Get
        End Property

        Public Overrides ReadOnly Property Visible() As BooleanProperty
            Get
                Return DirectCast(Properties.Item("Visible"), BooleanProperty)
            End Get
        End Property

        ''' <summary>
        ''' Always Analog here, so GetObjectIdentifier resolves to AnalogInput unless a subclass
        ''' overrides this method.
        ''' </summary>
        Public Overrides Function GetObjectType() As BacnetObjectType
            Return BacnetObjectType.Analog
        End Function

#End Region

#Region " Constructors "

        ''' <summary>
        ''' Initializes a new instance of the <see cref="BacnetSmartButtonTemperatureObjectResource"/> class.
        ''' </summary>
        ''' <param name="index">The resource index.</param>
        Public Sub New(ByVal index As Integer)
            MyBase.New(index)
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the <see cref="BacnetSmartButtonTemperatureObjectResource"/> class.
        ''' </summary>
        ''' <param name="info">Serialization data.</param>
        ''' <param name="context">Serialization context.</param>
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region " Methods "

        ''' <summary>
        ''' Unlike BacnetObjectValueResource, this method sets up no DefaultValue, ObjectType value
        ''' or alarm properties, and only CovIncrement has its units frozen.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            Me.Properties.Add(New StringProperty(Me, "ObjectName", 32))
            Me.Properties.Add(New ScalarProperty(Me, "ObjectUnit", ScalarPropertyType.UnsignedInteger8Bits))
            Me.Properties.Add(New Common.ScalarWithUnitsProperty(Me, "CovPeriod", ScalarPropertyType.UnsignedInteger16Bits, UnitsManager.GetUnit(EngineeringUnits.Seconds)))
            Me.Properties.Add(New Common.ScalarWithUnitsProperty(Me, "CovMinSendTime", ScalarPropertyType.UnsignedInteger16Bits, UnitsManager.GetUnit(EngineeringUnits.Seconds)))
            Me.Properties.Add(New Common.ScalarWithUnitsProperty(Me, "CovIncrement", ScalarPropertyType.Real32Bits))
            Me.Properties.Add(New ScalarProperty(Me, "ObjectType", ScalarPropertyType.UnsignedInteger8Bits))
            Me.Properties.Add(New BooleanProperty(Me, "Visible"))

            ' Visible stays out of the binary stream. The COV timing defaults are a 5 s minimum
            ' send time and a 300 s period, in the seconds units given above.
            Me.Visible.IncludeInBinaryStream = False
            Me.CovMinSendTime.Value = 5
            Me.CovPeriod.Value = 300
            Me.CovIncrement.Value = 1
            Me.CovIncrement.FreezeUnits = True
            Me.Save()
        End Sub

        Public Overrides Function GetDefaultNameToDisplay() As String
            ' The name comes from the first resource that targets this one, and the DirectCast
            ' expects that source to be a BacnetSmartButtonResource. Without any relation, the
            ' base name is used.
            If Me.GetRelationsAsTarget().Count > 0 Then
                Return DirectCast(Me.GetRelationsAsTarget()(0).FromResource, BacnetSmartButtonResource).GetDefaultNameToDisplay()
            Else
                Return MyBase.GetDefaultNameToDisplay()
            End If
        End Function

        Public Overrides Function GetObjectIdentifier() As ObjectIdentifier
            ' The BACnet object type is mapped to the matching input type, and the instance number
            ' is computed the same way in all three cases: index 2 gives 4001 + 2 × 100 = 4201.
            Select Case Me.GetObjectType()
                Case BacnetObjectType.Binary
                    Return New ObjectIdentifier(Braretix.Network.Data.Bacnet.ObjectType.BinaryInput, ObjectInstanceIdOffset + (Me.Index * IndexOffsetMultiplier))

                Case BacnetObjectType.MultiState
                    Return New ObjectIdentifier(Braretix.Network.Data.Bacnet.ObjectType.MultiStateInput, ObjectInstanceIdOffset + (Me.Index * IndexOffsetMultiplier))

                Case Else
                    Return New ObjectIdentifier(Braretix.Network.Data.Bacnet.ObjectType.AnalogInput, ObjectInstanceIdOffset + (Me.Index * IndexOffsetMultiplier))
            End Select
        End Function

        Protected Overrides Sub OnResourcePropertyChanged(ByVal e As ResourcePropertyChangedEventArgs)
            MyBase.OnResourcePropertyChanged(e)

            ' Only ObjectUnit changes reach UpdateCovIncrementUnit; other changes go only through
            ' the base handler.
            If (e.Property Is Me.ObjectUnit) Then
                Me.UpdateCovIncrementUnit()
            End If
        End Sub

        Protected Overrides Sub OnAfterDeserialization(ByVal info As System.Runtime.Serialization.SerializationInfo)
            MyBase.OnAfterDeserialization(info)
            ' Restores the CovIncrement base unit from the deserialized ObjectUnit.
            Me.UpdateCovIncrementUnit()
        End Sub

        Private Sub UpdateCovIncrementUnit()
            ' NoUnits clears the base unit. Any other value is converted through Integer to
            ' EngineeringUnits and looked up in UnitsManager.
            If Me.ObjectUnit.Value = EngineeringUnits.NoUnits Then
                'Allow user defined unit (no units)
                Me.CovIncrement.SetBaseUnits(Nothing)
            Else
                Me.CovIncrement.SetBaseUnits(UnitsManager.GetUnit(CType(CInt(Me.ObjectUnit.Value), EngineeringUnits)))
            End If

            'Send the change indexes/reupdate the conversion for the properties which are units dependant
            'to force the recalculation of the opposite conversion
            Me.CovIncrement.NotifyValueChanged(Me.CovIncrement, Nothing)
        End Sub

#End Region

    End Class

End Namespace
