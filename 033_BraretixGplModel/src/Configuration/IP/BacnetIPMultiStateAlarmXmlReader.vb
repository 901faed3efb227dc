' Reads a BacnetIPMultiStateAlarm from XML by overriding the per-property hook of the alarm
' reader. FaultStates and AlarmStates are integer lists filled from the children of the
' FaultValues and AlarmValues elements. Those element names are fixed here instead of being
' resolved through XmlAttributeResolver, and BacnetIPAlarmXmlReader reads all other properties.
Imports System.Xml
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Shared.Properties

Namespace Configuration.IP

    Public Class BacnetIPMultiStateAlarmXmlReader

        Inherits BacnetIPAlarmXmlReader

        Public Overloads Property ObjectToRead() As BacnetIPMultiStateAlarm
            Get
                Return DirectCast(MyBase.ObjectToRead, BacnetIPMultiStateAlarm)
            End Get
            Set(ByVal value As BacnetIPMultiStateAlarm)
                MyBase.ObjectToRead = value
            End Set
        End Property

        Public Overrides Function CanRead(ByVal objectType As System.Type) As Boolean
            Return GetType(BacnetIPMultiStateAlarm).IsAssignableFrom(objectType)
        End Function

        Protected Overrides Sub ReadPropertyFromXmlNode(ByVal prop As ObjectProperty, ByVal parentNode As XmlNode)

            Select Case True

                ' Is compares references, so only the alarm's own FaultStates instance matches.
                Case prop Is ObjectToRead.FaultStates
                    ' A missing element leaves the list unchanged. A present but empty element
                    ' clears it.
                    Dim alarmValuesNode As XmlNode = parentNode.SelectSingleNode("FaultValues")
                    If alarmValuesNode IsNot Nothing Then
                        ' Clearing before adding makes the element replace the list instead of
                        ' appending to it, so earlier contents or defaults do not survive.
                        ObjectToRead.FaultStates.Value.Clear()
                        ' Every child is parsed with CInt whatever its name, in document order.
                        ' Non-numeric text throws.
                        For Each childNode As XmlNode In alarmValuesNode.ChildNodes
                            ' For a FaultValues element whose children hold 2 and 5, the list
                            ' becomes 2, 5.
                            ObjectToRead.FaultStates.Value.Add(CInt(childNode.InnerText))
                        Next
                    End If

                ' FaultStates is read from FaultValues and AlarmStates from AlarmValues, so each
                ' property's name differs from its element's name.
                Case prop Is ObjectToRead.AlarmStates
                    ' Same rules as FaultValues: the list is replaced only when the element
                    ' exists.
                    Dim alarmValuesNode As XmlNode = parentNode.SelectSingleNode("AlarmValues")
                    If alarmValuesNode IsNot Nothing Then
                        ObjectToRead.AlarmStates.Value.Clear()
                        For Each childNode As XmlNode In alarmValuesNode.ChildNodes
                            ObjectToRead.AlarmStates.Value.Add(CInt(childNode.InnerText))
                        Next
                    End If

                Case Else
                    MyBase.ReadPropertyFromXmlNode(prop, parentNode)

            End Select
        End Sub

    End Class

End Namespace
