Imports Braretix.Network.Data.Bacnet.Asn

''' <summary>
''' As documented in clause 21 BACnetClientCOV: a choice of a real increment or the default
''' increment (a NULL). A DefaultIncrement set to any value chooses the default increment.
''' </summary>
<AsnChoice()> _
Public Class ClientCOV
   Inherits BacnetObject

   Sub New()
      MyBase.New()
   End Sub

   <AsnMemberOrder(0)> _
   Private m_RealIncrement As New GenericBacnetProperty(Of Single)(Me, "m_RealIncrement")
   Public Property RealIncrement() As Single
      Get
         Return m_RealIncrement.Value
      End Get
      Set(value As Single)
         m_RealIncrement.Value = value
      End Set
   End Property

   <AsnMemberOrder(1), AsnMapToPrimitive(AsnPrimitiveType.Null)> _
   Private m_DefaultIncrement As New GenericBacnetProperty(Of Object)(Me, "m_DefaultIncrement")
   Public Property DefaultIncrement() As Object
      Get
         Return m_DefaultIncrement.Value
      End Get
      Set(value As Object)
         m_DefaultIncrement.Value = value
      End Set
   End Property

End Class
