' Keeps the two members of a BACnet address binding in GenericBacnetProperty wrappers built with
' Me and the field's name, and the public properties only forward to them. The AsnMemberOrder
' values place the device identifier before its address.
Imports Braretix.Network.Data.Bacnet.Asn

''' <summary>
''' As documented in clause 21 BACnetAddressBinding: a device and the address it answers at.
''' </summary>
<AsnSequence()> _
Public Class AddressBinding
   Inherits BacnetObject

   Sub New()
      MyBase.New()
   End Sub

   <AsnMemberOrder(0)> _
   Private m_DeviceIdentifier As New GenericBacnetProperty(Of ObjectIdentifier)(Me, "m_DeviceIdentifier")
   Public Property DeviceIdentifier() As ObjectIdentifier
      Get
         Return m_DeviceIdentifier.Value
      End Get
      Set(value As ObjectIdentifier)
         m_DeviceIdentifier.Value = value
      End Set
   End Property

   ''' <summary>
   ''' The address is itself an Address sequence, nested inside this one.
   ''' </summary>
   <AsnMemberOrder(1)> _
   Private m_DeviceAddress As New GenericBacnetProperty(Of Address)(Me, "m_DeviceAddress")
   Public Property DeviceAddress() As Address
      Get
         Return m_DeviceAddress.Value
      End Get
      Set(value As Address)
         m_DeviceAddress.Value = value
      End Set
   End Property

End Class
