' Models a Modbus device as a configurable resource whose settings are named entries in the
' inherited Properties collection; InitializeProperties creates them, and the typed accessors read
' them back by name. The device talks either over TCP/IP (AttachedNetwork -1) or through an RS-485
' network resource. That choice sets address limits, validators and field visibility through
' OnAttachedNetworkChanged. The device owns a collection of points whose insert events give each
' point a random unique id and set it up, except while deserializing. Setup derives an address for
' new devices, validation checks address clashes and every point, and the reference methods report
' and retarget resources that points refer to.
Imports Braretix.Gpl.Model.Shapes.Blocks.IP
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Collections
Imports System.ComponentModel
Imports System.Net
Namespace Configuration.IP
    ''' <summary>
    ''' The XML reader and writer attributes route persistence through the shared IP resource reader
    ''' and writer. ResourceBlockInfo ties this configuration to the IPModbusDevice block type.
    ''' </summary>
    <ResourceConfigurationInfo("ModbusDevice"), DefaultResourceMode(ResourceMode.AllModes), Serializable, Description("Modbus Device"), ResourceBlockInfo(GetType(IPModbusDevice))>
    <Braretix.Shared.ObjectRead.Xml.ObjectXmlReader(GetType(IPResourceXmlReader)), Braretix.Shared.ObjectWrite.Xml.ObjectXmlWriter(GetType(IPResourceXmlWriter))>
    Public Class IPModbusDeviceResource
        Inherits IPResource
        Implements IResourcesReferrer
        Implements IIPPointComponentIdGenerator
        Implements IIPPointComponentEnumerable


