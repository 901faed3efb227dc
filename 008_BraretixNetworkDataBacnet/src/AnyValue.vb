' Holds one BACnet Any value. The decoded object sits in an optional wrapper at member position 0,
' and SourceBytes keeps a raw byte array next to it.
Imports Braretix.Network.Data.Bacnet.Asn

''' <summary>
''' As documented in clause 20.2.15 Any Value
''' </summary>
<AsnSequence()> _
Public Class AnyValue
   <AsnMemberOrder(0), AsnOptional()> _
   Private m_Value As New GenericBacnetProperty(Of Object)(Me, "m_Value")
   Public Property Value() As Object
      Get
         Return m_Value.Value
      End Get
      Set(value As Object)
         m_Value.Value = value
      End Set
   End Property

   ''' <summary>
   ''' This is a plain field with no Asn attribute, so it is not one of the sequence's members.
   ''' </summary>
   Private m_SourceBytes As Byte()
   Public Property SourceBytes() As Byte()
      Get
         Return m_SourceBytes
      End Get
      Set(value As Byte())
         m_SourceBytes = value
      End Set
   End Property

End Class
