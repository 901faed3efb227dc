' Models one multi-sensor point, a sensor plus a remote, on a ShortStack device. Its calibration,
' timeout and option settings live in named properties. Its live values come from an output
' variable that several sensors share. InitializeProperties creates the settings with defaults.
' InternalSetupResource applies units for the project's measurement system and, unless the
' resource is a stub, links it to a shared status resource obtained through
' ShortStackNetworkVariableStatusHelper. Read and IsManual fetch that shared variable, refresh it
' on request, and pick this sensor's field by slot and NetworkValueType. Change-of-value timing is
' not stored here; it is forwarded to the shared resource.
Imports System
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Units
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Platforms.ShortStack
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Drf
Imports System.Runtime.Serialization

Namespace Configuration.ShortStack

    ''' <summary>
    ''' Defines a Multi Sensor (Sensor + Remote)
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()>
    <System.ComponentModel.Description("Multi Sensor")>
    <IncludeInStatistics(True)>
    <DefaultResourceMode(ResourceMode.MultipleIndexes Or ResourceMode.MultipleResources Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed Or ResourceMode.Dynamic)>
    <ResourceConfigurationInfo("MultiSensor")>
    <PointTypeId(20)>
    Public Class ShortStackMultiSensorResource
        Inherits ShortStackObjectResource
        Implements INetworkVariableModifiableValue
        Implements ISynchronizationManagerResource
        Implements ICommonResourceAssociation

