' Represents one LonMark profile object parsed from XML. It holds the object's name, numeric id
' and index, plus the network variables and object-level configuration properties declared under
' it. The constructor reads the attributes and then calls LoadElements, which rebuilds both lists
' from the NVS/NV and CPS/CP child paths. Each nested network variable in turn loads its own
' CPS/CP list.
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Shared.Xml
Imports System.Xml

Namespace Platforms.ShortStack.LonMarkProfile
    Public Class ShortStackLonMarkProfileObject
        Public Property Name As String
        Public Property DisplayName As String
        Public Property ID As Integer
        Public ReadOnly Property NetworkVariables As List(Of ShortStackLonMarkProfileNetworkVariable) = New List(Of ShortStackLonMarkProfileNetworkVariable)
        Public ReadOnly Property ConfigurationProperties As List(Of ShortStackLonMarkProfileConfigurationProperty) = New List(Of ShortStackLonMarkProfileConfigurationProperty)
        Public Property Index As Integer


        Public Sub New(ByVal node As XmlElement)
            Me.Name = node.GetAttribute("name")
            Me.DisplayName = XmlTools.GetAttributeValue("displayName", node, Me.Name)
            ' id and index must be integer text; CInt throws when either is absent or non-numeric.
            Me.ID = CInt(node.GetAttribute("id"))
            Me.Index = CInt(node.GetAttribute("index"))
            Me.LoadElements(node)
        End Sub


        Public Sub LoadElements(ByVal lmoNode As XmlElement)
            'NetworkVariables
            Me.NetworkVariables.Clear()
            ' Each variable gets this object as its owner and keeps document order.
            For Each nv As XmlElement In lmoNode.SelectNodes("NVS/NV")
                Me.NetworkVariables.Add(New ShortStackLonMarkProfileNetworkVariable(Me, nv))
            Next
            'ConfigurationProperties
            Me.ConfigurationProperties.Clear()
            ' These are properties attached directly to the object. They are separate from the
            ' properties that each network variable collects under its own element.
            For Each cp As XmlElement In lmoNode.SelectNodes("CPS/CP")
                Me.ConfigurationProperties.Add(New ShortStackLonMarkProfileConfigurationProperty(Me, cp))
            Next
        End Sub

    End Class
End Namespace