#Region "Properties"

        ''' <summary>
        ''' Reflection-backed view of the inherited Name. It is not serialized as its own property
        ''' but appears in XML as the Name element.
        ''' </summary>
        <DisplayName("Object name"), Category("General"), SerializableProperty(False), XmlElementName("Name")>
        Public Overridable ReadOnly Property ObjectName As ReflectionMemberProperty(Of String)
            Get
                Return Properties("ObjectName")
            End Get
        End Property

        ''' <summary>
        ''' Holds either -1 for no heartbeat or the Id of one of this device's points, as offered by
        ''' OnGetHeartbeatPointList.
        ''' </summary>
        <DisplayName("Heartbeat point"), Category("Modbus"), DefaultValue(-1), CustomEnumProvider("OnGetHeartbeatPointList", False)>
        Public ReadOnly Property HeartbeatPoint As GenericProperty(Of Integer)
            Get
                Return Properties("HeartbeatPoint")
            End Get
        End Property

        ''' <summary>
        ''' Holds -1 for TCP/IP, or an RS-485 network resource's index plus one. The default 1
        ''' therefore selects the network at index 0.
        ''' </summary>
        <DisplayName("Network"), Category("Modbus"), DefaultValue(1), CustomEnumProvider("OnGetAttachedNetworkList", False)>
        Public ReadOnly Property AttachedNetwork As GenericProperty(Of Integer)
            Get
                Return Properties("AttachedNetwork")
            End Get
        End Property

        ''' <summary>
        ''' The attributes here are the defaults. AssignIPAddressAttributes replaces them whenever
        ''' the attached network changes, making the field operational and XML-visible only for
        ''' TCP/IP.
        ''' </summary>
        <DisplayName("IP address"), Category("Modbus"), DefaultValue("0.0.0.0"), Operational(False), XmlVisible(False), CustomValidator("OnValidateIPAddress")>
        Public ReadOnly Property IPAddress As GenericProperty(Of String)
            Get
                Return Properties("IPAddress")
            End Get
        End Property

        ''' <summary>
        ''' 502 is the standard Modbus TCP port. AssignIPPortAttributes rewrites these attributes in
        ''' the same way as for IPAddress.
        ''' </summary>
        <DisplayName("IP port"), Category("Modbus"), DefaultValue(502), Range(1, 65535), Operational(False), XmlVisible(False)>
        Public ReadOnly Property IPPort As GenericProperty(Of Integer)
            Get
                Return Properties("IPPort")
            End Get
        End Property

        ''' <summary>
        ''' The Modbus unit address. The range declared here allows 1 to 247, and
        ''' AssignMacAddressAttributes raises the upper bound to 255 for TCP/IP.
        ''' </summary>
        <DisplayName("Address"), Category("Modbus"), DefaultValue(1), Range(1, 247), CustomValidator("OnValidateMACAddress")>
        Public ReadOnly Property MacAddress As GenericProperty(Of Integer)
            Get
                Return Properties("MacAddress")
            End Get
        End Property

        ''' <summary>
        ''' The byte-ordering options offered for each numeric type come from
        ''' OnGetByteOrderingFlags, which narrows the list by the width of the type.
        ''' </summary>
        <DisplayName("Int16 byte ordering"), Category("Encoding"), DefaultValue(ModbusPointByteOrdering.NoSwap), CustomEnumProvider("OnGetByteOrderingFlags"), ValueRepresentation(Braretix.Shared.Properties.ValueRepresentation.Simulator)>
        Public ReadOnly Property Int16ByteOrdering As GenericProperty(Of ModbusPointByteOrdering)
            Get
                Return Properties("Int16ByteOrdering")
            End Get
        End Property

        <DisplayName("Int32 byte ordering"), Category("Encoding"), DefaultValue(ModbusPointByteOrdering.NoSwap), CustomEnumProvider("OnGetByteOrderingFlags"), ValueRepresentation(Braretix.Shared.Properties.ValueRepresentation.Simulator)>
        Public ReadOnly Property Int32ByteOrdering As GenericProperty(Of ModbusPointByteOrdering)
            Get
                Return Properties("Int32ByteOrdering")
            End Get
        End Property

        <DisplayName("Int64 byte ordering"), Category("Encoding"), DefaultValue(ModbusPointByteOrdering.NoSwap), CustomEnumProvider("OnGetByteOrderingFlags"), ValueRepresentation(Braretix.Shared.Properties.ValueRepresentation.Simulator)>
        Public ReadOnly Property Int64ByteOrdering As GenericProperty(Of ModbusPointByteOrdering)
            Get
                Return Properties("Int64ByteOrdering")
            End Get
        End Property

        <DisplayName("Float byte ordering"), Category("Encoding"), DefaultValue(ModbusPointByteOrdering.NoSwap), CustomEnumProvider("OnGetByteOrderingFlags"), ValueRepresentation(Braretix.Shared.Properties.ValueRepresentation.Simulator)>
        Public ReadOnly Property FloatByteOrdering As GenericProperty(Of ModbusPointByteOrdering)
            Get
                Return Properties("FloatByteOrdering")
            End Get
        End Property

        <DisplayName("Double byte ordering"), Category("Encoding"), DefaultValue(ModbusPointByteOrdering.NoSwap), CustomEnumProvider("OnGetByteOrderingFlags"), ValueRepresentation(Braretix.Shared.Properties.ValueRepresentation.Simulator)>
        Public ReadOnly Property DoubleByteOrdering As GenericProperty(Of ModbusPointByteOrdering)
            Get
                Return Properties("DoubleByteOrdering")
            End Get
        End Property

        <DisplayName("Supports write multiple coils"), Category("Options"), DefaultValue(True)>
        Public ReadOnly Property SupportsWriteMultipleCoils As GenericProperty(Of Boolean)
            Get
                Return Properties("SupportsWriteMultipleCoils")
            End Get
        End Property

        <DisplayName("Supports write multiple registers"), Category("Options"), DefaultValue(True)>
        Public ReadOnly Property SupportsWriteMultipleRegisters As GenericProperty(Of Boolean)
            Get
                Return Properties("SupportsWriteMultipleRegisters")
            End Get
        End Property

        ''' <summary>
        ''' The limits on this and the next three properties (2000, 1968, 125, 123) match the Modbus
        ''' per-request maximums for reading coils, writing coils, reading registers and writing
        ''' registers.
        ''' </summary>
        <DisplayName("Maximum read coils"), Category("Options"), DefaultValue(2000)>
        <Range(1, 2000)>
        Public ReadOnly Property MaxReadCoils() As GenericProperty(Of Integer)
            Get
                Return Properties("MaxReadCoils")
            End Get
        End Property

        <DisplayName("Maximum write coils"), Category("Options"), DefaultValue(1968)>
        <Range(1, 1968)>
        Public ReadOnly Property MaxWriteCoils() As GenericProperty(Of Integer)
            Get
                Return Properties("MaxWriteCoils")
            End Get
        End Property

        <DisplayName("Maximum read registers"), Category("Options"), DefaultValue(125)>
        <Range(1, 125)>
        Public ReadOnly Property MaxReadRegisters() As GenericProperty(Of Integer)
            Get
                Return Properties("MaxReadRegisters")
            End Get
        End Property

        <DisplayName("Maximum write registers"), Category("Options"), DefaultValue(123)>
        <Range(1, 123)>
        Public ReadOnly Property MaxWriteRegisters() As GenericProperty(Of Integer)
            Get
                Return Properties("MaxWriteRegisters")
            End Get
        End Property

        ''' <summary>
        ''' Stored under the XML element PollingTimeout. Its unit is fixed to seconds in
        ''' InitializeProperties.
        ''' </summary>
        <DisplayName("Request timeout"), Category("Options"), DefaultValue(1), XmlElementName("PollingTimeout")>
        Public Overridable ReadOnly Property RequestTimeout As Network.Data.PropertyWithUnits(Of Single)
            Get
                Return Properties("RequestTimeout")
            End Get
        End Property

        ''' <summary>
        ''' Stored under the XML element Throttle. It is also frozen to seconds, and the default 0
        ''' means no delay value is set.
        ''' </summary>
        <DisplayName("Request throttle"), Category("Options"), DefaultValue(0), XmlElementName("Throttle")>
        Public Overridable ReadOnly Property Throttle As Network.Data.PropertyWithUnits(Of Single)
            Get
                Return Properties("Throttle")
            End Get
        End Property

        ''' <summary>
        ''' The points collection is replaced as a whole value, so OnResourcePropertyChanged moves
        ''' the insert handlers to each new collection.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property Points As GenericProperty(Of ObjectPropertyContainerCollection(Of IPModbusPoint))
            Get
                Return Properties("Points")
            End Get
        End Property

        ''' <summary>
        ''' Exposes the same point collection through the shared point-enumeration interface,
        ''' without copying it.
        ''' </summary>
        <Browsable(False)>
        Private ReadOnly Property IIPPointComponentEnumerable_Points As IEnumerable(Of IIPPointComponent) Implements IIPPointComponentEnumerable.Points
            Get
                Return Points.Value
            End Get
        End Property

        Public Overridable ReadOnly Property SupportsResourcesReference As Boolean Implements IResourcesReferrer.SupportsResourcesReference
            Get
                Return True
            End Get
        End Property

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Index is passed to the base resource, where it identifies this resource among its kind.
        ''' </summary>
        Sub New(index As Integer)
            MyBase.New(index)
        End Sub

        ''' <summary>
        ''' Deserialization constructor. Properties are rebuilt by the base class, and point
        ''' handlers react to the restored collection through OnResourcePropertyChanged.
        ''' </summary>
        Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' Availability depends only on whether the platform's device template supports the
        ''' ModbusDevice component.
        ''' </summary>
        Public Shared Function IsSupportedByPlatform(platform As Platforms.IP.IPPlatform) As Boolean
            Return platform.DeviceTemplate.IsComponentSupported("ModbusDevice")
        End Function

