' Models a BACnet network value that reads or writes a property of a BACnet object, as a resource
' whose properties are serialized into a binary configuration stream. InitializeProperties creates
' the properties and their defaults. OnResourcePropertyChanged keeps DataType, PropertyID,
' AccessType, PollTime and Active consistent as they are edited, and WriteDataPropertyToStream
' rewrites ObjectID and DeviceID on their way into the stream. At run time the IPresentValueHolder
' members query the attached device through its BACnet service for the live value and status. An
' ObjectID of all ones is the shared marker for no object, both in the stream and in
' GetObjectIdentifier.
#Region "Imports"

Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Bacnet.Services
Imports Braretix.Network.Data.Services
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Tools
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Network.Data.Bacnet.Asn
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Shared.Properties

#End Region

Namespace Configuration.Bacnet

<Serializable>
<System.ComponentModel.Description("Network Value")>
<IncludeInStatistics(True)>
<DefaultResourceMode(ResourceMode.MultipleIndexes Or ResourceMode.MultipleResources Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed Or ResourceMode.Dynamic)>
<ResourceConfigurationInfo("ExternalPoint")>
Public Class BacnetExternalPointResource
    Inherits BacnetResource
    Implements IPresentValueHolder

#Region "Public Properties"

    '   ExternalPoint structure
    '   ObjectID            4 bytes
    '   PropertyID?         1 byte
    '   DeviceID            4 bytes
    '   AccessType          1 byte
    '   ServiceTime         2 bytes
    '   PollTime            2 bytes
    '   DataType            1 byte
    '   DefaultValue        4 bytes
    '   BindingType         1 byte

    Public ReadOnly Property DeviceID As ScalarProperty
        Get
            Return Properties("DeviceID")
        End Get
    End Property

    Public ReadOnly Property ObjectID As ScalarProperty
        Get
            Return Properties("ObjectID")
        End Get
    End Property

    Public ReadOnly Property PropertyID As EnumerationProperty(Of Network.Data.Bacnet.PropertyIdentifier)
        Get
            Return Properties("PropertyID")
        End Get
    End Property

    Public ReadOnly Property AccessType As EnumerationProperty(Of ExternalPointAccessType)
        Get
            Return Properties("AccessType")
        End Get
    End Property

    Public ReadOnly Property ServiceTime As ScalarWithUnitsProperty
        Get
            Return Properties("ServiceTime")
        End Get
    End Property

    Public ReadOnly Property PollTime As ScalarWithUnitsProperty
        Get
            Return Properties("PollTime")
        End Get
    End Property

    Public ReadOnly Property DataType As EnumerationProperty(Of AsnPrimitiveType)
        Get
            Return Properties("DataType")
        End Get
    End Property

    Public ReadOnly Property DefaultValue As ScalarProperty
        Get
            Return Properties("DefaultValue")
        End Get
    End Property

    Public ReadOnly Property BindingType As EnumerationProperty(Of ExternalPointBindingType)
        Get
            Return Properties("BindingType")
        End Get
    End Property

    Public ReadOnly Property NetworkPointMode As EnumerationProperty(Of ExternalPointMode)
        Get
            Return Properties("NetworkPointMode")
        End Get
    End Property

    '
    '   Tagged as NonBianary with the sole purpose to determin if the DeviceID
    '   should be set from the Bacnet Physical Properties service.
    '
    Public ReadOnly Property UseCurrentDevice As BooleanProperty
        Get
            Return Properties("UseCurrentDevice")
        End Get
    End Property

#End Region

