' Writes notification recipients to XML, giving five properties their own element names and text
' formats and leaving every other property to the base component writer. Valid days and
' transitions become bit strings, the time window is widened to whole seconds, and the
' notification type is stored as a Boolean flag.
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Xml

Namespace Configuration.IP
  ''' <summary>
  ''' Specialized XML writer for <see cref="BacnetIPNotificationRecipient"/> objects.
  ''' </summary>
  Public Class BacnetIPNotificationRecipientXmlWriter
    Inherits Braretix.Shared.Properties.ComponentXmlWriter

#Region " Constructor "

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' 	Initializes a new instance of the <see cref="BacnetIPNotificationRecipientXmlWriter">BacnetIPNotificationRecipientXmlWriter</see> class.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Sub New()
      MyBase.New()

    End Sub

#End Region

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' 	The component that is being written.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Overloads Property ObjectToWrite() As BacnetIPNotificationRecipient
      Get
        Return CType(MyBase.ObjectToWrite, BacnetIPNotificationRecipient)
      End Get
      Set(ByVal value As BacnetIPNotificationRecipient)
        MyBase.ObjectToWrite = value
      End Set
    End Property

    Public Overrides Function CanWrite(ByVal objectType As Type) As Boolean
      Return GetType(BacnetIPNotificationRecipient).IsAssignableFrom(objectType)
    End Function

    Protected Overrides Sub WritePropertyToXmlNode(ByVal prop As ObjectProperty, ByVal node As System.Xml.XmlNode)
      Select Case True
        Case prop Is Me.ObjectToWrite.DayOfWeek
          XmlTools.WriteElementValueFromPath(node, "ValidDays", Me.ObjectToWrite.DayOfWeek.Value.GetValuesAsBitString())
        Case prop Is Me.ObjectToWrite.StartTime
          ' The start time gets zero seconds appended, so '08:00' is written as '08:00:00.00', the
          ' very start of that minute.
          XmlTools.WriteElementValueFromPath(node, "FromTime", Me.ObjectToWrite.StartTime.Value & ":00.00")
        Case prop Is Me.ObjectToWrite.EndTime
          ' The end time gets ':59.99' appended, so '17:30' is written as '17:30:59.99' and the
          ' window covers the whole final minute.
          XmlTools.WriteElementValueFromPath(node, "ToTime", Me.ObjectToWrite.EndTime.Value & ":59.99")
        Case prop Is Me.ObjectToWrite.NotificationType
          ' Only Confirmed writes 'True'; every other notification type writes 'False', through
          ' Boolean.ToString.
          XmlTools.WriteElementValueFromPath(node, "IssueConfirmedNotifications", (Me.ObjectToWrite.NotificationType.Value = BacnetIPNotificationType.Confirmed).ToString())
        Case prop Is Me.ObjectToWrite.TransitionEnable
          XmlTools.WriteElementValueFromPath(node, "Transitions", Me.ObjectToWrite.TransitionEnable.Value.GetValuesAsBitString())
        Case Else
          ' Any property not matched above, including ones added to the class later, falls back to
          ' the default writing.
          MyBase.WritePropertyToXmlNode(prop, node)
      End Select
    End Sub


  End Class
End Namespace
