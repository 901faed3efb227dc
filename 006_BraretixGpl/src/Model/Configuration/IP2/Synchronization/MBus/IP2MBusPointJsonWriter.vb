' Writes an M-Bus point to JSON and mirrors IP2MBusPointJsonReader. Vif and Vife are left out of
' the normal property pass and written together afterwards as the virtual "vib" string. The
' function field is written with the same text names the reader accepts. Key names and hidden
' properties come from IP2MBusPointJsonAttributeProvider, and all other properties use the base
' component writer.
Imports Braretix.Gpl.Model.Configuration.IP.MBus
Imports Braretix.Gpl.Model.Configuration.IP2.MBus
Imports Braretix.Gpl.Model.Configuration.IP.JSon.Synchronization
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Json
Imports Newtonsoft.Json.Linq

Namespace Model.Configuration.IP2.Synchronization.MBus

    <ObjectAttributeProvider(GetType(IP2MBusPointJsonAttributeProvider))>
    Public Class IP2MBusPointJsonWriter
        Inherits ComponentJsonWriter

        Public Overloads Property ObjectToWrite As IP2MBusPoint
            Get
                Return MyBase.ObjectToWrite
            End Get
            Set(value As IP2MBusPoint)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        Public Overrides Function CanWrite(objectType As System.Type) As Boolean
            Return GetType(IP2MBusPoint).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' The base veto is checked first. Vif and Vife are then always excluded, because
        ''' WriteVibToJObject emits them together under one key.
        ''' </summary>
        Protected Overrides Function ShouldWriteProperty([property] As ObjectProperty) As Boolean
            If MyBase.ShouldWriteProperty([property]) Then
                Select Case True
                    Case [property] Is ObjectToWrite.Vif
                        Return False
                    Case [property] Is ObjectToWrite.Vife
                        Return False
                    Case Else
                        Return True
                End Select
            End If
            Return False
        End Function

        Protected Overrides Sub WritePropertyToJObject([property] As ObjectProperty, node As Newtonsoft.Json.Linq.JContainer)
            Select Case True

                Case [property] Is ObjectToWrite.FunctionField
                    WriteFunctionFieldToJObject(node)

                Case Else
                    MyBase.WritePropertyToJObject([property], node)
            End Select
        End Sub

        ''' <summary>
        ''' The base virtual properties are written first, then "vib" is added to the same root
        ''' node.
        ''' </summary>
        Protected Overrides Sub WriteVirtualPropertiesToJObject(rootNode As JContainer)
            MyBase.WriteVirtualPropertiesToJObject(rootNode)
            WriteVibToJObject(rootNode)
        End Sub

        ''' <summary>
        ''' A function field value outside the four mapped members writes an empty string, the
        ''' initial value of stringValue.
        ''' </summary>
        Private Sub WriteFunctionFieldToJObject(node As JContainer)
            Dim stringValue = String.Empty
            Dim propertyName = AttributeResolver.GetJsonPropertyName(ObjectToWrite.FunctionField)

            Select Case ObjectToWrite.FunctionField.Value()

                Case Configuration.IP.MBus.MBusPointFunctionField.InstantValue

                    stringValue = "InstantaneousValue"

                Case Configuration.IP.MBus.MBusPointFunctionField.Maximum

                    stringValue = "MaximumValue"

                Case Configuration.IP.MBus.MBusPointFunctionField.Minimum

                    stringValue = "MinimumValue"

                Case Configuration.IP.MBus.MBusPointFunctionField.Error

                    stringValue = "ErrorValue"

            End Select

            JsonTools.WriteElementValueFromPath(node, propertyName, stringValue)
        End Sub

        Private Sub WriteVibToJObject(node As JContainer)
            ' Vif becomes two uppercase hex digits. For example, 0x13 gives "13" and 0x05 gives
            ' "05".
            Dim vibValue = String.Format("{0:X2}", ObjectToWrite.Vif.Value)
            Dim propertyName = "vib"

            If ObjectToWrite.IsVifeAvailable AndAlso
                    Not String.IsNullOrEmpty(ObjectToWrite.Vife.Value) Then
                ' Vife is stored as pairs of hex digits, so it is stepped two characters at a
                ' time. X2 has no effect on a string argument, so each pair is copied as it is
                ' after a space. With Vif 0x13 and Vife "FD3A" this builds "13 FD 3A".
                For index = 0 To ObjectToWrite.Vife.Value.Length - 1 Step 2
                    vibValue &= String.Format(" {0:X2}", ObjectToWrite.Vife.Value.Substring(index, 2))
                Next
            End If

            ' The lowercased result, "13 fd 3a" in the example, is what the reader splits back
            ' into Vif 0x13 and Vife "FD3A".
            JsonTools.WriteElementValueFromPath(node, propertyName, vibValue.ToLower)
        End Sub
    End Class
End Namespace
