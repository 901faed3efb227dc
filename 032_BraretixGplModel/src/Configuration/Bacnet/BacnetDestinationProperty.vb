' Defines a BACnet notification destination structure and its nested recipient structure. Both are
' built from named child properties that are registered in their constructors and read back by
' name through the typed getters. A new destination is valid on every day, has a time window that
' ends at 23:59:59 and has three event transition bits set. A new recipient is a device recipient.
' The recipient chooses which children go into the binary stream from its Type, and its
' GetBinaryData and SetBinaryData mirror each other: broadcast types are written as an Address
' with zero MAC length and a marker Network value, and are read back into the matching broadcast
' type.
Option Explicit On
Option Infer On
Option Strict Off

Imports Braretix.Gpl.Model.Basic
Imports Braretix.Network.Data.Bacnet

Namespace Configuration.Bacnet
    ''' <summary>
    ''' Represents a Destination
    ''' </summary>
    Public Class BacnetDestinationProperty
        Inherits StructureProperty

#Region "Property"

        ''' <summary>
        ''' Each getter looks up its child by the key registered in the constructor, so the string
        ''' here must match the one passed to AddNewElement.
        ''' </summary>
        Public ReadOnly Property DestinationName() As StringProperty
            Get
                Return DirectCast(Me.GetElement("DestinationName"), StringProperty)
            End Get
        End Property

        ''' <summary>
        ''' Eight-bit field; the constructor switches on every bit.
        ''' </summary>
        Public ReadOnly Property ValidDays() As BitFieldProperty
            Get
                Return DirectCast(Me.GetElement("ValidDays"), BitFieldProperty)
            End Get
        End Property

        Public ReadOnly Property FromTime() As TimeProperty
            Get
                Return DirectCast(Me.GetElement("FromTime"), TimeProperty)
            End Get
        End Property

        ''' <summary>
        ''' The constructor sets this to 23:59:59, while FromTime keeps the TimeProperty default.
        ''' </summary>
        Public ReadOnly Property ToTime() As TimeProperty
            Get
                Return DirectCast(Me.GetElement("ToTime"), TimeProperty)
            End Get
        End Property

        ''' <summary>
        ''' Registered as a 32-bit unsigned scalar.
        ''' </summary>
        Public ReadOnly Property ProcessIdentifier() As ScalarProperty
            Get
                Return DirectCast(Me.GetElement("ProcessIdentifier"), ScalarProperty)
            End Get
        End Property

        Public ReadOnly Property IssueConfirmedNotifications() As BooleanProperty
            Get
                Return DirectCast(Me.GetElement("IssueConfirmedNotifications"), BooleanProperty)
            End Get
        End Property

        Public ReadOnly Property EventTransitionBits() As BitFieldProperty
            Get
                Return DirectCast(Me.GetElement("EventTransitionBits"), BitFieldProperty)
            End Get
        End Property

        ''' <summary>
        ''' A nested structure whose binary layout depends on its own Type; see
        ''' BacnetRecipientProperty below.
        ''' </summary>
        Public ReadOnly Property Recipient() As BacnetRecipientProperty
            Get
                Return DirectCast(Me.GetElement("Recipient"), BacnetRecipientProperty)
            End Get
        End Property

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Initializes a new instance of the <see cref="BacnetDestinationProperty"/> class.
        ''' </summary>
        ''' <param name="name">The name of this object.</param>
        Public Sub New(ByVal owner As Object, ByVal name As String)
            ' The owner and name go to the base structure before any child is added, because each
            ' child is created with this instance as its owner.
            MyBase.New(owner, name)

            ' Children are registered in this order, which differs from the getter order above;
            ' the getters look children up by name, so only the keys matter to them.
            Me.AddNewElement(New StringProperty(Me, "DestinationName"))
            Me.AddNewElement(New BitFieldProperty(Me, "ValidDays", 8))
            Me.AddNewElement(New TimeProperty(Me, "FromTime"))
            Me.AddNewElement(New TimeProperty(Me, "ToTime"))
            Me.AddNewElement(New BacnetRecipientProperty(Me, "Recipient"))
            Me.AddNewElement(New ScalarProperty(Me, "ProcessIdentifier", ScalarPropertyType.UnsignedInteger32Bits))
            Me.AddNewElement(New BooleanProperty(Me, "IssueConfirmedNotifications"))
            Me.AddNewElement(New BitFieldProperty(Me, "EventTransitionBits", 8))

            ' Only bits 5, 6 and 7 of the eight are set by default; the other bits keep the
            ' BitFieldProperty default.
            Me.EventTransitionBits.Bits(5).Value = True
            Me.EventTransitionBits.Bits(6).Value = True
            Me.EventTransitionBits.Bits(7).Value = True

            ' Every bit of ValidDays is switched on, so a new destination is valid on all days.
            For Each _bits As BooleanProperty In Me.ValidDays.Bits
                _bits.Value = True
            Next

            ' DestinationName stays in the model but is left out of the binary stream.
            Me.DestinationName.IncludeInBinaryStream = False

            ' Together with the default FromTime, this gives a window that reaches the last second
            ' of the day.
            Me.ToTime.Hour.Value = 23
            Me.ToTime.Minute.Value = 59
            Me.ToTime.Second.Value = 59

            ' Save runs only after every default above has been assigned.
            Me.Save()
        End Sub

