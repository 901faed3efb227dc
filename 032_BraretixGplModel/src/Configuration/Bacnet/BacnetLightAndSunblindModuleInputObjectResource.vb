' Models the BACnet input object that belongs to one light and sunblind module input, with all of
' its settings kept as named entries in the inherited Properties collection. ObjectUnit stores a
' state-text enumeration key, and InvalidEnumID marks it as unset. The Enumeration property and
' ValidateConfiguration resolve that key through a StateTextResource. On a new resource, the
' binder started in InternalSetupResource may fill in the key, using FindStateTextEnumerationId to
' copy it from a sibling object. GetObjectIdentifier builds the BACnet identifier from the stored
' object type and the resource index.
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Units
Imports Braretix.Gpl.Model.CustomEnumerations

Namespace Configuration.Bacnet

    <Serializable()>
    <Description("Light Sunblind Input Object")>
    <DefaultResourceMode(ResourceMode.MultipleIndexes Or ResourceMode.MultipleResources Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed Or ResourceMode.Dynamic)>
    <FixedResourceQuantity(Int32.MaxValue)>
    Public Class BacnetLightAndSunblindModuleInputObjectResource
        Inherits BacnetObjectResource
        Implements IEnumerationResource
        Implements IStateTextEnumerationProvider

        ''' <summary>
        ''' Sentinel kept in ObjectUnit while no state-text enumeration is chosen; it is also the
        ''' initial value set in InitializeProperties and fits the unsigned 8-bit range of that
        ''' property.
        ''' </summary>
        Public Const InvalidEnumID As Integer = 255

        Public Overrides ReadOnly Property ObjectName As StringProperty
            Get
                ' Each getter looks its property up by the name registered in
                ' InitializeProperties, so the two strings must stay identical.
                Return Me.Properties.Item("ObjectName")
            End Get
        End Property

        Public ReadOnly Property ObjectUnit As ScalarProperty
            Get
                Return Me.Properties.Item("ObjectUnit")
            End Get
        End Property

        Public ReadOnly Property CovPeriod As ScalarWithUnitsProperty
            Get
                Return Me.Properties.Item("CovPeriod")
            End Get
        End Property

        Public ReadOnly Property CovMinSendTime As ScalarWithUnitsProperty
            Get
                Return Me.Properties.Item("CovMinSendTime")
            End Get
        End Property

        Public ReadOnly Property CovIncrement As ScalarWithUnitsProperty
            Get
                Return Me.Properties.Item("CovIncrement")
            End Get
        End Property

        Public Overrides ReadOnly Property ObjectType As ScalarProperty
            Get
                Return Me.Properties.Item("ObjectType")
            End Get
        End Property

        Public Overrides ReadOnly Property Visible As BooleanProperty
            Get
                Return Me.Properties.Item("Visible")
            End Get
        End Property

        Public Overrides Function GetObjectType() As BacnetObjectType
            ' The stored scalar is cast straight to BacnetObjectType; GetObjectIdentifier picks
            ' the BACnet object type from this result.
            Return CType(ObjectType.Value, BacnetObjectType)
        End Function

        Public ReadOnly Property DefaultState As ScalarProperty
            Get
                Return Me.Properties.Item("DefaultState")
            End Get
        End Property

        Public ReadOnly Property DefaultValueProperty As ResourceProperty Implements IStateTextEnumerationProvider.DefaultValueProperty
            Get
                ' DefaultState is left out of both the binary stream and serialization, so the
                ' default value it supplies is not persisted.
                Return Me.DefaultState
            End Get
        End Property

        Public ReadOnly Property EnumerationProperty As ResourceProperty Implements IStateTextEnumerationProvider.EnumerationProperty
            Get
                ' ObjectUnit is reused as the enumeration holder: its value is the enumeration
                ' key, not an engineering unit.
                Return Me.ObjectUnit
            End Get
        End Property

        Public ReadOnly Property IsEnumActive As Boolean Implements IStateTextEnumerationProvider.IsEnumActive
            Get
                Return Me.Enumeration IsNot Nothing
            End Get
        End Property

        Public Property Enumeration As Enumeration Implements IEnumerationResource.Enumeration
            Get
                Dim enumerationValue As Enumeration = Nothing
                ' Returns Nothing when there is no project, when ObjectUnit is missing, or when
                ' the key is the 255 sentinel; otherwise the key is looked up as a string, e.g. 7
                ' becomes "7".
                If Project IsNot Nothing AndAlso Me.ObjectUnit IsNot Nothing AndAlso Me.ObjectUnit.Value <> InvalidEnumID Then
                    enumerationValue = (CType(Project.ResourceManager.CreateInactiveResource(GetType(StateTextResource), 0), StateTextResource)).GetEnumerationFromKey(CStr(Me.ObjectUnit.Value))
                End If
                Return enumerationValue
            End Get
            Set(value As Enumeration)
                ' Assigning Nothing leaves ObjectUnit unchanged, so the enumeration cannot be
                ' cleared through this setter.
                If value IsNot Nothing Then
                    Me.ObjectUnit.Value = CDbl(value.Key)
                End If
            End Set
        End Property

        Private ReadOnly Property IStateTextEnumerationProvider_StateTextEnumerationBindings As List(Of StateTextEnumerationBindingInfo) Implements IStateTextEnumerationProvider.StateTextEnumerationBindings
            Get
                ' The binding always offers the fixed "BacnetLightSunblindInputSignal"
                ' enumeration, writes into ObjectUnit, and uses FindStateTextEnumerationId as the
                ' callback for finding an id.
                Dim enumeration As Enumeration = LightAndSunblindModuleManager.GetLightAndSunblindEnumeration("BacnetLightSunblindInputSignal")
                Return New List(Of StateTextEnumerationBindingInfo)() From {
                    New StateTextEnumerationBindingInfo(enumeration, Me.ObjectUnit, New FindStateTextEnumerationIdCallback(AddressOf FindStateTextEnumerationId))
                }
            End Get
        End Property

        Private ReadOnly Property IStateTextEnumerationProvider_ResourceManager As ResourceManager Implements IStateTextEnumerationProvider.ResourceManager
            Get
                Return Me.ResourceManager
            End Get
        End Property

        ''' <summary>
        ''' Base for BACnet instance numbers; GetObjectIdentifier adds Index + 1 to it.
        ''' </summary>
        Private Const _ObjectInstanceIdOffset As Integer = 2000

        Public Sub New(ByVal index As Integer)
            MyBase.New(index)
        End Sub

        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' The properties must be added before the accessors below are used, because each accessor
        ''' reads from Properties by name.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            Me.Properties.Add(New StringProperty(Me, "ObjectName", 32))
            Me.Properties.Add(New ScalarProperty(Me, "ObjectUnit", ScalarPropertyType.UnsignedInteger8Bits))
            Me.Properties.Add(New ScalarWithUnitsProperty(Me, "CovPeriod", ScalarPropertyType.UnsignedInteger16Bits, UnitsManager.GetUnit(EngineeringUnits.UNITS_SECONDS)))
            Me.Properties.Add(New ScalarWithUnitsProperty(Me, "CovMinSendTime", ScalarPropertyType.UnsignedInteger16Bits, UnitsManager.GetUnit(EngineeringUnits.UNITS_SECONDS)))
            Me.Properties.Add(New ScalarWithUnitsProperty(Me, "CovIncrement", ScalarPropertyType.Real32Bits))
            Me.Properties.Add(New ScalarProperty(Me, "ObjectType", ScalarPropertyType.UnsignedInteger8Bits))
            Me.Properties.Add(New BooleanProperty(Me, "Visible"))
            Me.Properties.Add(New ScalarProperty(Me, "DefaultState", ScalarPropertyType.UnsignedInteger8Bits))
            ' Visible stays serializable but is kept out of the binary stream; DefaultState is
            ' kept out of both.
            Me.DefaultState.IncludeInBinaryStream = False
            Me.DefaultState.CanBeSerialized = False
            Me.ObjectUnit.Value = InvalidEnumID
            Me.Visible.IncludeInBinaryStream = False
            ' Defaults: minimum COV send time 5 s and COV period 300 s, both with seconds units;
            ' the increment starts at 1 with its units frozen.
            Me.CovMinSendTime.Value = 5
            Me.CovPeriod.Value = 300
            Me.CovIncrement.Value = 1
            Me.CovIncrement.FreezeUnits = True
            Me.Save()
        End Sub

        Protected Overrides Sub InternalSetupResource()
            MyBase.InternalSetupResource()
            ' Binding runs only for new resources, so a loaded object keeps its stored ObjectUnit
            ' key.
            If Me.IsNew Then
                Dim stateTextEnumProvider As New StateTextEnumerationBinder(Me)
                stateTextEnumProvider.Bind()
            End If
        End Sub

        Public Overrides Function GetDefaultNameToDisplay() As String
            ' The name is taken from the source of the first relation targeting this object, which
            ' is cast to the owning input resource; with no such relation, the base name is used.
            If Me.GetRelationsAsTarget().Count > 0 Then
                Return CType(Me.GetRelationsAsTarget()(0).FromResource, BacnetLightAndSunblindModuleInputResource).GetDefaultNameToDisplay
            Else
                Return MyBase.GetDefaultNameToDisplay
            End If
        End Function

        Public Overrides Function GetObjectIdentifier() As ObjectIdentifier
            ' For example, Index 4 with type MultiState gives MultiStateInput 2005 (2000 + 4 + 1);
            ' any type other than Binary or MultiState gives an AnalogInput.
            Select Case GetObjectType()
                Case BacnetObjectType.Binary
                    Return New ObjectIdentifier(Braretix.Network.Data.Bacnet.ObjectType.BinaryInput, _ObjectInstanceIdOffset + Me.Index + 1)
                Case BacnetObjectType.MultiState
                    Return New ObjectIdentifier(Braretix.Network.Data.Bacnet.ObjectType.MultiStateInput, _ObjectInstanceIdOffset + Me.Index + 1)
                Case Else
                    Return New ObjectIdentifier(Braretix.Network.Data.Bacnet.ObjectType.AnalogInput, _ObjectInstanceIdOffset + Me.Index + 1)
            End Select
        End Function

        Private Function FindStateTextEnumerationId(ByVal prop As ResourceProperty) As Integer
            ' Scans every resource of this same type, skips this one, and returns the first one
            ' whose property of the same name holds a key other than 255.
            Dim resList As List(Of ResourceUsageInfo) = ResourceManager.GetResources(Me.GetType(), True)
            For Each res As BacnetResource In resList
                If Not res Is Me Then
                    If res.Properties.Contains(prop.Name) Then
                        If Not res.Properties.Item(prop.Name).Value = BacnetLightAndSunblindModuleInputObjectResource.InvalidEnumID Then
                            Return CInt(res.Properties.Item(prop.Name).Value)
                        End If
                    End If
                End If
            Next
            ' -1 is returned when no sibling has a usable key.
            Return -1
        End Function

        ''' <summary>
        ''' ObjectUnit changes update the CovIncrement units. Deserialization does the same, so a
        ''' loaded increment has no units either.
        ''' </summary>
        Protected Overrides Sub OnResourcePropertyChanged(ByVal e As ResourcePropertyChangedEventArgs)
            MyBase.OnResourcePropertyChanged(e)
            If e.Property Is Me.ObjectUnit Then
                UpdateCovIncrementUnit()
            End If
        End Sub

        Protected Overrides Sub OnAfterDeserialization(ByVal info As System.Runtime.Serialization.SerializationInfo)
            MyBase.OnAfterDeserialization(info)
            UpdateCovIncrementUnit()
        End Sub

        ''' <summary>
        ''' ObjectUnit holds a state-text enumeration key, not an engineering unit, so the base
        ''' units are cleared. The change notification follows, so listeners see the new units.
        ''' </summary>
        Private Sub UpdateCovIncrementUnit()
            Me.CovIncrement.SetBaseUnits(Nothing)
            Me.CovIncrement.NotifyValueChanged(Me.CovIncrement, Nothing)
        End Sub

    End Class

End Namespace
