' Holds one channel's fields as read from XML and turns them into display text.
' NLightResourceHelper decodes the numeric ChannelType device value into both a mode and a type,
' and decodes DeviceType into a gateway type. The string methods build on those decoded values,
' and ToString picks a layout by mode. Nothing is computed at read time, so every getter reflects
' the current property values.
Imports Braretix.Gpl.Model.Configuration.IP.NLight
Imports Braretix.Shared.Tools
Imports System
Imports System.Xml


Namespace Network.Data.NLight
Public Class NLightChannelInfo

    Public Property ChannelType As Integer
    Public Property HexID As String
    Public Property DeviceType As String
    Public Property ZoneId As String
    Public Property ChannelNumber As UInteger
    Public Property Label() As String
    Public Property ResourceNumber As Integer
    Public Property UniqueId As String

    ''' <summary>
    ''' An absent element leaves its property unchanged, so reading into a reused object keeps its
    ''' older values. Some element names differ in case from their properties, such as UniqueID and
    ''' ZoneID.
    ''' </summary>
    Public Sub ReadFromXmlNode(ByVal node As XmlNode)
        ' Fields are set in the order below. A non-numeric ChannelNumber stops the read there
        ' and the exception goes to the caller; fields set before it keep their values.
        Dim resourceNode As XmlNode = node.SelectSingleNode("ResourceNumber")
        Dim hexIdNode As XmlNode = node.SelectSingleNode("HexID")
        Dim deviceTypeNode As XmlNode = node.SelectSingleNode("DeviceType")
        Dim labelNode As XmlNode = node.SelectSingleNode("Label")
        Dim channelNumberNode As XmlNode = node.SelectSingleNode("ChannelNumber")
        Dim channelTypeNode As XmlNode = node.SelectSingleNode("ChannelType")
        Dim uniqueIdNode As XmlNode = node.SelectSingleNode("UniqueID")
        Dim zoneIdNode As XmlNode = node.SelectSingleNode("ZoneID")

        If resourceNode IsNot Nothing Then
            ' CInt parses the text as a number and rounds it, so "2.5" becomes 2 and "3.5" becomes
            ' 4.
            Me.ResourceNumber = CInt(resourceNode.InnerText)
        End If

        If hexIdNode IsNot Nothing Then
            Me.HexID = hexIdNode.InnerText
        End If

        If deviceTypeNode IsNot Nothing Then
            Me.DeviceType = deviceTypeNode.InnerText
        End If

        If labelNode IsNot Nothing Then
            Me.Label = labelNode.InnerText
        End If

        If channelNumberNode IsNot Nothing Then
            ' CUInt also throws on negative text, because the value cannot be unsigned.
            Me.ChannelNumber = CUInt(channelNumberNode.InnerText)
        End If

        If channelTypeNode IsNot Nothing Then
            Me.ChannelType = CInt(channelTypeNode.InnerText)
        End If

        If uniqueIdNode IsNot Nothing Then
            Me.UniqueId = uniqueIdNode.InnerText
        End If

        If zoneIdNode IsNot Nothing Then
            Me.ZoneId = zoneIdNode.InnerText
        End If
    End Sub

#Region "Type/Mode/Gateway"
    Public Function GetChannelMode() As NLightChannelMode
        Return Braretix.Gpl.Model.Configuration.IP.NLight.NLightResourceHelper.GetChannelModeFromChannelTypeDeviceValue(Me.ChannelType)
    End Function

    Public Function GetChannelModeAsString() As String
        Return EnumTools.GetEnumMemberDescription(GetType(NLightChannelMode), GetChannelMode())
    End Function

    Public Function GetChannelType() As NLightChannelType
        Return Braretix.Gpl.Model.Configuration.IP.NLight.NLightResourceHelper.GetChannelTypeFromChannelTypeDeviceValue(Me.ChannelType)
    End Function

    Public Function GetChannelTypeAsString() As String
        Return EnumTools.GetEnumMemberDescription(GetType(NLightChannelType), GetChannelType())
    End Function

    ''' <summary>
    ''' Gives short labels for compact lists. Every type other than the three listed gives "N/A",
    ''' including any value the helper does not recognise.
    ''' </summary>
    Public Function GetChannelTypeAsShortString() As String
        Dim result As String
        Select Case GetChannelType()
            Case NLightChannelType.Occupancy
                result = "Occ"
            Case NLightChannelType.Switch
                result = "Switch"
            Case NLightChannelType.Photocell
                result = "Photo"
            Case Else
                result = "N/A"
        End Select
        Return result
    End Function

    Public Function GetGatewayType() As NLightChannelGatewayType
        Return Braretix.Gpl.Model.Configuration.IP.NLight.NLightResourceHelper.GetGatewayTypeFromDeviceTypeString(Me.DeviceType)
    End Function

    ''' <summary>
    ''' Select Case True tests the cases in order and takes the first true one. Matching ignores
    ''' case, so "ecy" counts as ECY. A Nothing or unrecognised DeviceType gives an empty string.
    ''' This mapping is done here directly and does not go through GetGatewayType.
    ''' </summary>
    Public Function GetDeviceTypeAsString() As String
        Dim result As String
        Select Case True
            Case String.Equals(Me.DeviceType, "ECY", StringComparison.InvariantCultureIgnoreCase)
                result = EnumTools.GetEnumMemberDescription(GetType(NLightChannelGatewayType), NLightChannelGatewayType.Local)
            Case String.Equals(Me.DeviceType, "FIRST", StringComparison.InvariantCultureIgnoreCase)
                result = EnumTools.GetEnumMemberDescription(GetType(NLightChannelGatewayType), NLightChannelGatewayType.First)
            Case String.Equals(Me.DeviceType, "BRIDGE", StringComparison.InvariantCultureIgnoreCase)
                result = "Bridge"
            Case Else
                result = String.Empty
        End Select
        Return result
    End Function

    ''' <summary>
    ''' For a bridge, the HexID itself stands in for the gateway name, and it is Nothing if no HexID
    ''' element was read.
    ''' </summary>
    Public Function GetDeviceTypeAsShortString() As String
        Dim result As String
        Select Case True
            Case String.Equals(Me.DeviceType, "ECY", StringComparison.InvariantCultureIgnoreCase)
                result = NLightChannelGatewayType.Local.ToString()
            Case String.Equals(Me.DeviceType, "FIRST", StringComparison.InvariantCultureIgnoreCase)
                result = NLightChannelGatewayType.First.ToString()
            Case String.Equals(Me.DeviceType, "BRIDGE", StringComparison.InvariantCultureIgnoreCase)
                result = Me.HexID
            Case Else
                result = String.Empty
        End Select
        Return result
    End Function

    ''' <summary>
    ''' Global channels are identified by label alone, while others are located by gateway, zone and
    ''' channel. For example, a local channel with DeviceType "ECY", ZoneId "3" and ChannelNumber 2
    ''' gives "&lt;type description&gt; Local Z3 Ch2".
    ''' </summary>
    Public Overrides Function ToString() As String
        If GetChannelMode() = NLightChannelMode.Global Then
            Return String.Format("{0} {1}", GetChannelTypeAsString(), Me.Label)
        Else
            Return String.Format("{0} {1} Z{2} Ch{3}", GetChannelTypeAsString(), GetDeviceTypeAsShortString(), Me.ZoneId, Me.ChannelNumber)
        End If
    End Function

#End Region
End Class
End Namespace