#Region "Constructor"
    Public Sub New(index As Integer)
        MyBase.New(index)
    End Sub
    ''' <summary>
    ''' Used when the resource is deserialized; restoring the state is left to the base class.
    ''' </summary>
    Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub
#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Properties are keyed by the names added here, and the typed accessors above look them up by
    ''' the same strings. Defaults are set before the flags below. BindingType, NetworkPointMode and
    ''' UseCurrentDevice are then kept out of the binary stream, so they stay in the model but add
    ''' no bytes to the device configuration.
    ''' </summary>
    Protected Overrides Sub InitializeProperties()
        Properties.Add(New ScalarProperty(Me, "ObjectID", ScalarPropertyType.UnsignedInteger32Bits))
        Properties.Add(New EnumerationProperty(Of Network.Data.Bacnet.PropertyIdentifier)(Me, "PropertyID", AsnPrimitiveType.Real32Bits))
        Properties.Add(New ScalarProperty(Me, "DeviceID", ScalarPropertyType.UnsignedInteger32Bits))
        Properties.Add(New EnumerationProperty(Of ExternalPointAccessType)(Me, "AccessType", AsnPrimitiveType.UnsignedInteger8Bits))
        Properties.Add(New ScalarWithUnitsProperty(Me, "ServiceTime", ScalarPropertyType.UnsignedInteger16Bits, UnitsManager.GetUnit(EngineeringUnits.Seconds)))
        Properties.Add(New ScalarWithUnitsProperty(Me, "PollTime", ScalarPropertyType.UnsignedInteger16Bits, UnitsManager.GetUnit(EngineeringUnits.Seconds)))
        Properties.Add(New EnumerationProperty(Of AsnPrimitiveType)(Me, "DataType", AsnPrimitiveType.UnsignedInteger8Bits))
        Properties.Add(New ScalarProperty(Me, "DefaultValue", ScalarPropertyType.Real32Bits))
        Properties.Add(New EnumerationProperty(Of ExternalPointBindingType)(Me, "BindingType", AsnPrimitiveType.UnsignedInteger8Bits))
        Properties.Add(New EnumerationProperty(Of ExternalPointMode)(Me, "NetworkPointMode", AsnPrimitiveType.UnsignedInteger8Bits))
        Properties.Add(New BooleanProperty(Me, "UseCurrentDevice"))

        SetDefaultValues()

        BindingType.IncludeInBinaryStream = False
        NetworkPointMode.ResourceDrivenUserTrigger = True
        AccessType.ResourceDrivenUserTrigger = True
        NetworkPointMode.IncludeInBinaryStream = False
        UseCurrentDevice.IncludeInBinaryStream = False
    End Sub

    ''' <summary>
    ''' Used both at creation and by Disable. The default object is analog input instance 1, packed
    ''' into a 32-bit identifier. The service time is 900 seconds, the poll time is 60 seconds, and
    ''' DefaultValue is NaN. Save ends the method, so the defaults become the stored state.
    ''' </summary>
    Private Sub SetDefaultValues()
        ObjectID.Value = New ObjectIdentifier(ObjectType.AnalogInput, 1).ToUInt32
        PropertyID.Value = Network.Data.Bacnet.PropertyIdentifier.PresentValue
        DeviceID.Value = 0
        AccessType.Value = ExternalPointAccessType.ReadPropertyMultiple
        ServiceTime.Value = 900
        PollTime.Value = 60
        DataType.Value = AsnPrimitiveType.Real32Bits
        DefaultValue.Value = Double.NaN
        BindingType.Value = ExternalPointBindingType.Unassigned
        NetworkPointMode.Value = ExternalPointMode.Reader
        UseCurrentDevice.Value = False
        Save()
    End Sub

    ''' <summary>
    ''' Intercepts two properties before the base writes them. ObjectID becomes the all-ones marker
    ''' while the point is unassigned or inactive, and GetObjectIdentifier reads that marker back as
    ''' no object. DeviceID holds only an instance number, so it is wrapped into a 4-byte object
    ''' identifier of type Device when UseCurrentDevice is set, and of type Module otherwise. Every
    ''' other property, including a bound and active ObjectID, reaches the base writer through the
    ''' Else branch.
    ''' </summary>
    Protected Overrides Sub WriteDataPropertyToStream(stream As System.IO.MemoryStream, prop As ResourceProperty)
        If prop Is ObjectID Then
            If BindingType.Value = ExternalPointBindingType.Unassigned OrElse Active = False Then
                stream.Write(BinaryConverter.GetBytes(&HFFFFFFFFUI, 4, ConfigurationEndianness), 0, 4)
                Exit Sub
            End If
        End If
        If prop Is DeviceID Then
            If UseCurrentDevice.Value Then
                stream.Write(BinaryConverter.GetBytes(New ObjectIdentifier(ObjectType.Device, prop.Value).ToUInt32, ConfigurationEndianness), 0, 4)
            Else
                stream.Write(BinaryConverter.GetBytes(New ObjectIdentifier(ObjectType.Module, prop.Value).ToUInt32, ConfigurationEndianness), 0, 4)
            End If
        Else
            MyBase.WriteDataPropertyToStream(stream, prop)
        End If
    End Sub

    ''' <summary>
    ''' Decodes the stored 32-bit value into an object identifier and returns Nothing for the
    ''' UInteger.MaxValue marker. Callers treat Nothing as no object selected.
    ''' </summary>
    Public Function GetObjectIdentifier() As ObjectIdentifier
        If CUInt(ObjectID.Value) = UInteger.MaxValue Then Return Nothing
        Return New ObjectIdentifier(CUInt(ObjectID.Value))
    End Function

    ''' <summary>
    ''' Derives dependent settings from the property that just changed, then hands the event to the
    ''' base last so it sees the adjusted values. Edits are reacted to only outside an update and
    ''' while a project is attached. The BindingType branch below runs even then, so Active follows
    ''' the binding during updates as well.
    ''' </summary>
    Protected Overrides Sub OnResourcePropertyChanged(e As ResourcePropertyChangedEventArgs)
        Dim updatePollTime As Boolean = False
        If InUpdate = False AndAlso Project IsNot Nothing Then
            ' A different property can have a different ASN primitive type, so DataType is
            ' recomputed from the selected object and property.
            If e.Property Is PropertyID Then
                DataType.Value = GetDataTypeForProperty(PropertyID.Value)

            ElseIf e.Property Is ObjectID Then
                ' A new object may not carry the current property, so DataType is recomputed.
                ' UpdatePropertyForCOV then resets PropertyID and, for sending broadcast COV, the
                ' DeviceID.
                DataType.Value = GetDataTypeForProperty(PropertyID.Value)
                UpdatePropertyForCOV()

            ElseIf e.Property Is AccessType Then
                UpdatePropertyForCOV()

                ' Decides whether the poll time must be reset. For example, going from
                ' ConfirmedCOVSubscription to ReadProperty sets the flag, since the old value is
                ' neither read type, and the poll time becomes 60. Going from ReadProperty to
                ' ReadPropertyMultiple leaves the poll time alone, and any switch to
                ' ReceiveBroadcastCOV sets the flag.
                Select Case AccessType.Value
                    Case ExternalPointAccessType.ReadProperty, ExternalPointAccessType.ReadPropertyMultiple
                        '
                        '   Change to from SubscribeCOV
                        '
                        updatePollTime = e.OldValue <> ExternalPointAccessType.ReadProperty And e.OldValue <> ExternalPointAccessType.ReadPropertyMultiple

                    Case ExternalPointAccessType.ReceiveBroadcastCOV
                        '
                        '   Change to SubscribeCOV
                        '
                        updatePollTime = True

                    ' Any other new access type resets the poll time only when coming from one of
                    ' the two read types or from ReceiveBroadcastCOV. For example, going from
                    ' ConfirmedCOVSubscription to UnconfirmedCOVSubscription keeps the current
                    ' value.
                    Case Else
                        '
                        '   Change from SubscribeCOV
                        '
                        updatePollTime = e.OldValue = ExternalPointAccessType.ReadProperty OrElse
                                         e.OldValue = ExternalPointAccessType.ReadPropertyMultiple OrElse
                                         e.OldValue = ExternalPointAccessType.ReceiveBroadcastCOV

                End Select

            ElseIf e.Property Is NetworkPointMode Then
                ' Switching mode picks the matching multi-property access type: Reader gets
                ' ReadPropertyMultiple and any other mode gets WriteMultiple. The poll time is
                ' always reset for the new type.
                AccessType.Value = IIf(NetworkPointMode.Value = ExternalPointMode.Reader, ExternalPointAccessType.ReadPropertyMultiple, ExternalPointAccessType.WriteMultiple)
                updatePollTime = True

            ElseIf e.Property Is UseCurrentDevice Then
                ' The device choice only matters for the 0-second poll time of a custom broadcast
                ' COV point, so only that combination resets it.
                updatePollTime = BindingType.Value = ExternalPointBindingType.Custom AndAlso
                                 AccessType.Value = ExternalPointAccessType.ReceiveBroadcastCOV

            End If
        End If

        If e.Property Is BindingType Then
            ' A point stays active while it is bound or while any user still references it. An
            ' unassigned point without users becomes inactive, which also makes the stream write
            ' the no-object marker for ObjectID.
            Active = BindingType.Value <> ExternalPointBindingType.Unassigned OrElse ResourceUsers.Count > 0
            '
            '   If the point has COV, we need to update the pollTime.
            '
            updatePollTime = AccessType.Value = ExternalPointAccessType.ReceiveBroadcastCOV AndAlso
                             BindingType.Value <> ExternalPointBindingType.Unassigned

        End If

        ' Example: a custom-bound ReceiveBroadcastCOV point using the current device gets 0, while
        ' the same point bound to a database device gets 600. Both COV subscription types get 600,
        ' and every other access type gets 60.
        If updatePollTime Then
            Select Case AccessType.Value

                Case ExternalPointAccessType.ConfirmedCOVSubscription, ExternalPointAccessType.UnconfirmedCOVSubscription
                    PollTime.Value = 600    ' Every 10 minutes

                Case ExternalPointAccessType.ReceiveBroadcastCOV
                    ' If Broadcast COV for custom devices, set to 0. If Broadcast COV for database device, set to 600
                    PollTime.Value = If(BindingType.Value = ExternalPointBindingType.Custom AndAlso UseCurrentDevice.Value = True, 0, 600)   ' COV, every 10 minutes (or not at all for Device Properties)

                Case Else
                    PollTime.Value = 60     ' Every minute
            End Select
        End If

        MyBase.OnResourcePropertyChanged(e)
    End Sub

    ''' <summary>
    ''' Resolution order: with no object selected the answer is Enumerated. For an object type that
    ''' has a standard object class, a temporary instance is created and the property's own
    ''' primitive type is used, or Enumerated if that class lacks the property. Otherwise the
    ''' AsnMapToPrimitiveAttribute on the PropertyIdentifier member is used, again falling back to
    ''' Enumerated.
    ''' </summary>
    Public Function GetDataTypeForProperty(propertyId As Network.Data.Bacnet.PropertyIdentifier) As AsnPrimitiveType
        Dim objectId As ObjectIdentifier = GetObjectIdentifier()
        If objectId Is Nothing Then Return AsnPrimitiveType.Enumerated

        If objectId.GetAssociatedStandardObjectType IsNot Nothing Then
            ' The standard object class is built with a null first argument and the identifier,
            ' only to read its property table.
            Dim bacnetObj As StandardBacnetObject = CType(Activator.CreateInstance(objectId.GetAssociatedStandardObjectType(), Nothing, objectId), StandardBacnetObject)
            Dim bacnetProp As BacnetProperty = bacnetObj.Properties.GetPropertyFromIdentifier(propertyId)
            If bacnetProp IsNot Nothing Then
                Return bacnetProp.PrimitiveType
            Else
                Return AsnPrimitiveType.Enumerated
            End If
        Else
            ' Try to get the mapping
            Dim member As System.Reflection.MemberInfo = GetType(PropertyIdentifier).GetField(propertyId.ToString)
            Dim att = member.GetCustomAttributes(GetType(AsnMapToPrimitiveAttribute), False)
            If att.Length > 0 Then
                Return CType(att(0), AsnMapToPrimitiveAttribute).PrimitiveType
            Else
                Return AsnPrimitiveType.Enumerated
            End If
        End If
    End Function

    ''' <summary>
    ''' Does nothing when no object is selected, and otherwise needs an attached device platform for
    ''' the BACnet service. For the two sending broadcast COV types, the point's DeviceID becomes
    ''' this device's own instance. PropertyID is then reset to PresentValue, or to -1 when the
    ''' object's standard class has no PresentValue property. Object types without a standard class
    ''' get PresentValue.
    ''' </summary>
    Private Sub UpdatePropertyForCOV()
        Dim objectId As ObjectIdentifier = GetObjectIdentifier()

        If objectId IsNot Nothing Then
            Dim bacnetService As IBacnetService = CType(DevicePlatform.Device, INetworkObject).GetService(Of IBacnetService)()
            If AccessType.Value = ExternalPointAccessType.SendGlobalBroadcastCOV Or AccessType.Value = ExternalPointAccessType.SendLocalBroadcastCOV Then
                DeviceID.Value = bacnetService.DeviceInstance
            End If

            If objectId.GetAssociatedStandardObjectType IsNot Nothing Then
                Dim bacnetObj As StandardBacnetObject = CType(Activator.CreateInstance(objectId.GetAssociatedStandardObjectType(), Nothing, objectId), StandardBacnetObject)
                Dim bacnetProp As BacnetProperty = bacnetObj.Properties.GetPropertyFromIdentifier(PropertyIdentifier.PresentValue)
                If bacnetProp Is Nothing Then
                    PropertyID.Value = -1
                Else
                    PropertyID.Value = PropertyIdentifier.PresentValue
                End If
            Else
                PropertyID.Value = PropertyIdentifier.PresentValue
            End If
        End If
    End Sub

    ''' <summary>
    ''' Lists the ASN primitive types a network point accepts: 8- and 16-bit integers of both signs,
    ''' unsigned 32-bit, Enumerated and 32-bit real. Signed 32-bit and every other type return
    ''' False.
    ''' </summary>
    Public Function IsPrimitiveTypeSupported(type As AsnPrimitiveType) As Boolean
        Select Case type
            Case AsnPrimitiveType.UnsignedInteger8Bits, AsnPrimitiveType.SignedInteger8Bits, AsnPrimitiveType.UnsignedInteger16Bits, AsnPrimitiveType.SignedInteger16Bits,
                 AsnPrimitiveType.UnsignedInteger32Bits, AsnPrimitiveType.Enumerated, AsnPrimitiveType.Real32Bits
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' True for the two subscription types and the three broadcast types, whether receiving or
    ''' sending; the other access types return False.
    ''' </summary>
    Public Function IsUsingCOV() As Boolean
        Select Case AccessType.Value
            Case ExternalPointAccessType.ConfirmedCOVSubscription, ExternalPointAccessType.UnconfirmedCOVSubscription, ExternalPointAccessType.ReceiveBroadcastCOV,
                     ExternalPointAccessType.SendLocalBroadcastCOV, ExternalPointAccessType.SendGlobalBroadcastCOV
                Return True
            Case Else
                Return False

        End Select
    End Function
#End Region

#Region "Overriden Methods"

    ''' <summary>
    ''' For an existing resource that follows the current device, DeviceID is brought in line with
    ''' the device's present BACnet instance and saved on its own before the base setup runs. The
    ''' conditions are ordered so DevicePlatform is tested before the service is used. A negative
    ''' instance leaves DeviceID unchanged.
    ''' </summary>
    Protected Overrides Sub InternalSetupResource()
        Dim bacnetService As IBacnetService = If(DevicePlatform IsNot Nothing, CType(DevicePlatform.Device, INetworkObject).GetService(Of IBacnetService)(), Nothing)

        'If not a new resource or it may clear the somevalues of the BACnet module script -  Invariant Version - Not Reset by project import method
        If IsNew = False AndAlso UseCurrentDevice.Value = True AndAlso DevicePlatform IsNot Nothing AndAlso DeviceID.Value <> bacnetService.DeviceInstance AndAlso bacnetService.DeviceInstance >= 0 Then
            DeviceID.Value = bacnetService.DeviceInstance
            DeviceID.Save()
        End If

        MyBase.InternalSetupResource()
    End Sub

    ''' <summary>
    ''' Runs the base checks first. For a point bound to a database device, the root's database
    ''' exploration service is searched for a device whose BACnet instance equals DeviceID. No match
    ''' raises a warning-severity configuration exception naming the block. Without that service, or
    ''' for any other binding, no device check is made.
    ''' </summary>
    Public Overrides Sub ValidateConfiguration(platform As Platform)
        MyBase.ValidateConfiguration(platform)

        If BindingType.Value = ExternalPointBindingType.DatabaseDevice Then
            Dim service As IDatabaseExplorationService = CType(DevicePlatform.Device, INetworkObject).GetRoot.GetService(Of IDatabaseExplorationService)()
            If service IsNot Nothing Then
                '
                ' Find the first matching device
                '
                Dim foundDevice As IDevice = service.FindFirstObject(Of IDevice)(
                   Function(dev As IDevice) As Boolean
                       Dim bacnetService = CType(dev, INetworkObject).GetService(Of IBacnetService)()
                       Return bacnetService IsNot Nothing AndAlso bacnetService.DeviceInstance = DeviceID.Value
                   End Function
                )
                If foundDevice Is Nothing Then
                    Throw New InvalidConfigurationException(String.Format("The block '{0}' refers to an invalid device instance.", Name), Nothing, Compilation.ErrorSeverity.Warning)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the point to its defaults, which also sets BindingType to Unassigned, and keeps it
    ''' active only while users still reference it. The name is cleared. The new configuration is
    ''' pushed asynchronously only when requested and when a device platform is attached.
    ''' </summary>
    Public Sub Disable(sendToDevice As Boolean)
        SetDefaultValues()
        Active = ResourceUsers.Count > 0
        Name = String.Empty
        If sendToDevice AndAlso DevicePlatform IsNot Nothing Then ConfigureDeviceAsync(DevicePlatform)
    End Sub