#End Region

#Region "Overrides"

        ''' <summary>
        ''' Registration order sets the order in which properties are listed. Every accessor above
        ''' relies on the string names used here.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()
            ' ObjectName is inserted just before ObjectDescription rather than appended, so it is
            ' listed ahead of it.
            Properties.Insert(Properties.IndexOf(ObjectDescription), New ReflectionMemberProperty(Of String)(Me, "ObjectName", "Name"))
            Properties.Add(New GenericProperty(Of Integer)(Me, "AttachedNetwork"))
            Properties.Add(New GenericProperty(Of String)(Me, "IPAddress"))
            Properties.Add(New GenericProperty(Of Integer)(Me, "IPPort"))
            Properties.Add(New GenericProperty(Of Integer)(Me, "MacAddress"))
            Properties.Add(New GenericProperty(Of Integer)(Me, "HeartbeatPoint"))
            Properties.Add(New GenericProperty(Of ModbusPointByteOrdering)(Me, "Int16ByteOrdering"))
            Properties.Add(New GenericProperty(Of ModbusPointByteOrdering)(Me, "Int32ByteOrdering"))
            Properties.Add(New GenericProperty(Of ModbusPointByteOrdering)(Me, "Int64ByteOrdering"))
            Properties.Add(New GenericProperty(Of ModbusPointByteOrdering)(Me, "FloatByteOrdering"))
            Properties.Add(New GenericProperty(Of ModbusPointByteOrdering)(Me, "DoubleByteOrdering"))
            Properties.Add(New GenericProperty(Of Boolean)(Me, "SupportsWriteMultipleCoils"))
            Properties.Add(New GenericProperty(Of Boolean)(Me, "SupportsWriteMultipleRegisters"))
            Properties.Add(New GenericProperty(Of Integer)(Me, "MaxReadCoils"))
            Properties.Add(New GenericProperty(Of Integer)(Me, "MaxWriteCoils"))
            Properties.Add(New GenericProperty(Of Integer)(Me, "MaxReadRegisters"))
            Properties.Add(New GenericProperty(Of Integer)(Me, "MaxWriteRegisters"))
            Properties.Add(New Braretix.Network.Data.PropertyWithUnits(Of Single)(Me, "RequestTimeout", Network.Data.Units.EngineeringUnits.Second))
            Properties.Add(New Braretix.Network.Data.PropertyWithUnits(Of Single)(Me, "Throttle", Network.Data.Units.EngineeringUnits.Second))
            Properties.Add(New GenericProperty(Of ObjectPropertyContainerCollection(Of IPModbusPoint))(Me, "Points", New ObjectPropertyContainerCollection(Of IPModbusPoint)()))

            ' Marks the address with the KeepDefaultOnClone flag.
            MacAddress.KeepDefaultOnClone = True

            ' Both time properties get the seconds unit and are frozen, so they cannot be switched
            ' to another unit.
            RequestTimeout.Units = Network.Data.Units.UnitsManager.GetUnit(Network.Data.Units.EngineeringUnits.Second)
            RequestTimeout.FreezeUnits = True

            Throttle.Units = Network.Data.Units.UnitsManager.GetUnit(Network.Data.Units.EngineeringUnits.Second)
            Throttle.FreezeUnits = True

            ' Point names must be unique within this device. The flag is set again on any
            ' replacement collection.
            Points.Value.EnsureNamesUnique = True

            ObjectName.PropertyResetValue = String.Empty

            ' These handlers are bound to the initial collection only. A replaced collection is
            ' rewired in OnResourcePropertyChanged.
            AddHandler Points.Value.Inserting, AddressOf OnPointInserting
            AddHandler Points.Value.Inserted, AddressOf OnPointInserted
        End Sub

        ''' <summary>
        ''' After the base save, UpdateResourceDrivenUsers runs so that users driven by this
        ''' resource see the saved values.
        ''' </summary>
        Public Overrides Sub Save()
            MyBase.Save()

            UpdateResourceDrivenUsers()
        End Sub

        ''' <summary>
        ''' AttachedNetwork is validated only while PropertyValidatorsEnabled is true. Every other
        ''' property always goes through the base validation.
        ''' </summary>
        Public Overrides Sub ValidateProperty(prop As ObjectProperty)
            If (prop IsNot AttachedNetwork OrElse PropertyValidatorsEnabled) Then
                MyBase.ValidateProperty(prop)
            End If
        End Sub


#End Region

#Region "Custom enum providers"

        ''' <summary>
        ''' Builds the Network drop-down. TCP/IP always comes first as -1, followed by any RS-485
        ''' networks.
        ''' </summary>
        Protected Function OnGetAttachedNetworkList() As List(Of PropertyEnumMember)
            Dim result As New List(Of PropertyEnumMember)

            ' use -1 to indicate to use of ip connection
            result.Add(New PropertyEnumMember(-1, "TCP/IP"))

            ' RS-485 networks are listed only when a platform is known and supports them.
            ' Otherwise TCP/IP is the only choice.
            If DevicePlatform IsNot Nothing AndAlso IPModbusRS485NetworkResource.IsSupportedByPlatform(DevicePlatform) Then

                For Each res In ResourceManager.GetResources(Of IPModbusRS485NetworkResource)(True)
                    ' Index plus one keeps stored values positive. For example, networks at
                    ' indexes 0 and 2 become options 1 and 3, leaving -1 free for TCP/IP.
                    result.Add(New PropertyEnumMember(res.Index + 1, res.ObjectName.Value))
                Next
            End If
            Return result
        End Function

#End Region

#Region "Custom validators"

        ''' <summary>
        ''' IPAddress.Parse throws on text that is not an address, which rejects the value. Valid
        ''' input is stored in the canonical form that ToString produces.
        ''' </summary>
        Protected Function OnValidateIPAddress(prop As ObjectProperty, value As Object) As Object
            Return System.Net.IPAddress.Parse(value).ToString()
        End Function

        ''' <summary>
        ''' Options are -1 (None) plus one entry per point, keyed by the point's Id rather than its
        ''' position. Reordering points therefore leaves the selection intact.
        ''' </summary>
        Protected Function OnGetHeartbeatPointList() As List(Of PropertyEnumMember)
            Dim result As New List(Of PropertyEnumMember)

            result.Add(New PropertyEnumMember(-1, "None"))

            For Each loopPoint In Points.Value
                result.Add(New PropertyEnumMember(loopPoint.Id.Value, loopPoint.Name.Value))
            Next

            Return result
        End Function

#End Region

#Region "Setup and validation"

        ''' <summary>
        ''' Network and address defaults are applied only to new resources. Points are set up on
        ''' every call.
        ''' </summary>
        Protected Overrides Sub InternalSetupResource()
            MyBase.InternalSetupResource()

            If IsNew Then
                ' Without RS-485 support on the platform, the default network 1 would name a
                ' network that cannot exist, so the device is forced to TCP/IP.
                If DevicePlatform Is Nothing OrElse Not IPModbusRS485NetworkResource.IsSupportedByPlatform(DevicePlatform) Then
                    AttachedNetwork.FastSetValue(-1)
                End If

                ' All Modbus devices are considered, on every network, excluding this one.
                Dim otherResources = ResourceManager.GetResources(Of IPModbusDeviceResource)(True)
                otherResources = otherResources.FindAll(Function(res) res IsNot Me)
                ' Other devices are sorted by address, highest first. A new device then takes one
                ' more than the highest, so existing addresses 3 and 7 give 8. With no other
                ' devices, or when the highest already is the network's last address, the default
                ' of 1 is kept.
                Dim sortedResources = otherResources.OrderByDescending(Function(res) res.MacAddress.Value)

                ' The upper address limit is 255 for TCP/IP and 247 for RS-485, matching
                ' AssignMacAddressAttributes.
                Dim maxAddress = If(AttachedNetwork.Value < 0, 255, 247)
                If sortedResources.Count > 0 AndAlso sortedResources(0).MacAddress.Value < maxAddress Then
                    MacAddress.Value = sortedResources(0).MacAddress.Value + 1
                    MacAddress.Save()
                End If
            End If

            SetupPoints()
        End Sub

        ''' <summary>
        ''' Re-runs setup on every current point. It is used after resource setup and after the
        ''' points collection is replaced.
        ''' </summary>
        Private Sub SetupPoints()
            For Each point In Points.Value
                point.SetupPoint()
            Next
        End Sub

        ''' <summary>
        ''' Throws to reject an address already taken. With no ResourceManager, no check is made.
        ''' </summary>
        Protected Sub OnValidateMACAddress(prop As ObjectProperty, value As Integer)
            If ResourceManager IsNot Nothing Then
                ' A clash needs the same address plus the same endpoint. When both devices are
                ' TCP/IP, the endpoint is the IP address; otherwise it is the AttachedNetwork
                ' value. So two TCP/IP devices at different IPs may share address 1, and a TCP/IP
                ' device (-1) never clashes with an RS-485 one (1 or above).
                Dim dupResource = ResourceManager.GetResources(Of IPModbusDeviceResource)(True).FirstOrDefault(Function(res) res IsNot Me AndAlso res.MacAddress.Value = value AndAlso (If(res.AttachedNetwork.Value < 0 AndAlso AttachedNetwork.Value < 0, res.IPAddress.Value = IPAddress.Value, res.AttachedNetwork.Value = AttachedNetwork.Value)))
                If dupResource IsNot Nothing Then
                    Throw New InvalidConfigurationException($"The address {value} is already used by device '{dupResource.Name}'.")
                End If
            End If
        End Sub

        ''' <summary>
        ''' Base checks run first. Each point is then validated in order, and the first failure
        ''' stops the loop.
        ''' </summary>
        Public Overrides Sub ValidateConfiguration(platform As Platforms.Platform)
            MyBase.ValidateConfiguration(platform)

            For Each pointLoop In Points.Value
                Try
                    pointLoop.ValidateProperties()
                Catch ex As Exception
                    ' Wraps the point's error with the device and point names, keeping the
                    ' original error as the inner exception.
                    Throw New InvalidConfigurationException($"Invalid configuration of {Name} {pointLoop.Name.Value} point.", ex)
                End Try
            Next
        End Sub


