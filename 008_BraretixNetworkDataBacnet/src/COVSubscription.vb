' An entry of a device's COV subscription list, encoded as an ASN.1 sequence of five context
' tagged members. Each member is a GenericBacnetProperty field given its own field name as a
' string. Each public property reads and writes that field's Value.
Imports Braretix.Network.Data.Bacnet.Asn

''' <summary>
''' As documented in clause 21 BACnetCOVSubscription: one entry of active-cov-subscriptions.
''' </summary>
<AsnSequence()> _
Public Class COVSubscription
   Inherits BacnetObject

   Sub New()
      MyBase.New()
   End Sub

   ''' <summary>
   ''' Tag numbers 0 to 4 also set the encoding order, so renumbering a member reorders the
   ''' sequence.
   ''' </summary>
   <AsnTagNumber(0)> _
   Private m_Recipient As New GenericBacnetProperty(Of RecipientProcess)(Me, "m_Recipient")
   Public Property Recipient() As RecipientProcess
      Get
         Return m_Recipient.Value
      End Get
      Set(value As RecipientProcess)
         m_Recipient.Value = value
      End Set
   End Property

   <AsnTagNumber(1)> _
   Private m_MonitoredPropertyReference As New GenericBacnetProperty(Of ObjectPropertyReference)(Me, "m_MonitoredPropertyReference")
   Public Property MonitoredPropertyReference() As ObjectPropertyReference
      Get
         Return m_MonitoredPropertyReference.Value
      End Get
      Set(value As ObjectPropertyReference)
         m_MonitoredPropertyReference.Value = value
      End Set
   End Property

   <AsnTagNumber(2)> _
   Private m_IssueConfirmedNotifications As New GenericBacnetProperty(Of Boolean)(Me, "m_IssueConfirmedNotifications")
   Public Property IssueConfirmedNotifications() As Boolean
      Get
         Return m_IssueConfirmedNotifications.Value
      End Get
      Set(value As Boolean)
         m_IssueConfirmedNotifications.Value = value
      End Set
   End Property

   <AsnTagNumber(3)> _
   Private m_TimeRemaining As New GenericBacnetProperty(Of UInteger)(Me, "m_TimeRemaining")
   Public Property TimeRemaining() As UInteger
      Get
         Return m_TimeRemaining.Value
      End Get
      Set(value As UInteger)
         m_TimeRemaining.Value = value
      End Set
   End Property

   ''' <summary>
   ''' Only this member is marked optional; the other four are required in every entry.
   ''' </summary>
   <AsnTagNumber(4), AsnOptional()> _
   Private m_CovIncrement As New GenericBacnetProperty(Of Single)(Me, "m_CovIncrement")
   Public Property CovIncrement() As Single
      Get
         Return m_CovIncrement.Value
      End Get
      Set(value As Single)
         m_CovIncrement.Value = value
      End Set
   End Property

End Class
