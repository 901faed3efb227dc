Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Xml

Namespace Configuration.IP
  ''' <summary>
  ''' Specialized XML reader for <see cref="BacnetIPNotificationRecipient"/> objects.
  ''' </summary>
  Public Class BacnetIPNotificationRecipientXmlReader
    Inherits Braretix.Shared.Properties.ComponentXmlReader

#Region " Constructor "

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' 	Initializes a new instance of the <see cref="BacnetIPNotificationRecipientXmlReader">BacnetIPNotificationRecipientXmlReader</see> class.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Sub New()

      MyBase.New()
    End Sub

#End Region

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' 	The component that is being read.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Overloads Property ObjectToRead() As BacnetIPNotificationRecipient
      Get
        ' Throws InvalidCastException if the component is of another type. CanRead limits the
        ' reader to notification recipients and their subclasses.
        Return CType(MyBase.ObjectToRead, BacnetIPNotificationRecipient)
      End Get
      Set(ByVal value As BacnetIPNotificationRecipient)
        MyBase.ObjectToRead = value
      End Set
    End Property

    ''' <summary>
    ''' The days, times, notification type and transitions are read in ReadPropertyFromXmlNode; the
    ''' base component reader reads every other property of a notification recipient.
    ''' </summary>
    Public Overrides Function CanRead(ByVal objectType As Type) As Boolean
      Return GetType(BacnetIPNotificationRecipient).IsAssignableFrom(objectType)
    End Function

    ''' <summary>
    ''' Reads the properties that the writer stores under its own element names and formats.
    ''' </summary>
    Protected Overrides Sub ReadPropertyFromXmlNode(ByVal prop As ObjectProperty, ByVal node As System.Xml.XmlNode)
      Dim valueNode As System.Xml.XmlNode
      Select Case True
        Case prop Is Me.ObjectToRead.DayOfWeek
          valueNode = node.SelectSingleNode("ValidDays")
          If valueNode IsNot Nothing Then
            Me.ObjectToRead.DayOfWeek.Value.SetValuesFromBitString(valueNode.InnerText)
          End If
        Case prop Is Me.ObjectToRead.StartTime, prop Is Me.ObjectToRead.EndTime
          valueNode = node.SelectSingleNode(If(prop Is Me.ObjectToRead.StartTime, "FromTime", "ToTime"))
          If valueNode IsNot Nothing Then
            ' The seconds the writer appends are dropped, so "08:00:00.00" reads back as "08:00".
            prop.FastSetValue(valueNode.InnerText.Substring(0, valueNode.InnerText.LastIndexOf(":"c)))
          End If
        Case prop Is Me.ObjectToRead.NotificationType
          valueNode = node.SelectSingleNode("IssueConfirmedNotifications")
          If valueNode IsNot Nothing Then
            prop.FastSetValue(If(Convert.ToBoolean(valueNode.InnerText), BacnetIPNotificationType.Confirmed, BacnetIPNotificationType.Unconfirmed))
          End If
        Case prop Is Me.ObjectToRead.TransitionEnable
          valueNode = node.SelectSingleNode("Transitions")
          If valueNode IsNot Nothing Then
            Me.ObjectToRead.TransitionEnable.Value.SetValuesFromBitString(valueNode.InnerText)
          End If
        Case Else
          MyBase.ReadPropertyFromXmlNode(prop, node)
      End Select
    End Sub

  End Class
End Namespace