#End Region

    End Class

    ''' <summary>
    ''' Represents a recipient
    ''' </summary>
    Public Class BacnetRecipientProperty
        Inherits StructureProperty

#Region "Property"

        ''' <summary>
        ''' A one-byte enumeration whose byte comes first in the data; SetBinaryData reads it to
        ''' choose the layout before parsing.
        ''' </summary>
        Public ReadOnly Property Type() As EnumerationProperty(Of BacnetRecipientType)
            Get
                Return DirectCast(Me.GetElement("Type"), EnumerationProperty(Of BacnetRecipientType))
            End Get
        End Property

        Public ReadOnly Property DeviceObjectInstance() As ScalarProperty
            Get
                Return DirectCast(Me.GetElement("DeviceObjectInstance"), ScalarProperty)
            End Get
        End Property

        Public ReadOnly Property DeviceTypeUnused() As ScalarProperty
            Get
                Return DirectCast(Me.GetElement("DeviceTypeUnused"), ScalarProperty)
            End Get
        End Property

        Public ReadOnly Property MacAddressLength() As ScalarProperty
            Get
                Return DirectCast(Me.GetElement("MacAddressLength"), ScalarProperty)
            End Get
        End Property

        ''' <summary>
        ''' Four entries, each an 8-bit unsigned scalar.
        ''' </summary>
        Public ReadOnly Property MacAddress() As ArrayProperty(Of ScalarProperty)
            Get
                Return DirectCast(Me.GetElement("MacAddress"), ArrayProperty(Of ScalarProperty))
            End Get
        End Property

        Public ReadOnly Property MacAddressPort() As ScalarProperty
            Get
                Return DirectCast(Me.GetElement("MacAddressPort"), ScalarProperty)
            End Get
        End Property

        Public ReadOnly Property UnusedMacAddress() As ScalarProperty
            Get
                Return DirectCast(Me.GetElement("UnusedMacAddress"), ScalarProperty)
            End Get
        End Property

        Public ReadOnly Property Network() As ScalarProperty
            Get
                Return DirectCast(Me.GetElement("Network"), ScalarProperty)
            End Get
        End Property

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Initializes a new instance of the <see cref="BacnetRecipientProperty"/> class.
        ''' </summary>
        ''' <param name="name">The name of this object.</param>
        Public Sub New(ByVal owner As Object, ByVal name As String)
            MyBase.New(owner, name)

            ' The length argument 1 makes Type a single byte, which SetBinaryData relies on when
            ' it reads data(0).
            Me.AddNewElement(New EnumerationProperty(Of BacnetRecipientType)(Me, "Type", 1))
            Me.AddNewElement(New ScalarProperty(Me, "DeviceObjectInstance", ScalarPropertyType.UnsignedInteger32Bits))
            Me.AddNewElement(New ScalarProperty(Me, "DeviceTypeUnused", ScalarPropertyType.UnsignedInteger64Bits))
            Me.AddNewElement(New ScalarProperty(Me, "MacAddressLength", ScalarPropertyType.UnsignedInteger16Bits))
            Me.AddNewElement(New ArrayProperty(Of ScalarProperty)(Me, "MacAddress", 4, ScalarPropertyType.UnsignedInteger8Bits))
            Me.AddNewElement(New ScalarProperty(Me, "MacAddressPort", ScalarPropertyType.UnsignedInteger16Bits))
            Me.AddNewElement(New ScalarProperty(Me, "UnusedMacAddress", ScalarPropertyType.UnsignedInteger16Bits))
            Me.AddNewElement(New ScalarProperty(Me, "Network", ScalarPropertyType.UnsignedInteger16Bits))

            'default
            Me.Type.Value = BacnetRecipientType.Device
            ' The defaults describe device instance 1. MacAddressPort 47808 is the usual BACnet/IP
            ' UDP port, but the MAC fields stay out of the stream while Type is Device.
            Me.DeviceObjectInstance.Value = 1
            Me.MacAddressLength.Value = 1
            Me.MacAddressPort.Value = 47808

            ' Applies the layout for the default Device type, so the include flags agree with Type
            ' from the start.
            ConfigureBinaryStream(Me.Type.Value)

            Me.Save()
        End Sub