#Region " Constructor(s) "

        Public Sub New(ByVal index As Integer)
            MyBase.New(index)
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region " Variable(s) "

        ''' <summary>
        ''' Not serialized, so it is False after deserialization.
        ''' SetupSynchronizationManagerResource sets it, and while it is True InternalSetupResource
        ''' creates no common resource and no association.
        ''' </summary>
        <NonSerialized()>
        Private m_IsStub As Boolean
        ''' <summary>
        ''' Chooses which field inside this sensor's slot Read and IsManual address. Not serialized,
        ''' so it falls back to the enum's zero value after deserialization.
        ''' </summary>
        <NonSerialized()>
        Private m_NetworkValueType As MultiSensorNetworkValueType

        Public Const IndexOffsetMultiplier As Integer = 100

        Public Const SensorSpaceTemperatureOffset As Integer = 1
        Public Const SensorIlluminanceOffset As Integer = 2
        Public Const RemoteSpaceTemperatureOffset As Integer = 4

#End Region

#Region " Public Properties "

        Public ReadOnly Property LuxOffset As ScalarWithUnitsProperty
            Get
                Return CType(Properties("LuxOffset"), ScalarWithUnitsProperty)
            End Get
        End Property

        Public ReadOnly Property SensorTemperatureOffset As ScalarWithUnitsProperty
            Get
                Return CType(Properties("SensorTemperatureOffset"), ScalarWithUnitsProperty)
            End Get
        End Property

        Public ReadOnly Property MotionSensitivity As ScalarProperty
            Get
                Return CType(Properties("MotionSensitivity"), ScalarProperty)
            End Get
        End Property

        Public ReadOnly Property SensorTimeout As ScalarWithUnitsProperty
            Get
                Return CType(Properties("SensorTimeout"), ScalarWithUnitsProperty)
            End Get
        End Property

        Public ReadOnly Property RemoteTemperatureOffset As ScalarWithUnitsProperty
            Get
                Return CType(Properties("RemoteTemperatureOffset"), ScalarWithUnitsProperty)
            End Get
        End Property

        Public ReadOnly Property RemoteTimeout As ScalarWithUnitsProperty
            Get
                Return CType(Properties("RemoteTimeout"), ScalarWithUnitsProperty)
            End Get
        End Property

        Public ReadOnly Property ObjectType As ScalarProperty
            Get
                Return CType(Properties("ObjectType"), ScalarProperty)
            End Get
        End Property

        ''' <summary>
        ''' Forwards to the shared resource. Each access goes through GetCommonResource, which runs
        ''' a fresh helper lookup and can create the status resource if none exists.
        ''' </summary>
        Public ReadOnly Property CovPeriod As DrfConfigurationProperty
            Get
                Return GetCommonResource().CovPeriod
            End Get
        End Property

        Public ReadOnly Property CovMinSendTime As DrfConfigurationProperty
            Get
                Return GetCommonResource().CovMinSendTime
            End Get
        End Property

        Public ReadOnly Property SensorOptions As BitFieldProperty
            Get
                Return CType(Properties("SensorOptions"), BitFieldProperty)
            End Get
        End Property

        Public ReadOnly Property RemoteOptions As BitFieldProperty
            Get
                Return CType(Properties("RemoteOptions"), BitFieldProperty)
            End Get
        End Property

        ''' <summary>
        ''' Plain runtime setting. Set it before Read or IsManual to choose the value within the
        ''' slot.
        ''' </summary>
        Public Property NetworkValueType As MultiSensorNetworkValueType
            Get
                Return Me.m_NetworkValueType
            End Get
            Set(ByVal value As MultiSensorNetworkValueType)
                Me.m_NetworkValueType = value
            End Set
        End Property

#End Region

#Region " Protected Methods "

        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            ' Each property is registered under NameOf its accessor, and the accessors above find
            ' them by that exact string, so renaming an accessor renames the key with it.
            Properties.Add(New ScalarWithUnitsProperty(Me, NameOf(LuxOffset), ScalarPropertyType.SignedInteger16Bits, EngineeringUnits.Luxes))
            Properties.Add(New ScalarWithUnitsProperty(Me, NameOf(SensorTemperatureOffset), ScalarPropertyType.Real32Bits, EngineeringUnits.DeltaDegreesKelvin))
            Properties.Add(New ScalarProperty(Me, NameOf(MotionSensitivity), ScalarPropertyType.UnsignedInteger8Bits))
            Properties.Add(New BitFieldProperty(Me, NameOf(SensorOptions), 8))
            Properties.Add(New ScalarWithUnitsProperty(Me, NameOf(SensorTimeout), ScalarPropertyType.UnsignedInteger32Bits, EngineeringUnits.HundredthsSeconds))
            Properties.Add(New ScalarWithUnitsProperty(Me, NameOf(RemoteTemperatureOffset), ScalarPropertyType.Real32Bits, EngineeringUnits.DeltaDegreesKelvin))
            Properties.Add(New BitFieldProperty(Me, NameOf(RemoteOptions), 8))
            Properties.Add(New ScalarWithUnitsProperty(Me, NameOf(RemoteTimeout), ScalarPropertyType.UnsignedInteger32Bits, EngineeringUnits.HundredthsSeconds))
            Properties.Add(New ScalarProperty(Me, NameOf(ObjectType), ScalarPropertyType.UnsignedInteger8Bits))
            ' Units replaces the display unit. The storage unit given at construction stays
            ' hundredths of a second.
            SensorTimeout.Units = UnitsManager.GetUnit(EngineeringUnits.Seconds)
            RemoteTimeout.Units = UnitsManager.GetUnit(EngineeringUnits.Minutes)
            MotionSensitivity.Value = 1D
            ' ObjectType is kept in the model but left out of the binary stream sent to the
            ' device.
            ObjectType.IncludeInBinaryStream = False

            SensorTimeout.Value = 15D
            RemoteTimeout.Value = 20D
            ' Locks the remote timeout to the minutes unit set above.
            RemoteTimeout.FreezeUnits = True

            ' Persists the defaults just assigned.
            Save()
        End Sub

        Protected Overrides Sub InternalSetupResource()
            MyBase.InternalSetupResource()

            ' Temperature offsets are differences, so delta units are used. A metric project gets
            ' delta Celsius; any other system gets delta Fahrenheit.
            Dim tempUnits As EngineeringUnits = IIf(Project.MeasurementSystem = MeasurementSystem.Metric, EngineeringUnits.DeltaDegreesCelsius, EngineeringUnits.DeltaDegreesFahrenheit)
            RemoteTemperatureOffset.Units = UnitsManager.GetUnit(tempUnits)
            SensorTemperatureOffset.Units = UnitsManager.GetUnit(tempUnits)

            ' Bit 0 of both option fields follows the project's measurement system.
            UpdateMeasurementSystemOptions(Project.MeasurementSystem)

            ' Stubs and negative indexes skip this step. For the rest, the call below looks up or
            ' creates the shared status resource, and the relation ties this sensor to it.
            If Not (m_IsStub) AndAlso Index >= 0 Then
                Dim commonResource As INetworkVariableStatusResource = GetCommonResource()
                ResourceManager.AddRelation(Me, commonResource, ResourceRelationshipType.Association)

                ' The device is configured only for a newly created sensor, so reloading an
                ' existing project does not reconfigure the device.
                If (IsNew AndAlso TypeOf commonResource Is ShortStackNetworkVariableStatusResource) Then
                    CType(commonResource, ShortStackNetworkVariableStatusResource).ConfigureDeviceAsync(DevicePlatform)
                End If
            End If
        End Sub

        Public Function GetCommonNetworkVariable() As INetworkVariable
            Dim lonService As ILonService = DevicePlatform.Device.GetService(Of ILonService)()
            ' Finds the shared output variable through the Program object by its programmatic
            ' name. The result is cast with no null check, so the device program must contain that
            ' variable.
            Dim nv As INetworkVariable = CType(CType(lonService.LonMarkObjects("Program"), ILonObject).GetObjectFromQuery("NetworkVariables:ProgrammaticName=" & CommonOutputVariableName, False), INetworkVariable)
            ' Reapplies the shared variable's format from the program before returning it, so
            ' field nodes are laid out for decoding.
            nv.ChangeFormat(New TypeFormatInfo(GetCommonResource().GetCommonVariableFormat(), FileScope.First, lonService.ProgramId))
            Return nv
        End Function

#End Region

#Region " Private Methods "

        Friend Function GetCommonResource() As INetworkVariableStatusResource
            ' A new helper on each call. The helper returns an existing status resource whose type
            ' matches this sensor's group, or creates one.
            Return New ShortStackNetworkVariableStatusHelper().GetNetworkVariableStatusResource(Me)
        End Function

#End Region

#Region " ICommonResourceAssociation Implementation "

        Private Function GetCommonResourceName() As String Implements ICommonResourceAssociation.GetCommonResourceName
            Dim returnValue As String
            Dim commonRes As INetworkVariableStatusResource = GetCommonResource()

            ' A status resource carries a network name the user can edit, and that name is
            ' preferred. Any other implementation falls back to its fixed variable name.
            If (TypeOf commonRes Is ShortStackNetworkVariableStatusResource) Then
                returnValue = CType(commonRes, ShortStackNetworkVariableStatusResource).NetworkName.Value
            Else
                returnValue = commonRes.GetCommonVariableName()
            End If

            Return returnValue
        End Function

        Public ReadOnly Property CommonOutputVariableName As String
            Get
                Return GetCommonResource().GetCommonVariableName()
            End Get
        End Property

#End Region

#Region " INetworkVariableModifiableValue Implementation "

        Public Function IsManual(forceRefresh As Boolean) As Boolean Implements INetworkVariableModifiableValue.IsManual
            Dim nv As INetworkVariable = GetCommonNetworkVariable()

            If forceRefresh Then
                nv.Refresh()
            End If

            ' Field position is NumberOfValuesPerNV + slot * N + NetworkValueType, where N is the
            ' number of MultiSensorNetworkValueType members and the slot wraps as in Read. For
            ' example, with limits 4 and 8, Index 5 and type 0, the field is 8 + N.
            Dim maxResourcePerNv As Integer = DevicePlatform.GetMaximumNumberOfResource(Me.GetType)
            Dim numberOfValuesPerNV As Integer = GetCommonResource().NumberOfValuesPerNV
            Dim dataIndex As Integer = numberOfValuesPerNV
            dataIndex += (Index Mod Math.Min(maxResourcePerNv, numberOfValuesPerNV)) * System.Enum.GetValues(GetType(MultiSensorNetworkValueType)).Length
            dataIndex += CInt(NetworkValueType)
            ' The field is converted to Boolean, so any nonzero value counts as manual.
            Return CBool(nv.RootFieldNode.Nodes(dataIndex).Value)
        End Function

        Public Function Read(forceRefresh As Boolean) As Object Implements INetworkVariableModifiableValue.Read
            Dim nv As INetworkVariable = GetCommonNetworkVariable()

            If forceRefresh Then
                nv.Refresh()
            End If

            Dim maxResourcePerNv As Integer = DevicePlatform.GetMaximumNumberOfResource(Me.GetType)
            Dim numberOfValuesPerNV As Integer = GetCommonResource().NumberOfValuesPerNV
            ' Slot of this sensor in the shared variable. With limits 4 and 8 and Index 5, the
            ' slot is 5 Mod 4 = 1.
            Dim instanceNumber As Integer = Index Mod Math.Min(maxResourcePerNv, numberOfValuesPerNV)
            ' Each slot holds one field per MultiSensorNetworkValueType member. Slot 1 with N
            ' members starts at N, and type 2 then reads field N + 2. Unlike IsManual, there is no
            ' NumberOfValuesPerNV base offset here.
            Dim dataIndex As Integer = instanceNumber * System.Enum.GetValues(GetType(MultiSensorNetworkValueType)).Length
            dataIndex += CInt(NetworkValueType)

            Return nv.RootFieldNode.Nodes(dataIndex).Value
        End Function

        Public ReadOnly Property ValueType As ModifiableValueType Implements INetworkVariableModifiableValue.ValueType
            Get
                Return ModifiableValueType.Numeric
            End Get
        End Property

        Public Sub Write(ByVal value As Double, ByVal modeIsManual As Boolean) Implements INetworkVariableModifiableValue.Write
            ' Writing is handed to the shared helper together with the platform, this resource,
            ' the value and the manual flag.
            ShortStackObjectResourceModifyHelper.Write(DevicePlatform, Me, value, modeIsManual)
        End Sub

#End Region

#Region " ISynchronizationManagerResource Implementation "

        Public Sub SetupSynchronizationManagerResource() Implements ISynchronizationManagerResource.SetupSynchronizationManagerResource
            ' Marks the resource as a stub before setup, so InternalSetupResource leaves out the
            ' common-resource link.
            m_IsStub = True
        End Sub
#End Region

        Public Overrides Sub ChangeMeasurementSystem(newSystem As MeasurementSystem)
            MyBase.ChangeMeasurementSystem(newSystem)
            UpdateMeasurementSystemOptions(newSystem)
            ' Runs after the option bits change, so resource-driven users see the new values.
            UpdateResourceDrivenUsers()
        End Sub

        Private Sub UpdateMeasurementSystemOptions(newSystem As MeasurementSystem)
            ' Bit 0 is True only for the US system. Save commits the changed bit field.
            SensorOptions.Value(0).Value = (newSystem = MeasurementSystem.US)
            SensorOptions.Save()

            RemoteOptions.Value(0).Value = (newSystem = MeasurementSystem.US)
            RemoteOptions.Save()
        End Sub

    End Class

End Namespace
