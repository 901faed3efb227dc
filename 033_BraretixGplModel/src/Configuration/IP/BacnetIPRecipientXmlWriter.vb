' Writes BACnet/IP recipients to XML, choosing the elements for each property from the recipient
' type and address type. Device instance, MS/TP address and IP address are written only for the
' matching kind of recipient and never reach the base writer. The network number goes to the base
' writer only for direct addresses and remote broadcasts. The recipient type writes the broadcast
' addressing elements and then also goes through the base writer, like every unmatched property.
Imports System.Net
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Xml

Namespace Configuration.IP
  ''' <summary>
  ''' Specialized XML writer for <see cref="BacnetIPRecipient"/> objects.
  ''' </summary>
  Public Class BacnetIPRecipientXmlWriter
    Inherits Braretix.Shared.Properties.ComponentXmlWriter

#Region " Constructor "

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' 	Initializes a new instance of the <see cref="BacnetIPRecipientXmlWriter">BacnetIPRecipientXmlWriter</see> class.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Sub New()
      'now componnent, no longer resource
      MyBase.New()

    End Sub

#End Region

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' 	The component that is being written.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Overloads Property ObjectToWrite() As BacnetIPRecipient
      Get
        Return CType(MyBase.ObjectToWrite, BacnetIPRecipient)
      End Get
      Set(ByVal value As BacnetIPRecipient)
        MyBase.ObjectToWrite = value
      End Set
    End Property

    Public Overrides Function CanWrite(ByVal objectType As Type) As Boolean
      Return GetType(BacnetIPRecipient).IsAssignableFrom(objectType)
    End Function

    Protected Overrides Sub WritePropertyToXmlNode(ByVal prop As ObjectProperty, ByVal node As System.Xml.XmlNode)
      Select Case True
        Case prop Is Me.ObjectToWrite.DeviceInstance
          If Me.ObjectToWrite.RecipientType.Value = BacnetIPRecipientType.Device Then
            ' The value is written as 'Device,' followed by the instance, for example
            ' 'Device,1234', the form that the recipient reader strips back off.
            XmlTools.WriteElementValueFromPath(node, "Device", String.Format("Device,{0}", Me.ObjectToWrite.DeviceInstance.Value))
          End If
          Return
        Case prop Is Me.ObjectToWrite.NetworkNumber
          ' Local and global broadcasts get their network number in the RecipientType case
          ' instead, and device recipients get none; for those types the method returns before the
          ' base writer.
          If Not (Me.ObjectToWrite.RecipientType.Value = BacnetIPRecipientType.Address OrElse Me.ObjectToWrite.RecipientType.Value = BacnetIPRecipientType.RemoteBroadcast) Then
            Return
          End If
        Case prop Is Me.ObjectToWrite.MSTPAddress
          If Me.ObjectToWrite.RecipientType.Value = BacnetIPRecipientType.Address AndAlso Me.ObjectToWrite.AddressType.Value = BacnetIPRecipientAddressType.MSTP Then
            ' MSTPAddress must lie between 0 and 255, since CByte throws OverflowException beyond
            ' that; 31 is written as '1F'.
            XmlTools.WriteElementValueFromPath(node, "Address\MacAddress", CByte(Me.ObjectToWrite.MSTPAddress.Value).ToString("X2"))
          End If
          Return
        Case prop Is Me.ObjectToWrite.IPAddress
          If Me.ObjectToWrite.RecipientType.Value = BacnetIPRecipientType.Address AndAlso Me.ObjectToWrite.AddressType.Value = BacnetIPRecipientAddressType.IP Then
            Dim ip As String = String.Empty

            Dim tempAddress As IPAddress = Nothing
            If IPAddress.TryParse(Me.ObjectToWrite.IPAddress.Value, tempAddress) Then
              ip &= tempAddress.GetAddressBytes()(0).ToString("X2")
              ip &= tempAddress.GetAddressBytes()(1).ToString("X2")
              ip &= tempAddress.GetAddressBytes()(2).ToString("X2")
              ip &= tempAddress.GetAddressBytes()(3).ToString("X2")
              ip &= Me.ObjectToWrite.IPPort.Value.ToString("X4")
            End If
            XmlTools.WriteElementValueFromPath(node, "Address\MacAddress", ip)
          End If
          Return
        Case prop Is Me.ObjectToWrite.RecipientType
          ' Broadcasts are encoded as an empty MAC address. Local broadcasts use network number 0
          ' and global ones 65535, while a remote broadcast keeps the NetworkNumber that the base
          ' writer writes for that property.
          If Me.ObjectToWrite.RecipientType.Value = BacnetIPRecipientType.LocalBroadcast Then
            XmlTools.WriteElementValueFromPath(node, "Address\NetworkNumber", "0")
            XmlTools.WriteElementValueFromPath(node, "Address\MacAddress", String.Empty)
          Else
            If Me.ObjectToWrite.RecipientType.Value = BacnetIPRecipientType.GlobalBroadcast Then
              XmlTools.WriteElementValueFromPath(node, "Address\NetworkNumber", UShort.MaxValue.ToString())
              XmlTools.WriteElementValueFromPath(node, "Address\MacAddress", String.Empty)
            Else
              If Me.ObjectToWrite.RecipientType.Value = BacnetIPRecipientType.RemoteBroadcast Then
                XmlTools.WriteElementValueFromPath(node, "Address\MacAddress", String.Empty)
              End If
            End If
          End If
      End Select
      MyBase.WritePropertyToXmlNode(prop, node)
    End Sub


  End Class
End Namespace
