' Writes PID resources to XML, with two changes to the base writer. ReverseAction is written as
' the text Reverse or Direct under Configuration instead of a plain Boolean, matching what the PID
' reader parses. After the base virtual properties, three references are added, each naming an
' analog value object by its index plus one and the PresentValue property: the manipulated
' variable from the output, the controlled variable from the input and the setpoint.
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Shared.Xml

Namespace Configuration.IP
    Public Class BacnetIPPidResourceXmlWriter
        Inherits BacnetIPObjectResourceXmlWriter

        Public Shadows Property ObjectToWrite As BacnetIPPidResource
            Get
                Return MyBase.ObjectToWrite
            End Get
            Set(value As BacnetIPPidResource)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(BacnetIPPidResource).IsAssignableFrom(objectType)
        End Function

        Protected Overrides Sub WritePropertyToXmlNode(prop As [Shared].Properties.ObjectProperty, node As Xml.XmlNode)
            If prop Is ObjectToWrite.ReverseAction Then
                XmlTools.WriteElementValueFromPath(node, "Configuration\" & XmlAttributeResolver.GetXmlPropertyName(prop), If(ObjectToWrite.ReverseAction.Value, "Reverse", "Direct"))
            Else
                MyBase.WritePropertyToXmlNode(prop, node)
            End If
        End Sub

        Protected Overrides Sub WriteVirtualPropertiesToXmlNode(node As Xml.XmlNode)
            MyBase.WriteVirtualPropertiesToXmlNode(node)

            ' Indexes are zero-based here and object numbers one-based, so an OutputResourceIndex
            ' of 0 becomes AnalogValue,1 and 4 becomes AnalogValue,5.
            XmlTools.WriteElementValueFromPath(node, "Configuration\ManipulatedVariableReference\ObjectIdentifier", $"AnalogValue,{ObjectToWrite.OutputResourceIndex + 1}")
            ' The property identifier is written as the enum member's name.
            XmlTools.WriteElementValueFromPath(node, "Configuration\ManipulatedVariableReference\PropertyIdentifier", PropertyIdentifier.PresentValue.ToString())

            XmlTools.WriteElementValueFromPath(node, "Configuration\ControlledVariableReference\ObjectIdentifier", $"AnalogValue,{ObjectToWrite.InputResourceIndex + 1}")
            XmlTools.WriteElementValueFromPath(node, "Configuration\ControlledVariableReference\PropertyIdentifier", PropertyIdentifier.PresentValue.ToString())

            XmlTools.WriteElementValueFromPath(node, "Configuration\SetpointReference\setpoint1\ObjectIdentifier", $"AnalogValue,{ObjectToWrite.SetpointResourceIndex + 1}")
            XmlTools.WriteElementValueFromPath(node, "Configuration\SetpointReference\setpoint1\PropertyIdentifier", PropertyIdentifier.PresentValue.ToString())
        End Sub
    End Class
End Namespace
