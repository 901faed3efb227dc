' Fetches the nLight channels from a device's REST interface as XML and parses each one into an
' NLightChannelInfo. It can then sort them and check for mixed gateway addressing. Both the sort
' and the check work from each channel's decoded mode, type and gateway, so they depend on
' NLightResourceHelper's mappings.
Imports Braretix.Gpl.Model.Configuration.IP.NLight
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Rest.Services
Imports RestSharp
Imports System.Collections.Generic
Imports System.Xml


Namespace Network.Data.NLight
Public Class NLightChannelInfoCollection
    Inherits List(Of NLightChannelInfo)

    Public Sub ReadFromDevice(ByVal device As Braretix.Network.Data.IDevice)
        Dim restCommunicationService As IRestCommunicationService = device.GetService(Of IRestCommunicationService)()
        ' Only the raw response Content is used here, as XML text.
        Dim restObject As IRestResponse(Of List(Of String)) = restCommunicationService.SendGetRequest(Of List(Of String))("protocols/nlight/channels?&encode=xml&$expand=*($levels=1)", 1UI)

        Me.ReadFromXml(restObject.Content)
    End Sub

    Public Sub ReadFromXml(ByVal xml As String)
        Dim doc As New XmlDocument()
        doc.LoadXml(xml)
        Me.ReadFromXmlDocument(doc)
    End Sub

    Public Sub ReadFromXmlDocument(ByVal doc As XmlDocument)
        ' The // path finds NLightChannel elements at any depth. If reading a channel throws, the
        ' loop stops and the channels already read stay added.
        For Each node As XmlElement In doc.SelectNodes("//NLightChannel")
            Dim channel As New NLightChannelInfo()
            channel.ReadFromXmlNode(node)
            Me.Add(channel)
        Next
    End Sub

    ''' <summary>
    ''' Replaces the parameterless List.Sort for callers holding this type, so they get the ordering
    ''' below.
    ''' </summary>
    Public Overloads Sub Sort()
        MyBase.Sort(AddressOf OnCompareNLightChannelInfo)
    End Sub

    ''' <summary>
    ''' Orders by mode (descending enum value), then by type (ascending). Global channels are then
    ''' ordered by label. Other channels are ordered by gateway type, then case-insensitive HexID,
    ''' then numeric zone, then channel number.
    ''' </summary>
    Private Shared Function OnCompareNLightChannelInfo(ByVal info1 As NLightChannelInfo, ByVal info2 As NLightChannelInfo) As Integer
        Dim result As Integer

        Dim channelMode1 As NLightChannelMode = info1.GetChannelMode()
        Dim channelMode2 As NLightChannelMode = info2.GetChannelMode()

        If channelMode1 <> channelMode2 Then
            ' Global come first
            result = channelMode2 - channelMode1
        Else
            Dim channelType1 As NLightChannelType = info1.GetChannelType()
            Dim channelType2 As NLightChannelType = info2.GetChannelType()
            If channelType1 <> channelType2 Then
                result = channelType1 - channelType2
            Else
                If channelMode1 = NLightChannelMode.Global Then
                    result = [String].Compare(info1.Label, info2.Label)
                Else
                    Dim gatewayType1 As NLightChannelGatewayType = info1.GetGatewayType()
                    Dim gatewayType2 As NLightChannelGatewayType = info2.GetGatewayType()

                    If gatewayType1 <> gatewayType2 Then
                        result = gatewayType1 - gatewayType2
                    ElseIf Not String.Equals(info1.HexID, info2.HexID, StringComparison.InvariantCultureIgnoreCase) Then
                        result = [String].Compare(info1.HexID, info2.HexID, True)
                    ElseIf info1.ZoneId <> info2.ZoneId Then
                        ' Zones compare as numbers, so "10" sorts after "9". A non-numeric ZoneId
                        ' makes the comparison throw. Zones that differ only as text, such as "3"
                        ' and "03", compare equal.
                        result = CInt(CDbl(info1.ZoneId) - CDbl(info2.ZoneId))
                    ElseIf info1.ChannelNumber <> info2.ChannelNumber Then
                        ' Returns -1 or +1 instead of subtracting, because unsigned subtraction
                        ' would overflow when the first number is smaller.
                        result = If(info1.ChannelNumber < info2.ChannelNumber, -1, +1)
                    Else
                        result = 0
                    End If
                End If
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Returns True only when some local channels use the first gateway and others use a specific
    ''' bridge. An empty list, or channels of only one kind, gives False.
    ''' </summary>
    Public Function ContainsFirstBridgeAmbiguity() As Boolean
        Dim hasFirstBridgeChannels As Boolean = Me.Any(Function(info) info.GetChannelMode() = NLightChannelMode.Local AndAlso info.GetGatewayType() = NLightChannelGatewayType.First)
        Dim hasSpecificBridgeChannels As Boolean = Me.Any(Function(info) info.GetChannelMode() = NLightChannelMode.Local AndAlso info.GetGatewayType() = NLightChannelGatewayType.SpecificBridge)
        Return hasFirstBridgeChannels AndAlso hasSpecificBridgeChannels
    End Function
End Class
End Namespace
