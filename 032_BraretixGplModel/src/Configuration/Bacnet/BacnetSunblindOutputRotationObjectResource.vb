' Models the BACnet output object for a sunblind's rotation, with its COV increment measured in
' angular degrees by default. InitializeProperties registers the name, unit, COV timing and
' increment, object type and visibility properties and gives them defaults. The typed accessors
' read those properties back by name. GetObjectIdentifier turns the stored object type and the
' resource index into an output identifier in steps of ten from 3002. A change to ObjectUnit, and
' the end of deserialization, both route through UpdateCovIncrementUnit, which rebases the
' increment on that unit and announces the change.
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Naming
Imports Braretix.Shared.Properties

Namespace Configuration.Bacnet


    ''' <summary>
    ''' Mirrors the light output and sunblind translation object resources. The differences are the
    ''' instance numbering, the related sunblind source resource and the degree-based increment.
    ''' </summary>
    <Serializable>
    <ComponentModel.Description("Sunblind Output Rotation Object")>
    <DefaultResourceMode(ResourceMode.MultipleIndexes Or ResourceMode.MultipleResources Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed Or ResourceMode.Dynamic)>
    <FixedResourceQuantity(Integer.MaxValue)>
    Public Class BacnetSunblindOutputRotationObjectResource
        Inherits BacnetObjectResource

        ''' <summary>
        ''' Instance number is 3002 + Index * IndexOffsetMultiplier, so Index 0 gives 3002 and Index
        ''' 3 gives 3032. The translation resource uses 3001 with the same step of ten, so the two
        ''' objects for one index are adjacent, e.g. 3031 and 3032.
        ''' </summary>
        Private Const ObjectInstanceIdOffset As Integer = 3002
        Private Const IndexOffsetMultiplier As Integer = 10

        ''' <summary>
        ''' Each accessor must use the exact name string registered in InitializeProperties, or the
        ''' lookup and DirectCast fail.
        ''' </summary>
        Public Overrides ReadOnly Property ObjectName As StringProperty
            Get
                Return DirectCast(Properties.Item("ObjectName"), StringProperty)
            End Get
        End Property

        Public ReadOnly Property ObjectUnit As ScalarProperty
            Get
                Return DirectCast(Properties.Item("ObjectUnit"), ScalarProperty)
            End Get
        End Property

        Public ReadOnly Property CovPeriod As ScalarWithUnitsProperty
            Get
                Return DirectCast(Properties.Item("CovPeriod"), ScalarWithUnitsProperty)
            End Get
        End Property

        Public ReadOnly Property CovMinSendTime As ScalarWithUnitsProperty
            Get
                Return DirectCast(Properties.Item("CovMinSendTime"), ScalarWithUnitsProperty)
            End Get
        End Property

        Public ReadOnly Property CovIncrement As ScalarWithUnitsProperty
            Get
                Return DirectCast(Properties.Item("CovIncrement"), ScalarWithUnitsProperty)
            End Get
        End Property

        Public Overrides ReadOnly Property ObjectType As ScalarProperty
            Get
                Return DirectCast(Properties.Item("ObjectType"), ScalarProperty)
            End Get
        End Property

        Public Overrides ReadOnly Property Visible As BooleanProperty
            Get
                Return DirectCast(Properties.Item("Visible"), BooleanProperty)
            End Get
        End Property

        Public Overrides Function GetObjectType() As BacnetObjectType
            ' Casts the stored unsigned 8-bit value directly to the enum; there is no range check
            ' here.
            Return CType(ObjectType.Value, BacnetObjectType)
        End Function

        Public Sub New(ByVal index As Integer)
            MyBase.New(index)
        End Sub

        ''' <summary>
        ''' Standard serialization constructor
        ''' </summary>
        ''' <param name="info">The serialization info.</param>
        ''' <param name="context">The streaming context.</param>
        Protected Sub New(ByVal info As Runtime.Serialization.SerializationInfo, ByVal context As Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' Initialize properties. Generally relies on an abstract method that will force derived classes to implement it.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            ' All properties are added before any accessor is used, because each accessor resolves
            ' its property by name.
            Properties.Add(New StringProperty(Me, "ObjectName", 32))
            Properties.Add(New ScalarProperty(Me, "ObjectUnit", ScalarPropertyType.UnsignedInteger8Bits))
            Properties.Add(New ScalarWithUnitsProperty(Me, "CovPeriod", ScalarPropertyType.UnsignedInteger16Bits, UnitsManager.GetUnit(EngineeringUnits.Seconds)))
            Properties.Add(New ScalarWithUnitsProperty(Me, "CovMinSendTime", ScalarPropertyType.UnsignedInteger16Bits, UnitsManager.GetUnit(EngineeringUnits.Seconds)))
            ' Unlike the light resource, the increment starts with a degrees base unit, matching
            ' the ObjectUnit default set just below.
            Properties.Add(New ScalarWithUnitsProperty(Me, "CovIncrement", ScalarPropertyType.Real32Bits, UnitsManager.GetUnit(EngineeringUnits.DegreesAngular)))
            Properties.Add(New ScalarProperty(Me, "ObjectType", ScalarPropertyType.UnsignedInteger8Bits))
            Properties.Add(New BooleanProperty(Me, "Visible"))

            ObjectUnit.Value = CDbl(EngineeringUnits.DegreesAngular)
            ' Visible is excluded from the binary stream.
            Visible.IncludeInBinaryStream = False

            ' Cov-Increment Should be 1 Degree by default, forced to this unit
            CovMinSendTime.Value = 5
            ' In seconds, 5 * 60 is 300; CovMinSendTime above is 5 seconds.
            CovPeriod.Value = 5 * 60
            CovIncrement.Value = 1
            CovIncrement.FreezeUnits = True

            ' Save is called once every property has been added and given its default.
            Save()
        End Sub

        Public Overrides Function GetDefaultNameToDisplay() As String
            ' Uses the first relation that targets this object. Its source must be a
            ' BacnetSunblindOutputResource, or the CType cast throws. With no relation, the base
            ' class name is returned.
            If GetRelationsAsTarget().Count > 0 Then
                Return CType(GetRelationsAsTarget()(0).FromResource, BacnetSunblindOutputResource).GetDefaultNameToDisplay()
            Else
                Return MyBase.GetDefaultNameToDisplay()
            End If
        End Function

        Public Overrides Function GetObjectIdentifier() As ObjectIdentifier
            ' Only the object type differs between branches. For example, Index 1 with Binary
            ' gives BinaryOutput 3012, and an unlisted type value gives AnalogOutput 3012.
            Select Case GetObjectType()
                Case BacnetObjectType.Binary
                    Return New ObjectIdentifier(Global.Braretix.Network.Data.Bacnet.ObjectType.BinaryOutput, ObjectInstanceIdOffset + Index * IndexOffsetMultiplier)
                Case BacnetObjectType.MultiState
                    Return New ObjectIdentifier(Global.Braretix.Network.Data.Bacnet.ObjectType.MultiStateOutput, ObjectInstanceIdOffset + Index * IndexOffsetMultiplier)
                Case Else
                    Return New ObjectIdentifier(Global.Braretix.Network.Data.Bacnet.ObjectType.AnalogOutput, ObjectInstanceIdOffset + Index * IndexOffsetMultiplier)
            End Select
        End Function

        Public Overrides Function HasPriorityTable() As Boolean
            ' Always True for this output object.
            Return True
        End Function

        Protected Overrides Sub OnResourcePropertyChanged(ByVal e As ResourcePropertyChangedEventArgs)
            ' Runs the base handler first. The increment unit is only updated when the changed
            ' property is this resource's own ObjectUnit instance, compared by reference.
            MyBase.OnResourcePropertyChanged(e)
            If ReferenceEquals(e.Property, ObjectUnit) Then
                UpdateCovIncrementUnit()
            End If
        End Sub

        Protected Overrides Sub OnAfterDeserialization(ByVal info As Runtime.Serialization.SerializationInfo)
            MyBase.OnAfterDeserialization(info)
            ' Brings the increment's base unit in line with the deserialized ObjectUnit, which may
            ' differ from the degrees set at construction.
            UpdateCovIncrementUnit()
        End Sub

        Private Sub UpdateCovIncrementUnit()
            ' Every other value is cast to EngineeringUnits and resolved by UnitsManager. With the
            ' DegreesAngular default, the increment stays in degrees.
            If (ObjectUnit.Value = 95) Then 'No units
                CovIncrement.SetBaseUnits(Nothing)
            Else
                CovIncrement.SetBaseUnits(UnitsManager.GetUnit(CType(ObjectUnit.Value, EngineeringUnits)))
            End If

            ' Fired after either branch so listeners re-read the increment with its new base unit.
            CovIncrement.NotifyValueChanged(CovIncrement, Nothing)
        End Sub
    End Class
End Namespace