#End Region

#Region "IPresentValueHolder"

    ''' <summary>
    ''' Returns the live value as a single. The status byte at index 4 is not checked here, unlike
    ''' in GetFormattedValue.
    ''' </summary>
    Private Function IPresentValueHolder_GetValue() As Object Implements IPresentValueHolder.GetValue
        ' We use an internal function with a concrete type (byte) to avoid making "GetValueBytes" public
        Return BinaryConverter.ToSingle(GetValueBytes(), 0, ConfigurationEndianness)
    End Function

    ''' <summary>
    ''' Sends private data to the attached device with 15 as the first argument and the resource
    ''' index as a 16-bit value in the configuration endianness. A valid reply is exactly 5 bytes: a
    ''' 4-byte single followed by one status byte. Any other length raises an exception, and so does
    ''' a missing device platform.
    ''' </summary>
    Private Function GetValueBytes() As Byte()
        If DevicePlatform Is Nothing Then Throw New InvalidOperationException("The resource is not currently attached to a device.")
        Dim indexBytes() As Byte = BinaryConverter.GetBytes(CType(Index, Short), ConfigurationEndianness)
        Dim result() As Byte = CType(DevicePlatform.Device, INetworkObject).GetService(Of IBacnetService)().SendPrivateData(15, indexBytes)
        If result.Length <> 5 Then
            Throw New Exception("Invalid data length in response")
        End If
        Return result
    End Function

    ''' <summary>
    ''' Reads the value and status from one request. With status NoError, the value is formatted by
    ''' ResourceFormat when one is set, and otherwise the single is converted to text directly. Any
    ''' other status returns that status's enum description instead of a number.
    ''' </summary>
    Private Function IPresentValueHolder_GetFormattedValue() As String Implements IPresentValueHolder.GetFormattedValue
        Dim data() As Byte = GetValueBytes()
        Dim value As Single = BinaryConverter.ToSingle(data, 0, ConfigurationEndianness)
        Dim status As ExternalPointStatus = data(4)
        If status = ExternalPointStatus.NoError Then
            If ResourceFormat IsNot Nothing Then
                Return ResourceFormat.GetFormattedText(value, Project)
            Else
                Return value
            End If
        Else
            Return EnumTools.GetEnumMemberDescription(GetType(ExternalPointStatus), status)
        End If
    End Function

    ''' <summary>
    ''' Exposes the same ResourceFormat used for formatted values.
    ''' </summary>
    Private Function IPresentValueHolder_GetFormat() As Shapes.Blocks.PortFormat Implements IPresentValueHolder.GetFormat
        Return ResourceFormat
    End Function

#End Region

End Class
End Namespace
