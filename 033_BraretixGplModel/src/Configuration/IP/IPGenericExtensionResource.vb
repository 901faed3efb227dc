' Configures a subnet extension resource whose contents are driven by its chosen extension type.
' Changing ExtensionId looks up that extension's definition in GenericExtensionManager and
' rebuilds the name, address, byte orderings and the Points list from it. Each point added to
' Points raises Inserted, and the handler gives points without a positive Id a random Id that is
' unique within the list. A new resource gets the lowest address not used by other resources of
' this type, and validation rejects a configuration where another one shares the address. A
' private flag stops the rebuild's own property assignments from being handled again as user
' changes.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Compilation
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.Model.Shapes.Blocks.IP
Imports Braretix.Shared.Collections
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Xml

Namespace Configuration.IP
    <Serializable()>
    <Description("Subnet Extension")>
    <DefaultResourceMode(ResourceMode.Standalone Or
                        ResourceMode.Reuse Or
                        ResourceMode.WithNetworkInputs)>
    <ResourceConfigurationInfo("GenericExtension")>
    <ResourceBlockInfo(GetType(IPGenericExtension))>
    <ObjectXmlReader(GetType(IPResourceXmlReader))>
    <ObjectXmlWriter(GetType(IPResourceXmlWriter))>
    Public Class IPGenericExtensionResource
        Inherits IPResource

        Public Sub New(ByVal index As Integer)
            MyBase.New(index)
        End Sub
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' True only while ConfigureGenericExtensionProperties runs, so the property changes it
        ''' makes are not handled again by ShouldHandleChange; not serialized, so a loaded resource
        ''' starts with False.
        ''' </summary>
        <NonSerialized()>
        Private m_ManualChange As Boolean

        <Category("General")>
        <DisplayName("Object name")>
        <XmlVisible(False)>
        <SerializableProperty(False)>
        Public ReadOnly Property ObjectName() As ReflectionMemberProperty(Of String)
            Get
                Return Properties("ObjectName")
            End Get
        End Property

        ''' <summary>
        ''' The choices come from OnQueryExtensionIds, and a real change of this value triggers the
        ''' full rebuild in OnResourcePropertyChanged.
        ''' </summary>
        <Category("General")>
        <DisplayName("Extension type")>
        <XmlVisible(False)>
        <CustomEnumProvider("OnQueryExtensionIds", False, True)>
        <DefaultValue(-1)>
        <AutoSaveProperty(True)>
        <ResourceDrivenUserTrigger(True, True)>
        Public ReadOnly Property ExtensionId() As GenericProperty(Of Integer)
            Get
                Return Properties("ExtensionId")
            End Get
        End Property

        ''' <summary>
        ''' Kept within 1 to 10; for new resources InternalSetupResource replaces the default with
        ''' the next free address.
        ''' </summary>
        <Category("General")>
        <DisplayName("Address")>
        <Range(1, 10)>
        <DefaultValue(1)>
        Public ReadOnly Property MacAddress() As GenericProperty(Of Integer)
            Get
                Return Properties("MacAddress")
            End Get
        End Property


        <ValueRepresentation(ValueRepresentation.String)>
        <Browsable(False)>
        <DefaultValue(ModbusPointByteOrdering.NoSwap)>
        Public ReadOnly Property Int16ByteOrdering() As GenericProperty(Of ModbusPointByteOrdering)
            Get
                Return Properties("Int16ByteOrdering")
            End Get
        End Property

        <ValueRepresentation(ValueRepresentation.String)>
        <Browsable(False)>
        <DefaultValue(ModbusPointByteOrdering.NoSwap)>
        Public ReadOnly Property Int32ByteOrdering() As GenericProperty(Of ModbusPointByteOrdering)
            Get
                Return Properties("Int32ByteOrdering")
            End Get
        End Property

        <ValueRepresentation(ValueRepresentation.String)>
        <Browsable(False)>
        <DefaultValue(ModbusPointByteOrdering.NoSwap)>
        Public ReadOnly Property Int64ByteOrdering() As GenericProperty(Of ModbusPointByteOrdering)
            Get
                Return Properties("Int64ByteOrdering")
            End Get
        End Property

        <ValueRepresentation(ValueRepresentation.String)>
        <Browsable(False)>
        <DefaultValue(ModbusPointByteOrdering.NoSwap)>
        Public ReadOnly Property FloatByteOrdering() As GenericProperty(Of ModbusPointByteOrdering)
            Get
                Return Properties("FloatByteOrdering")
            End Get
        End Property

        <ValueRepresentation(ValueRepresentation.String)>
        <Browsable(False)>
        <DefaultValue(ModbusPointByteOrdering.NoSwap)>
        Public ReadOnly Property DoubleByteOrdering() As GenericProperty(Of ModbusPointByteOrdering)
            Get
                Return Properties("DoubleByteOrdering")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property Points() As GenericProperty(Of ObjectPropertyContainerCollection(Of IPGenericExtensionPoint))
            Get
                Return Properties("Points")
            End Get
        End Property

        ''' <summary>
        ''' The value is computed on read by GetFormattedObjectType rather than stored.
        ''' </summary>
        <Browsable(False)>
        <Reportable(True, 30, "Type")>
        Public ReadOnly Property ReportableType As CustomGenericProperty(Of String)
            Get
                Return Properties("ReportableType")
            End Get
        End Property

        ''' <summary>
        ''' Each key registered here must match the string its property getter uses for lookup.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            ' ObjectName is inserted at the position of ObjectDescription, placing it just before
            ' that property, and it is bound to the Name member by reflection.
            Properties.Insert(Properties.IndexOf(ObjectDescription), New ReflectionMemberProperty(Of String)(Me, "ObjectName", "Name"))

            Properties.Add(New GenericProperty(Of Integer)(Me, "ExtensionId"))
            Properties.Add(New GenericProperty(Of Integer)(Me, "MacAddress"))

            Properties.Add(New GenericProperty(Of ModbusPointByteOrdering)(Me, "Int16ByteOrdering"))
            Properties.Add(New GenericProperty(Of ModbusPointByteOrdering)(Me, "Int32ByteOrdering"))
            Properties.Add(New GenericProperty(Of ModbusPointByteOrdering)(Me, "Int64ByteOrdering"))
            Properties.Add(New GenericProperty(Of ModbusPointByteOrdering)(Me, "FloatByteOrdering"))
            Properties.Add(New GenericProperty(Of ModbusPointByteOrdering)(Me, "DoubleByteOrdering"))

            ' Points starts as an empty collection, which is the one the Inserted handler below is
            ' attached to.
            Properties.Add(New GenericProperty(Of ObjectPropertyContainerCollection(Of IPGenericExtensionPoint))(Me, "Points", New ObjectPropertyContainerCollection(Of IPGenericExtensionPoint)))

            Properties.Add(New CustomGenericProperty(Of String)(Me, "ReportableType", AddressOf GetFormattedObjectType))


            MacAddress.KeepDefaultOnClone = True

            ObjectName.PropertyResetValue = String.Empty

            Save()

            ' This handler is tied to the initial collection only; if Points later receives a
            ' different collection, OnResourcePropertyChanged moves the handler to it.
            AddHandler Points.Value.Inserted, AddressOf OnPointAdded

        End Sub
        Protected Overrides Sub InternalSetupResource()
            MyBase.InternalSetupResource()

            ' Only new resources get an automatic address; existing ones keep the address they
            ' already have.
            If IsNew Then
                MacAddress.Value = GetNextAvailableMacAddress()
                MacAddress.Save()
            End If
        End Sub

        ''' <summary>
        ''' All three conditions must hold: no rebuild is running, the resource is not being
        ''' deserialized, and the value really changed; setting ExtensionId from 3 to 3, for
        ''' example, is ignored.
        ''' </summary>
        Protected Function ShouldHandleChange(ByVal e As PropertyValueChangedEventArgs) As Boolean
            Return Not m_ManualChange AndAlso
                   Not InDeserializationProcess AndAlso
                   Not Equals(e.RootEvent.OldValue, e.RootEvent.NewValue)
        End Function

        Protected Overrides Sub OnResourcePropertyChanged(ByVal e As ResourcePropertyChangedEventArgs)

            ' The Inserted handler is rewired before the ShouldHandleChange check, so points added
            ' to a replacement collection still get Ids even when the replacement happens during
            ' deserialization.
            If e.RootEvent.Property Is Points Then
                If e.RootEvent.OldValue IsNot Nothing Then
                    RemoveHandler DirectCast(e.RootEvent.OldValue, ObjectPropertyContainerCollection(Of IPGenericExtensionPoint)).Inserted, AddressOf OnPointAdded
                End If
                If e.RootEvent.NewValue IsNot Nothing Then
                    AddHandler DirectCast(e.RootEvent.NewValue, ObjectPropertyContainerCollection(Of IPGenericExtensionPoint)).Inserted, AddressOf OnPointAdded
                End If
            End If

            If ShouldHandleChange(e) Then
                ' The Finally resets the flag even if the rebuild throws, so later changes are not
                ' silently ignored.
                m_ManualChange = True
                Try
                    If e.RootEvent.Property Is ExtensionId Then
                        ConfigureGenericExtensionProperties()
                    End If
                Finally
                    m_ManualChange = False
                End Try
            End If

            ' The base handler runs for every change, whether or not it was handled above.
            MyBase.OnResourcePropertyChanged(e)

        End Sub

        Private Sub ConfigureGenericExtensionProperties()
            ' An unknown extension id leaves every property unchanged.
            Dim genericExtension As GenericExtensionInfo = GenericExtensionManager.GetGenericExtensionInfo(ExtensionId.Value)
            If genericExtension Is Nothing Then
                Exit Sub
            End If
            Name = genericExtension.Name

            ' A non-negative StaticExtensionIndex fixes the address at index plus one and marks it
            ' non-operational, so index 2 gives address 3. When the new extension has no static
            ' index, an address fixed by an earlier extension is released and replaced by the next
            ' free one. An address that was never fixed is kept.
            If genericExtension.StaticExtensionIndex >= 0 Then
                MacAddress.AddAttribute(New OperationalAttribute(False))
                MacAddress.Value = genericExtension.StaticExtensionIndex + 1
            ElseIf MacAddress.HasAttribute(Of OperationalAttribute)() Then
                MacAddress.RemoveAttribute(Of OperationalAttribute)()
                MacAddress.Value = GetNextAvailableMacAddress()
            End If


            Int16ByteOrdering.Value = IPGenericExtensionToModbusConfigurationHelper.GetModbusInt16ByteOrdering(genericExtension)
            Int32ByteOrdering.Value = IPGenericExtensionToModbusConfigurationHelper.GetModbusInt32ByteOrdering(genericExtension)
            Int64ByteOrdering.Value = IPGenericExtensionToModbusConfigurationHelper.GetModbusInt64ByteOrdering(genericExtension)
            FloatByteOrdering.Value = IPGenericExtensionToModbusConfigurationHelper.GetModbusFloatByteOrdering(genericExtension)
            DoubleByteOrdering.Value = IPGenericExtensionToModbusConfigurationHelper.GetModbusDoubleByteOrdering(genericExtension)

            ' The point list is cleared and rebuilt. Bit and BitfieldExtended registers expand
            ' into one point per bitfield, all sharing the register address but each with its own
            ' Offset and Length. Other register types give one point per register, using the
            ' register's own default. Each Add raises Inserted, so OnPointAdded assigns Ids to the
            ' new points.
            Points.Value.Clear()
            For Each registerInfo As GenericExtensionRegisterInfo In genericExtension.GenericExtensionRegisterDataInfos
                If registerInfo.DataType = GenericExtensionRegisterDataType.Bit OrElse registerInfo.DataType = GenericExtensionRegisterDataType.BitfieldExtended Then
                    For Each field As GenericExtensionBitfieldInfo In registerInfo.Bitfields
                        Dim point As IPGenericExtensionPoint = Platform.CreateSurrogateInstance(Of IPGenericExtensionPoint)(DevicePlatform)
                        point.Key = field.Key
                        point.Name.Value = field.Name
                        point.RegisterType.Value = IPGenericExtensionToModbusConfigurationHelper.GetModbusRegisterType(registerInfo)
                        point.DataType.Value = IPGenericExtensionToModbusConfigurationHelper.GetModbusDataType(registerInfo)
                        point.AccessType.Value = IPGenericExtensionToModbusConfigurationHelper.GetModbusAccessType(registerInfo)
                        point.DefaultValue.Value = IPGenericExtensionToModbusConfigurationHelper.GetFieldDefaultValue(field, registerInfo)
                        point.AddressType.Value = ModbusPointAddressType.Decimal
                        point.Address.Value = registerInfo.Address
                        point.Offset.Value = field.Offset
                        point.Length.Value = field.Length
                        Points.Value.Add(point)
                    Next
                Else
                    Dim point As IPGenericExtensionPoint = Platform.CreateSurrogateInstance(Of IPGenericExtensionPoint)(DevicePlatform)
                    point.Key = registerInfo.Key
                    point.Name.Value = registerInfo.Name
                    point.RegisterType.Value = IPGenericExtensionToModbusConfigurationHelper.GetModbusRegisterType(registerInfo)
                    point.DataType.Value = IPGenericExtensionToModbusConfigurationHelper.GetModbusDataType(registerInfo)
                    point.AccessType.Value = IPGenericExtensionToModbusConfigurationHelper.GetModbusAccessType(registerInfo)
                    point.DefaultValue.Value = registerInfo.DefaultValue
                    point.AddressType.Value = ModbusPointAddressType.Decimal
                    point.Address.Value = registerInfo.Address
                    Points.Value.Add(point)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Tries addresses from 1 up to the platform's maximum for this resource type and returns
        ''' the first one no other resource of this type uses. With others at 1, 2 and 4, it returns
        ''' 3. When every slot is taken, or the maximum is below 1, it returns 1. The ordering does
        ''' not change which address is found.
        ''' </summary>
        Private Function GetNextAvailableMacAddress() As Integer
            Dim allSubnetGenericExtensions As List(Of IPGenericExtensionResource) = ResourceManager.GetResources(Of IPGenericExtensionResource)(True).FindAll(Function(res) res IsNot Me)
            Dim othersIPGenericExtensionOrdered As IEnumerable(Of IPGenericExtensionResource) = allSubnetGenericExtensions.OrderBy(Function(res) res.MacAddress.Value)

            Dim maximumNumberOfResource As Integer = Project.DevicePlatform.GetMaximumNumberOfResource(GetType(IPGenericExtensionResource))
            For index As Integer = 1 To maximumNumberOfResource
                Dim freeAddressIndex As Integer = index
                If othersIPGenericExtensionOrdered.FirstOrDefault(Function(otherDevice) otherDevice.MacAddress.Value = freeAddressIndex) Is Nothing Then
                    Return freeAddressIndex
                End If
            Next
            Return 1 'We are unable to find an empty slot: defaulting to value 1 (even if we know that there must be devices with 1 as address)
        End Function

        ''' <summary>
        ''' Lists every extension known to GenericExtensionManager, without the platform filtering
        ''' used by GetSupportedGenericExtensions.
        ''' </summary>
        Protected Function OnQueryExtensionIds() As List(Of PropertyEnumMember)
            Dim enumMembers As New List(Of PropertyEnumMember)

            For Each genericExtension As GenericExtensionInfo In GenericExtensionManager.GenericExtensions
                enumMembers.Add(New PropertyEnumMember(genericExtension.ExtensionId, genericExtension.Name))
            Next
            Return enumMembers
        End Function

        ''' <summary>
        ''' Skipped during deserialization, so loaded points keep their stored Ids.
        ''' </summary>
        Private Sub OnPointAdded(ByVal sender As Object, ByVal e As PowerListEventArgs(Of IPGenericExtensionPoint))
            If Not InDeserializationProcess Then
                GeneratePointId(e.Element)
            End If
        End Sub

        ''' <summary>
        ''' Acts only when the Id is not positive. It draws values from 1 to 65534, because the
        ''' upper bound of Next is exclusive, and retries until the value is not used by any point
        ''' in Points. It then saves the value. The generator is seeded from the clock ticks, masked
        ''' to a non-negative Integer.
        ''' </summary>
        Private Sub GeneratePointId(point As IPGenericExtensionPoint)
            If point.Id.Value <= 0 Then
                Dim randomGenerator As New Random(CInt(DateTime.Now.Ticks And &H7FFFFFFF))

                Do
                    Dim randomValue As Integer = randomGenerator.[Next](1, 65535)
                    Dim existingPoint As IPGenericExtensionPoint = Points.Value.FirstOrDefault(Function(loopPoint) loopPoint.Id.Value = randomValue)
                    If existingPoint Is Nothing Then
                        point.Id.Value = randomValue
                        point.Id.Save()
                    End If
                Loop While point.Id.Value <= 0
            End If
        End Sub

        ''' <summary>
        ''' Fails validation when any other resource of this type has the same address.
        ''' </summary>
        Public Overrides Sub ValidateConfiguration(platform As Platform)
            MyBase.ValidateConfiguration(platform)

            If IsMacAddressAlreadyInUse() Then
                Throw New InvalidConfigurationException("More than one subnet extension share the same address.")
            End If
        End Sub

        ''' <summary>
        ''' Compares this address against every other resource of this type from ResourceManager.
        ''' The resource itself is excluded so it does not match its own address.
        ''' </summary>
        Public Function IsMacAddressAlreadyInUse() As Boolean
            Dim allSubnetIPGenericExtension As List(Of IPGenericExtensionResource) = ResourceManager.GetResources(Of IPGenericExtensionResource)(True).FindAll(Function(res) res IsNot Me)
            Dim othersIPGenericExtension = allSubnetIPGenericExtension.OrderBy(Function(res) res.MacAddress.Value)
            Return othersIPGenericExtension.FirstOrDefault(Function(otherDevice) otherDevice.MacAddress.Value = MacAddress.Value) IsNot Nothing
        End Function

        ''' <summary>
        ''' Copies only into an AdvancedConfigurableResource. Its property validators are switched
        ''' off during the copy and restored to their previous state afterwards, even if the copy
        ''' throws. Any other kind of target receives nothing.
        ''' </summary>
        Public Overrides Sub CopyTo(resource As ConfigurableResource)
            Dim advancedResource As AdvancedConfigurableResource = TryCast(resource, AdvancedConfigurableResource)
            If advancedResource IsNot Nothing Then
                Dim isEnabled As Boolean = advancedResource.PropertyValidatorsEnabled
                advancedResource.PropertyValidatorsEnabled = False
                Try
                    MyBase.CopyTo(advancedResource)
                Finally
                    advancedResource.PropertyValidatorsEnabled = isEnabled
                End Try
            End If

        End Sub

        ''' <summary>
        ''' Returns an empty list when there is no device platform. Otherwise it returns the
        ''' extensions supported by that platform and its extension device names.
        ''' </summary>
        Public Function GetSupportedGenericExtensions() As List(Of GenericExtensionInfo)
            Dim resourceGenericExtensions As New List(Of GenericExtensionInfo)
            If DevicePlatform IsNot Nothing Then
                resourceGenericExtensions.AddRange(GenericExtensionManager.GetSupportedGenericExtensions(DevicePlatform, IPDeviceTemplateManager.Instance.GetSupportedExtensionDeviceNames(DevicePlatform)))
            End If

            Return resourceGenericExtensions
        End Function

        ''' <summary>
        ''' Returns the name of the supported extension whose id matches ExtensionId. An id that is
        ''' not supported on the current platform, or the case of no platform, gives an empty
        ''' string.
        ''' </summary>
        Private Function GetFormattedObjectType() As String
            For Each supportedGenericExtension As GenericExtensionInfo In GetSupportedGenericExtensions()
                If ExtensionId.Value = supportedGenericExtension.ExtensionId Then
                    Return supportedGenericExtension.Name
                End If
            Next
            Return ""
        End Function
    End Class
End Namespace
