' Serializes a PID resource to BACnet JSON by extending the generic object-resource writer. The
' base writer emits each property; this class intercepts the reverse-action flag and afterwards
' adds three reference objects that the resource holds only as indices. ObjectToWrite must be set
' before writing, because both overrides read from it.
Imports Braretix.Gpl.Model.Configuration.IP.Resources
Imports Braretix.Gpl.Model.Configuration.IP2
Imports Newtonsoft.Json.Linq
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.Synchronization
<ObjectAttributeProviderAttribute(GetType(IP2PidResourceJsonAttributeProvider))>
Public Class IP2PidResourceBacnetJsonWriter
    Inherits Braretix.Gpl.Model.Configuration.IP2.Synchronization.IP2ObjectResourceBacnetJsonWriter


#Region "Constants"
    Private Const ReverseJsonValue As String = "Reverse"
    Private Const DirectJsonValue As String = "Direct"
#End Region

    Public Property ObjectToWrite As IP2BacnetPidResource
        Get
            Return DirectCast(MyBase.ObjectToWrite, IP2BacnetPidResource)
        End Get
        Set(value As IP2BacnetPidResource)
            MyBase.ObjectToWrite = value
        End Set
    End Property

    ''' <summary>
    ''' Accepts IP2BacnetPidResource and any type derived from it.
    ''' </summary>
    Public Overrides Function CanWrite(objectType As Type) As Boolean
        Return GetType(IP2BacnetPidResource).IsAssignableFrom(objectType)
    End Function

    Protected Overrides Sub WritePropertyToJObject(prop As ObjectProperty, node As JContainer)
        Select Case True
            ' Uses reference identity, so only the resource's own ReverseAction property object
            ' takes this branch; every other property falls through to the base writer.
            Case prop Is Me.ObjectToWrite.ReverseAction
                ' Writes the Boolean as text under the resolved JSON name: True becomes "Reverse"
                ' and False becomes "Direct".
                JsonTools.WriteElementValueFromPath(node, MyBase.AttributeResolver.GetJsonPropertyName(prop), If(ObjectToWrite.ReverseAction.Value, ReverseJsonValue, DirectJsonValue))
            Case Else
                MyBase.WritePropertyToJObject(prop, node)
        End Select
    End Sub

    Protected Overrides Sub WriteVirtualPropertiesToJObject(rootNode As JContainer)
        ' The base virtual properties are written first, and the three references below are then
        ' added to the same root node.
        MyBase.WriteVirtualPropertiesToJObject(rootNode)
        ' Each reference is an AnalogValue object whose instance number is the stored resource
        ' index plus one. For example, OutputResourceIndex 0 is written as object-instance 1.
        JsonTools.WriteElementValueFromPath(rootNode, "manipulated-variable-reference\object-identifier\object-instance", ObjectToWrite.OutputResourceIndex + 1)
        JsonTools.WriteElementValueFromPath(rootNode, "manipulated-variable-reference\object-identifier\object-type", "AnalogValue")
        JsonTools.WriteElementValueFromPath(rootNode, "manipulated-variable-reference\property-identifier", PropertyIdentifier.PresentValue.ToString)


        ' The controlled variable is built the same way from InputResourceIndex and points at that
        ' object's PresentValue.
        JsonTools.WriteElementValueFromPath(rootNode, "controlled-variable-reference\object-identifier\object-instance", ObjectToWrite.InputResourceIndex + 1)
        JsonTools.WriteElementValueFromPath(rootNode, "controlled-variable-reference\object-identifier\object-type", "AnalogValue")
        JsonTools.WriteElementValueFromPath(rootNode, "controlled-variable-reference\property-identifier", PropertyIdentifier.PresentValue.ToString)

        ' The setpoint reference follows the same pattern using SetpointResourceIndex.
        JsonTools.WriteElementValueFromPath(rootNode, "setpoint-reference\object-identifier\object-instance", ObjectToWrite.SetpointResourceIndex + 1)
        JsonTools.WriteElementValueFromPath(rootNode, "setpoint-reference\object-identifier\object-type", "AnalogValue")
        JsonTools.WriteElementValueFromPath(rootNode, "setpoint-reference\property-identifier", PropertyIdentifier.PresentValue.ToString)
    End Sub

End Class
End Namespace
