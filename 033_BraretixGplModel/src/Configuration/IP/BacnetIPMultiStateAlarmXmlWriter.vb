' Extends the alarm writer for BacnetIPMultiStateAlarm, turning the FaultStates and AlarmStates
' lists into numbered child elements. Every other property goes to BacnetIPAlarmXmlWriter.
Imports System.Xml
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Xml

Namespace Configuration.IP

    Public Class BacnetIPMultiStateAlarmXmlWriter

        Inherits BacnetIPAlarmXmlWriter

        Public Overloads Property ObjectToWrite() As BacnetIPMultiStateAlarm
            Get
                Return DirectCast(MyBase.ObjectToWrite, BacnetIPMultiStateAlarm)
            End Get
            Set(ByVal value As BacnetIPMultiStateAlarm)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        Public Overrides Function CanWrite(ByVal objectType As System.Type) As Boolean
            Return GetType(BacnetIPMultiStateAlarm).IsAssignableFrom(objectType)
        End Function

        Protected Overrides Sub WritePropertyToXmlNode(ByVal prop As ObjectProperty, ByVal node As XmlNode)
            Select Case True

                Case prop Is ObjectToWrite.FaultStates
                    ' A Nothing or empty list still produces an empty FaultValues element, so the
                    ' element appears in the output regardless of content.
                    If ObjectToWrite.FaultStates.Value Is Nothing OrElse ObjectToWrite.FaultStates.Value.Count = 0 Then
                        XmlTools.AppendElement(node, "FaultValues")
                    Else
                        ' Items are numbered from 1, so a list of two states writes
                        ' FaultValues\Item1 and FaultValues\Item2, holding the states at index 0
                        ' and 1.
                        For i As Integer = 0 To ObjectToWrite.FaultStates.Value.Count - 1
                            XmlTools.WriteElementValueFromPath(node, String.Format("FaultValues\Item{0}", i + 1), ObjectToWrite.FaultStates.Value(i))
                        Next
                    End If

                Case prop Is ObjectToWrite.AlarmStates
                    ' AlarmStates follows the same rules under AlarmValues: an empty element when
                    ' there is nothing, otherwise Item1 to ItemN in list order.
                    If ObjectToWrite.AlarmStates.Value Is Nothing OrElse ObjectToWrite.AlarmStates.Value.Count = 0 Then
                        XmlTools.AppendElement(node, "AlarmValues")
                    Else
                        For i As Integer = 0 To ObjectToWrite.AlarmStates.Value.Count - 1
                            XmlTools.WriteElementValueFromPath(node, String.Format("AlarmValues\Item{0}", i + 1), ObjectToWrite.AlarmStates.Value(i))
                        Next
                    End If

                Case Else
                    MyBase.WritePropertyToXmlNode(prop, node)

            End Select
        End Sub

    End Class

End Namespace
