Imports Braretix.Network.Data.Bacnet.Asn

''' <summary>
''' As documented in clause 21 BACnetAddress: a network number (0 for the local network) and a
''' MAC address (empty for a broadcast).
''' </summary>
<AsnSequence()> _
Public Class Address
   Inherits BacnetObject

   Sub New()
      MyBase.New()
   End Sub

   <AsnMemberOrder(0)> _
   Private m_NetworkNumber As New GenericBacnetProperty(Of UShort)(Me, "m_NetworkNumber")
   Public Property NetworkNumber() As UShort
      Get
         Return m_NetworkNumber.Value
      End Get
      Set(value As UShort)
         m_NetworkNumber.Value = value
      End Set
   End Property

   <AsnMemberOrder(1)> _
   Private m_MacAddress As New GenericBacnetProperty(Of Byte())(Me, "m_MacAddress")
   Public Property MacAddress() As Byte()
      Get
         Return m_MacAddress.Value
      End Get
      Set(value As Byte())
         m_MacAddress.Value = value
      End Set
   End Property

End Class