#End Region

#Region "Collection events"

        ''' <summary>
        ''' Handles two cases: a change of attached network, and replacement of the whole points
        ''' collection.
        ''' </summary>
        Protected Overrides Sub OnResourcePropertyChanged(e As ResourcePropertyChangedEventArgs)
            MyBase.OnResourcePropertyChanged(e)

            If e.Property Is AttachedNetwork AndAlso e.ValueChanged Then
                OnAttachedNetworkChanged()
            End If

            ' When the collection object itself changes, handlers leave the old collection and
            ' join the new one. Otherwise inserts into the new collection would skip id generation
            ' and setup.
            If e.RootEvent.Property Is Points AndAlso e.RootEvent.ValueChanged Then
                Dim oldValue As ObjectPropertyContainerCollection(Of IPModbusPoint) = e.RootEvent.OldValue
                If oldValue IsNot Nothing Then
                    RemoveHandler oldValue.Inserting, AddressOf OnPointInserting
                    RemoveHandler oldValue.Inserted, AddressOf OnPointInserted
                End If

                Dim newValue As ObjectPropertyContainerCollection(Of IPModbusPoint) = e.RootEvent.NewValue
                If newValue IsNot Nothing Then
                    AddHandler newValue.Inserting, AddressOf OnPointInserting
                    AddHandler newValue.Inserted, AddressOf OnPointInserted
                    ' Points.Value now returns the new collection, so the uniqueness flag is
                    ' applied to it here.
                    Points.Value.EnsureNamesUnique = True
                    ' During deserialization, points are not set up yet. InternalSetupResource
                    ' handles them later.
                    If Not InDeserializationProcess Then
                        SetupPoints()
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Overridable hook before a point is inserted. It does nothing in this class.
        ''' </summary>
        Protected Overridable Sub OnPointInserting(sender As Object, e As CancelPowerListEventArgs(Of IPModbusPoint))
        End Sub

        ''' <summary>
        ''' New points get an id and setup only outside deserialization, so ids loaded from storage
        ''' are left as they are.
        ''' </summary>
        Protected Overridable Sub OnPointInserted(sender As Object, e As PowerListEventArgs(Of IPModbusPoint))
            If Not InDeserializationProcess Then
                GeneratePointId(e.Element)
                e.Element.SetupPoint()
            End If
        End Sub

#End Region

        ''' <summary>
        ''' The three helpers rebuild the attributes that depend on whether the device uses TCP/IP.
        ''' </summary>
        Protected Overridable Sub OnAttachedNetworkChanged()
            AssignIPAddressAttributes()
            AssignIPPortAttributes()
            AssignMacAddressAttributes()
        End Sub

        Private Sub AssignIPAddressAttributes()
            ' The old validator is removed first so repeated calls do not stack validators. It is
            ' added back only for TCP/IP.
            IPAddress.RemoveAttribute(Of CustomValidatorAttribute)()
            IPAddress.AddAttribute(New OperationalAttribute(AttachedNetwork.Value < 0))
            IPAddress.AddAttribute(New XmlVisibleAttribute(AttachedNetwork.Value < 0))
            If AttachedNetwork.Value < 0 Then
                IPAddress.AddAttribute(New CustomValidatorAttribute("OnValidateIPAddress"))
            End If
        End Sub

        Private Sub AssignIPPortAttributes()
            ' The port range is removed and is added back only for TCP/IP, so an RS-485 device's
            ' unused port is not range-checked.
            IPPort.RemoveAttribute(Of RangeAttribute)()
            IPPort.AddAttribute(New OperationalAttribute(AttachedNetwork.Value < 0))
            IPPort.AddAttribute(New XmlVisibleAttribute(AttachedNetwork.Value < 0))
            If AttachedNetwork.Value < 0 Then
                IPPort.AddAttribute(New RangeAttribute(1, 65535))
            End If
        End Sub

        ''' <summary>
        ''' Caps the address at 255 for TCP/IP and 247 for RS-485.
        ''' </summary>
        Private Sub AssignMacAddressAttributes()
            MacAddress.AddAttribute(New RangeAttribute(1, If(AttachedNetwork.Value < 0, 255, 247)))
        End Sub

#Region "Unique id generation"

        ''' <summary>
        ''' Points with an Id of 0 or less get a random id. The id must not be used by any other
        ''' point of this device or appear in reservedIds, and the draw repeats until one fits.
        ''' Points that already have a positive id are left unchanged.
        ''' </summary>
        Public Sub GeneratePointId(point As IPModbusPoint, Optional reservedIds As IEnumerable(Of Integer) = Nothing)
            If point.Id.Value <= 0 Then
                ' The seed is the current tick count masked to a non-negative Integer.
                Dim generator As New Random(DateTime.Now.Ticks And Integer.MaxValue)
                Dim newId As Integer
                Do
                    ' Random.Next excludes the upper bound, so ids fall in 1 to 65534.
                    newId = generator.Next(1, UInt16.MaxValue)
                    ' A point is compared against itself as well, but its Id is still 0 or less,
                    ' so this does not block any candidate.
                    If Points.Value.FirstOrDefault(Function(loopPoint) loopPoint.Id.Value = newId) Is Nothing AndAlso
                        (reservedIds Is Nothing OrElse Not reservedIds.Contains(newId)) Then
                        point.Id.Value = newId
                        point.Id.Save()
                    End If
                Loop While point.Id.Value <= 0
            End If
        End Sub

        ''' <summary>
        ''' Interface entry point that forwards to GeneratePointId.
        ''' </summary>
        Private Sub IIPPointComponentIdGenerator_GeneratePointId(point As IIPPointComponent, Optional reservedIds As IEnumerable(Of Integer) = Nothing) Implements IIPPointComponentIdGenerator.GeneratePointId
            GeneratePointId(point, reservedIds)
        End Sub


#End Region


#Region "Encoding"

        ''' <summary>
        ''' NoSwap and ByteSwap suit every width. Int16 fills a single register, so it gets only
        ''' these two.
        ''' </summary>
        Protected Function OnGetByteOrderingFlags(prop As ObjectProperty) As List(Of PropertyEnumMember)
            Dim result As New List(Of PropertyEnumMember)

            result.Add(New PropertyEnumMember(ModbusPointByteOrdering.NoSwap))
            result.Add(New PropertyEnumMember(ModbusPointByteOrdering.ByteSwap))

            ' Word swap needs at least two registers, so it is offered for the 32-bit and 64-bit
            ' types only.
            If prop Is Int32ByteOrdering OrElse prop Is Int64ByteOrdering OrElse prop Is FloatByteOrdering OrElse prop Is DoubleByteOrdering Then
                result.Add(New PropertyEnumMember(ModbusPointByteOrdering.WordSwap))
            End If

            ' Double-word swap needs four registers, so it is offered for Int64 and Double only.
            If prop Is Int64ByteOrdering OrElse prop Is DoubleByteOrdering Then
                result.Add(New PropertyEnumMember(ModbusPointByteOrdering.DoubleWordSwap))
            End If
            Return result
        End Function

#End Region

#Region "Device"

        Public Overrides Sub ReadConfigurationFromDevice(platform As Platforms.Platform)

        End Sub

#End Region

#Region "Resource reference"

        ''' <summary>
        ''' Groups this device's points by the resource they refer to. Each point whose reference is
        ''' available and enabled adds one IPModbusPointContext to the list under its
        ''' ResourceUsageInfo key.
        ''' </summary>
        Public Function GetReferredResources() As Dictionary(Of ResourceUsageInfo, List(Of IResourceBasedContext)) Implements IResourcesReferrer.GetReferredResources
            Dim resources As New Dictionary(Of ResourceUsageInfo, List(Of IResourceBasedContext))

            For Each loopPoint In Points.Value
                If loopPoint.IsResourceReferenceAvailable AndAlso loopPoint.ResourceReference.Value.Enabled.Value Then
                    Dim resourceRef = loopPoint.ResourceReference.Value.GetResourceReference()

                    If resourceRef IsNot Nothing Then
                        Dim contexts As List(Of IResourceBasedContext) = Nothing
                        ' Points that refer to an equal ResourceUsageInfo share one list, so one
                        ' resource maps to all of its points.
                        If Not resources.TryGetValue(resourceRef, contexts) Then
                            contexts = New List(Of IResourceBasedContext)
                            resources.Add(resourceRef, contexts)
                        End If
                        Dim context As New IPModbusPointContext(Me, loopPoint)
                        contexts.Add(context)
                    End If
                End If
            Next
            Return resources
        End Function

        ''' <summary>
        ''' Only contexts created by GetReferredResources are handled. Any other context type is
        ''' ignored without error.
        ''' </summary>
        Public Sub ChangeResourceReference(context As IResourceBasedContext, res As ResourceUsageInfo) Implements IResourcesReferrer.ChangeResourceReference
            Dim pointContext = TryCast(context, IPModbusPointContext)
            If pointContext IsNot Nothing Then
                pointContext.ChangeResourceReference(res)
            End If
        End Sub

#End Region

    End Class
End Namespace
