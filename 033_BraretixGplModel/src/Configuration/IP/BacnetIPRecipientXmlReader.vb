' Reads BACnet/IP recipients from XML, where the destination is held either as a Device element or
' as an Address element with a network number and a hex-encoded MAC address. When the reader
' reaches the RecipientType property, it first decodes that Recipient subtree. The subtree gives
' the recipient type, address type, network number, MS/TP or IP address and port, or device
' instance. The base component reader then processes the property as usual. The length of the
' MacAddress text decides which kind of recipient is set.
Imports System.Xml
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Xml

Namespace Configuration.IP
  ''' <summary>
  ''' Specialized XML reader for <see cref="BacnetIPRecipient"/> objects.
  ''' </summary>
  Public Class BacnetIPRecipientXmlReader
    Inherits Braretix.Shared.Properties.ComponentXmlReader

#Region " Constructor "

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' 	Initializes a new instance of the <see cref="BacnetIPRecipientXmlReader">BacnetIPRecipientXmlReader</see> class.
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
    Public Overloads Property ObjectToRead() As BacnetIPRecipient
      Get
        Return CType(MyBase.ObjectToRead, BacnetIPRecipient)
      End Get
      Set(ByVal value As BacnetIPRecipient)
        MyBase.ObjectToRead = value
      End Set
    End Property

    Public Overrides Function CanRead(ByVal objectType As Type) As Boolean
      Return GetType(BacnetIPRecipient).IsAssignableFrom(objectType)
    End Function

    ''' <summary>
    ''' Performs a readings step on the given member/property.
    ''' </summary>
    ''' <param name="prop">The property to be read.</param>
    ''' <param name="node">The XML node from which to read values.</param>
    ''' <remarks>
    ''' This method can be redefined in child classes in order to provide
    ''' specific reading strategies for critical properties.
    ''' </remarks>
    Protected Overrides Sub ReadPropertyFromXmlNode(ByVal prop As ObjectProperty, ByVal node As System.Xml.XmlNode)
      ' Only the RecipientType step triggers the decoding; the base reader still runs afterwards
      ' for every property, RecipientType included.
      If 1 = If(prop Is Me.ObjectToRead.RecipientType, 1, 0) Then

        Me.TryReadRecipientObjectFromXmlNode(node)
      End If

      MyBase.ReadPropertyFromXmlNode(prop, node)
    End Sub

    Private Function TryReadRecipientObjectFromXmlNode(ByVal destinationNode As XmlNode) As Boolean
      Dim returnStatus As Boolean

      Dim recipientNode As XmlNode = Nothing
      Dim addressNode As XmlNode = Nothing
      Dim macAddressNode As XmlNode = Nothing
      Dim deviceNode As XmlNode = Nothing

      Dim networkNumberNode As XmlNode = Nothing

      ' Address takes precedence over Device, which is only looked at when Recipient has no
      ' Address child. The result is False when there is no Recipient, when neither child is
      ' present, or when the MAC address has an unsupported length.
      If Me.TryFindNode(destinationNode, "Recipient", recipientNode) Then
        If Me.TryFindNode(recipientNode, "Address", addressNode) Then

          If Me.TryFindNode(addressNode, "NetworkNumber", networkNumberNode) Then
            ' An empty network number is skipped and leaves NetworkNumber unchanged; non-numeric
            ' text makes Integer.Parse throw FormatException.
            If Not String.IsNullOrEmpty(networkNumberNode.InnerText) Then
              Me.ObjectToRead.NetworkNumber.FastSetValue(Integer.Parse(networkNumberNode.InnerText))
            End If
          End If

          If Me.TryFindNode(addressNode, "MacAddress", macAddressNode) Then
            returnStatus = True

            Select Case macAddressNode.InnerText.Length
              Case 0
                'Le réseau est connu mais pas la destination
                'Intéressant dans le cas d'un broadcast réseau
                If Not networkNumberNode Is Nothing Then
                  ' The broadcast kind comes from the network number: '0' gives LocalBroadcast and
                  ' '65535' (UShort.MaxValue) gives GlobalBroadcast. Any other number, or no
                  ' NetworkNumber element at all, gives RemoteBroadcast.
                  Select Case networkNumberNode.InnerText
                    Case "0"
                      Me.ObjectToRead.RecipientType.FastSetValue(BacnetIPRecipientType.LocalBroadcast)
                    Case UShort.MaxValue.ToString()
                      Me.ObjectToRead.RecipientType.FastSetValue(BacnetIPRecipientType.GlobalBroadcast)
                    Case Else
                      Me.ObjectToRead.RecipientType.FastSetValue(BacnetIPRecipientType.RemoteBroadcast)
                  End Select
                Else
                  ' le reseau réel est inconnu 
                  Me.ObjectToRead.RecipientType.FastSetValue(BacnetIPRecipientType.RemoteBroadcast)
                End If
              Case 2
                'Adresse 8.2 = MSTP

                Me.ObjectToRead.RecipientType.FastSetValue(BacnetIPRecipientType.Address)
                Me.ObjectToRead.AddressType.FastSetValue(BacnetIPRecipientAddressType.MSTP)

                ' Two hex digits hold the MS/TP station; for example, '1F' parses to 31.
                Me.ObjectToRead.MSTPAddress.FastSetValue(Convert.ToInt32(macAddressNode.InnerText, 16))
              Case 12
                'Adresse 8.3 = IP

                Me.ObjectToRead.RecipientType.FastSetValue(BacnetIPRecipientType.Address)
                Me.ObjectToRead.AddressType.FastSetValue(BacnetIPRecipientAddressType.IP)

                Dim tempAddressBytes(3) As String

                For k As Integer = 0 To 3
                  tempAddressBytes(k) = CStr(Convert.ToInt32(macAddressNode.InnerText.Substring(2 * k, 2), 16))
                Next

                Me.ObjectToRead.IPAddress.FastSetValue(String.Join(".", tempAddressBytes))
                Me.ObjectToRead.IPPort.FastSetValue(Convert.ToInt32(macAddressNode.InnerText.Substring(8), 16))
              Case Else
                'fmt invalide
                returnStatus = False
            End Select
          End If

        ElseIf Me.TryFindNode(recipientNode, "Device", deviceNode) Then
          Me.ObjectToRead.RecipientType.FastSetValue(BacnetIPRecipientType.Device)
          ' The text is expected to start with 'Device,'; for 'Device,1234' the first seven
          ' characters are cut off and 1234 is parsed.
          Me.ObjectToRead.DeviceInstance.FastSetValue(Integer.Parse(deviceNode.InnerText.Substring("Device,".Length)))
          returnStatus = True
        End If
      End If

      Return returnStatus
    End Function

    Private Function TryFindNode(ByVal parentNode As XmlNode, name As String, ByRef node As XmlNode) As Boolean
      Try
        ' Exceptions from SelectSingleNode, such as an invalid XPath expression, are swallowed and
        ' reported as not found.
        node = parentNode.SelectSingleNode(name)
        Return node IsNot Nothing
      Catch ex As Exception
        Return False
      End Try
    End Function

  End Class
End Namespace
