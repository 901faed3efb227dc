' Builds one network variable of a LonMark profile object from its XML element. It reads identity,
' index, direction, and separate SI and US type formats, then loads the configuration properties
' nested under the element. Each property is created with this variable as its owner, so object,
' variable and property are linked by back references.
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Network.Data.Lon
Imports Braretix.Shared.Xml
Imports System.Xml

Namespace Platforms.ShortStack.LonMarkProfile
    Public Class ShortStackLonMarkProfileNetworkVariable
        Public ReadOnly Property ConfigurationProperties As New List(Of ShortStackLonMarkProfileConfigurationProperty)
        Public Property Name As String
        Public Property DisplayName As String
        Public Property ProfileLonMarkObject As ShortStackLonMarkProfileObject
        Public Property SiFormat As TypeFormatInfo
        Public Property UsFormat As TypeFormatInfo
        Public Property Index As Integer
        Public Property Input As Boolean


        Public Sub New(ByVal owner As ShortStackLonMarkProfileObject, ByVal node As XmlElement)
            Me.ProfileLonMarkObject = owner
            Me.Name = node.GetAttribute("name")
            Me.DisplayName = XmlTools.GetAttributeValue("displayName", node, Me.Name)
            ' index must be integer text; CInt throws when it is absent or non-numeric.
            Me.Index = CInt(node.GetAttribute("index"))
            ' Case-insensitive, so "True" and "TRUE" both mark an input. An absent attribute or
            ' any other text leaves Input False.
            Me.Input = XmlTools.GetAttributeValue("input", node, "false").Equals("true", StringComparison.InvariantCultureIgnoreCase)
            Me.SiFormat = New TypeFormatInfo(node.GetAttribute("siFormat"))
            Me.UsFormat = New TypeFormatInfo(node.GetAttribute("usFormat"))
            Me.LoadElements(node)
        End Sub


        Public Sub LoadElements(ByVal nvNode As XmlElement)
            ' Clearing first lets LoadElements be called again on the same instance without
            ' duplicating properties.
            Me.ConfigurationProperties.Clear()
            ' Only CP elements directly under a CPS child of this element are taken, in document
            ' order; when there are none, the list stays empty.
            For Each cp As XmlElement In nvNode.SelectNodes("CPS/CP")
                Me.ConfigurationProperties.Add(New ShortStackLonMarkProfileConfigurationProperty(Me, cp))
            Next
        End Sub
    End Class
End Namespace
