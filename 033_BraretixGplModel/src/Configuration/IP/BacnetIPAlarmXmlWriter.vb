' Writes BacnetIPAlarm properties to XML, taking names, visibility and paths from
' BacnetIPAlarmXmlAttributeProvider. Three properties get custom output and the rest go to
' ComponentXmlWriter. Values shift from the model's 0-based indexes to the 1-based numbers that
' BacnetIPAlarmXmlReader reads back.
Imports System.Xml
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Xml

Namespace Configuration.IP

    <ObjectAttributeProvider(GetType(BacnetIPAlarmXmlAttributeProvider))>
    Public Class BacnetIPAlarmXmlWriter

        Inherits ComponentXmlWriter

        Public Overloads Property ObjectToWrite() As BacnetIPAlarm
            Get
                Return DirectCast(MyBase.ObjectToWrite, BacnetIPAlarm)
            End Get
            Set(ByVal value As BacnetIPAlarm)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        Public Overrides Function CanWrite(ByVal objectType As System.Type) As Boolean
            Return GetType(BacnetIPAlarm).IsAssignableFrom(objectType)
        End Function

        Protected Overrides Sub WritePropertyToXmlNode(ByVal prop As ObjectProperty, ByVal node As XmlNode)
            Select Case True

                Case prop Is ObjectToWrite.EventEnable
                    ' When the EventEnable value is Nothing, no element is written for it.
                    If ObjectToWrite.EventEnable.Value IsNot Nothing Then
                        XmlTools.WriteElementValueFromPath(node, XmlAttributeResolver.GetXmlPropertyName(prop), ObjectToWrite.EventEnable.Value.GetValuesAsBitString)
                    End If

                Case prop Is ObjectToWrite.NotificationClass
                    ' A model value of 2 is written as 3.
                    XmlTools.WriteElementValueFromPath(node, XmlAttributeResolver.GetXmlPropertyName(prop), CInt(ObjectToWrite.NotificationClass.Value + 1))

                Case prop Is ObjectToWrite.AlarmInhibitBinaryValue
                    ' The inhibit binary value is written as a local-device object reference to
                    ' the present value of a binary value object, nested under an
                    ' EventAlgorithmInhibitRef element.
                    Dim objectRef As New BacnetIPObjectReference()
                    objectRef.UseLocalDevice.Value = True
                    objectRef.ObjectType.Value = Global.Braretix.Network.Data.Bacnet.ObjectType.BinaryValue

                    ' -1, meaning no binary value, becomes instance 4194303, which the reader maps
                    ' back to -1; any other index is written 1-based, so index 4 becomes instance
                    ' 5.
                    objectRef.ObjectInstance.Value = If(prop.Value = -1, 4194303, prop.Value + 1)

                    objectRef.PropertyIdentifier.Value = PropertyIdentifier.PresentValue

                    Dim eventAlgorithmInhibitRefNode As XmlNode = XmlTools.CreateXmlElementFromPath(node, "EventAlgorithmInhibitRef")
                    ObjectXmlHelper.WriteToXmlNode(objectRef, eventAlgorithmInhibitRefNode, False, WriterResolver)

                    MyBase.WritePropertyToXmlNode(prop, node)

                Case Else
                    MyBase.WritePropertyToXmlNode(prop, node)

            End Select
        End Sub

    End Class

End Namespace
