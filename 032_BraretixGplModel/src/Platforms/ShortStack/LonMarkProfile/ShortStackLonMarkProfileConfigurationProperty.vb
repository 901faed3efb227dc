' Describes one configuration property read from a LonMark profile XML element: its name, display
' name, type format, default value, and whether it has input or output ports. Owner is typed as
' Object because both the profile object and the network variable classes create these and pass
' themselves in.
Imports System.Globalization
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Network.Data.Lon
Imports Braretix.Shared.Xml

Namespace Platforms.ShortStack.LonMarkProfile
    Public Class ShortStackLonMarkProfileConfigurationProperty
        Public Property Name As String
        Public Property DisplayName As String
        Public Property Owner As Object
        Public Property Format As TypeFormatInfo
        Public Property DefaultValue As Double
        ''' <summary>
        ''' Temporary property to get the Collection of format (on the CPFormatInfo node only.)
        ''' </summary>
        Friend Property ConfigurationPropertyInfo As ConfigurationPropertyInfo
        Public Property OutputPorts As Boolean
        Public Property InputPorts As Boolean


        Public Sub New(ByVal owner As Object, ByVal node As System.Xml.XmlElement)
            Me.Owner = owner
            Me.Name = node.GetAttribute("name")
            Me.DisplayName = XmlTools.GetAttributeValue("displayName", node, Me.Name)
            Me.Format = New TypeFormatInfo(node.GetAttribute("format"))
            Me.DefaultValue = Convert.ToDouble(XmlTools.GetAttributeValue("defaultValue", node, "0"), CultureInfo.InvariantCulture)
            ' Seeds the format's root type node with the parsed default.
            Me.Format.TypeRootNode.FastSetValue(Me.DefaultValue)
            ' Only the exact, case-sensitive text "true" sets the flag; "True" or "1" leave it
            ' False. The Input flag on network variables ignores case instead.
            Me.OutputPorts = XmlTools.GetAttributeValue("outputPorts", node, "false") = "true"
            Me.InputPorts = XmlTools.GetAttributeValue("inputPorts", node, "false") = "true"
        End Sub

    End Class
End Namespace