#End Region

#Region "Method"

        ''' <summary>
        ''' Switches between two exclusive layouts. Device includes only DeviceObjectInstance and
        ''' DeviceTypeUnused; every other type, the broadcast types included, includes only the two
        ''' MAC length and address fields, the port, UnusedMacAddress and Network. Type itself is
        ''' never touched here, so it is always in the stream.
        ''' </summary>
        Private Sub ConfigureBinaryStream(recipientType As BacnetRecipientType)
            If recipientType = BacnetRecipientType.Device Then
                Me.DeviceObjectInstance.IncludeInBinaryStream = True
                Me.DeviceTypeUnused.IncludeInBinaryStream = True
                Me.MacAddressLength.IncludeInBinaryStream = False
                Me.MacAddress.IncludeInBinaryStream = False
                Me.MacAddressPort.IncludeInBinaryStream = False
                Me.UnusedMacAddress.IncludeInBinaryStream = False
                Me.Network.IncludeInBinaryStream = False
            Else
                Me.DeviceObjectInstance.IncludeInBinaryStream = False
                Me.DeviceTypeUnused.IncludeInBinaryStream = False
                Me.MacAddressLength.IncludeInBinaryStream = True
                Me.MacAddress.IncludeInBinaryStream = True
                Me.MacAddressPort.IncludeInBinaryStream = True
                Me.UnusedMacAddress.IncludeInBinaryStream = True
                Me.Network.IncludeInBinaryStream = True
            End If
        End Sub

        ''' <summary>
        ''' Builds the wire bytes from values that are altered only for the call. It snapshots the
        ''' current bytes into bt, rewrites some children for transmission, serializes, and then
        ''' reloads bt through the base SetBinaryData, which skips this class's decoding. The port
        ''' is reloaded from its own bytes as big-endian, so with a little-endian request its two
        ''' bytes are swapped in the output. Example: a GlobalBroadcast recipient is sent as Type
        ''' Address, MacAddressLength 0 and Network 65535, yet still reports GlobalBroadcast after
        ''' the call.
        ''' </summary>
        Public Overrides Function GetBinaryData(ByVal endianness As Braretix.Shared.Tools.Endianness) As Byte()
            ' Type may have changed since the last call, so the include flags are refreshed before
            ' the snapshot is taken.
            ConfigureBinaryStream(Me.Type.Value)

            'Save our value
            Dim bt As Byte() = MyBase.GetBinaryData(endianness)

            'mac address routing is not supported
            Me.MacAddressPort.SetBinaryData(Me.MacAddressPort.GetBinaryData(endianness), Braretix.Shared.Tools.Endianness.BigEndian, False)

            Select Case Me.Type.Value
                Case BacnetRecipientType.Device

                    ' The instance is combined with the Device object type into one identifier,
                    ' and that 32-bit value is written over DeviceObjectInstance. The stream
                    ' therefore carries the packed identifier rather than the bare instance, and
                    ' SetBinaryData unpacks it again.
                    Dim id As New ObjectIdentifier(ObjectType.Device, CInt(Me.DeviceObjectInstance.Value))
                    Me.DeviceObjectInstance.SetBinaryData(Braretix.Shared.Tools.BinaryConverter.GetBytes(id.ToUInt32(), 4, endianness), endianness, False)

                ' Address recipients are written as they are.
                Case BacnetRecipientType.Address
                Case Else
                    'We need pretend that our routing is using MacAddress
                    If (Me.Type.Value = BacnetRecipientType.LocalBroadcast) Then
                        ' Zero and 65535 each consist of two equal bytes ({0,0} and {FF,FF}), so
                        ' BitConverter's platform byte order gives the same value under any
                        ' endianness. RemoteBroadcast keeps its own Network number.
                        Me.Network.SetBinaryData(BitConverter.GetBytes(CUShort(0)), endianness, False)
                    ElseIf (Me.Type.Value = BacnetRecipientType.GlobalBroadcast) Then
                        Me.Network.SetBinaryData(BitConverter.GetBytes(CUShort(65535)), endianness, False)
                    End If

                    'Push our Network value into the mac address array
                    Me.Type.SetBinaryData(New Byte() {CByte(BacnetRecipientType.Address)}, endianness, False)
                    ' On an Address recipient, a zero MAC length is the marker SetBinaryData uses
                    ' to recover the broadcast type from Network.
                    Me.MacAddressLength.SetBinaryData(BitConverter.GetBytes(CUShort(0)), endianness, False)
            End Select

            'Write
            Dim retBuffer = MyBase.GetBinaryData(endianness)

            'Reset
            MyBase.SetBinaryData(bt, endianness, False)

            ' retBuffer was captured before the restore, so it holds the altered wire values while
            ' the object holds its original values again.
            Return retBuffer
        End Function

        ''' <summary>
        ''' Mirrors GetBinaryData in five steps: it picks the layout from the type byte, parses,
        ''' restores the port byte order, unpacks the device identifier, and turns an Address with
        ''' zero MAC length back into a broadcast type by its Network value.
        ''' </summary>
        Public Overrides Sub SetBinaryData(ByVal data() As Byte, ByVal endianness As Braretix.Shared.Tools.Endianness, ByVal saveAfter As Boolean)
            ' The layout must be set before parsing because the included fields depend on Type.
            ' With empty data, the previous layout stays in place.
            If data.Length > 0 Then
                ConfigureBinaryStream(CType(data(0), BacnetRecipientType))
            End If

            MyBase.SetBinaryData(data, endianness, saveAfter)

            'mac address routing is not supported
            Me.MacAddressPort.SetBinaryData(Me.MacAddressPort.GetBinaryData(Braretix.Shared.Tools.Endianness.BigEndian), endianness, saveAfter)

            ' Type here is the value just parsed, so broadcast recipients arrive as Address.
            Select Case Me.Type.Value
                Case BacnetRecipientType.Device

                    ' After parsing, DeviceObjectInstance holds the packed 32-bit identifier; only
                    ' its instance part is kept.
                    Dim deviceId As New ObjectIdentifier(CUInt(Me.DeviceObjectInstance.Value))
                    Me.DeviceObjectInstance.Value = deviceId.InstanceId

                Case BacnetRecipientType.Address
                    ' Example: Network 0 gives LocalBroadcast, 65535 gives GlobalBroadcast, and
                    ' any other value, such as 5, gives RemoteBroadcast. An Address with a
                    ' non-zero MAC length stays Address.
                    If (Me.MacAddressLength.Value = 0) Then
                        'our type is not device, so we should have mac in our mac address array
                        If (Me.Network.Value = 0) Then
                            Me.Type.Value = BacnetRecipientType.LocalBroadcast
                        ElseIf (Me.Network.Value = 65535) Then
                            Me.Type.Value = BacnetRecipientType.GlobalBroadcast
                        Else
                            Me.Type.Value = BacnetRecipientType.RemoteBroadcast
                        End If
                    End If
            End Select

            'save after 
            If (saveAfter) Then
                ' Saves only when the caller asked for it, matching the saveAfter passed to the
                ' child writes above.
                Me.Save()
            End If
        End Sub

#End Region

    End Class
End Namespace
