' Serializes hardware output and input resources into JSON nodes. The output writer is registered
' for the "HardwareIO" context. It sends the Default and DuoUseTriac properties through custom
' formatting and passes every other property to the base writer. It replaces the key with the
' hardware id, writes no object identifier, and adds a module number and state texts after the
' base virtual properties. The input writer turns down every property and writes no description,
' so only what its base writes outside those two hooks remains.
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Shared.Properties
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Shared.Json
Imports Newtonsoft.Json.Linq
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration

Namespace Configuration.IP2.Synchronization


    <ObjectAttributeProvider(GetType(IP2HardwareOutputResourceJsonAttributeProvider), "HardwareIO")>
    Public Class IP2HardwareOutputResourceHardwareIOJsonWriter
        Inherits IP2ObjectResourceBacnetJsonWriter

#Region "Properties"
        ''' <summary>
        ''' Typed view over the base ObjectToWrite. DirectCast raises InvalidCastException if the
        ''' base holds an object that is not an output resource.
        ''' </summary>
        Public Overloads Property ObjectToWrite As IP2BacnetHardwareOutputResource
            Get
                Return DirectCast(MyBase.ObjectToWrite, IP2BacnetHardwareOutputResource)
            End Get
            Set(value As IP2BacnetHardwareOutputResource)
                MyBase.ObjectToWrite = value
            End Set
        End Property
#End Region

#Region "Methods"
        ''' <summary>
        ''' Accepts the output resource type and any subclass of it.
        ''' </summary>
        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(IP2BacnetHardwareOutputResource).IsAssignableFrom(objectType)
        End Function
        Protected Overrides Sub WritePropertyToJObject(prop As ObjectProperty, node As JContainer)
            ' The Is comparisons match the exact property instance of the current object, not a
            ' property with an equal value.
            Select Case True
                Case prop Is ObjectToWrite.Default
                    WriteDefaultToJObject(node)
                Case prop Is ObjectToWrite.DuoUseTriac
                    WriteDuoUseTriacToJObject(node)
                Case Else
                    MyBase.WritePropertyToJObject(prop, node)
            End Select
        End Sub
        ''' <summary>
        ''' The base virtual properties are written first, then the module number and the state
        ''' texts.
        ''' </summary>
        Protected Overrides Sub WriteVirtualPropertiesToJObject(rootNode As JContainer)
            MyBase.WriteVirtualPropertiesToJObject(rootNode)

            WriteModuleNumberToJObject(rootNode)
            WriteStateTexts(rootNode)
        End Sub

#Region "JToken"

        Private Sub WriteDefaultToJObject(node As JContainer)
            Dim jsonPropertyName = AttributeResolver.GetJSonPropertyName(ObjectToWrite.Default)
            Dim value As Object
            ' A BinaryOutput writes its numeric default as a boolean: 0.0 gives false, and any
            ' nonzero value such as 1.0 gives true. Other object types write the number unchanged.
            Select Case ObjectToWrite.ObjectType
                Case ObjectType.BinaryOutput
                    value = (ObjectToWrite.Default.Value <> 0F)
                Case Else
                    value = ObjectToWrite.Default.Value
            End Select

            JsonTools.WriteElementValueFromPath(node, jsonPropertyName, value)
        End Sub

        Private Sub WriteDuoUseTriacToJObject(node As JContainer)
            Dim jsonPropertyName = AttributeResolver.GetJSonPropertyName(ObjectToWrite.DuoUseTriac)
            Dim value As String
            Select Case True
                ' A missing output definition falls back to NotSelectable through If, which gives
                ' "Default". The triac flag is read only when duo mode is selectable: true gives
                ' "Duo24Vac" and false gives "Duo12Vdc".
                Case If(ObjectToWrite.GetOutputDefinition?.DigitalOutputDuoMode, BacnetIPDigitalOutputDuoMode.NotSelectable) = BacnetIPDigitalOutputDuoMode.NotSelectable
                    value = "Default"
                Case ObjectToWrite.DuoUseTriac.Value
                    value = "Duo24Vac"
                Case Else
                    value = "Duo12Vdc"
            End Select

            JsonTools.WriteElementValueFromPath(node, jsonPropertyName, value)
        End Sub

        ''' <summary>
        ''' Uses the hardware id as "key" in place of whatever the base writer would write.
        ''' </summary>
        Protected Overrides Sub WriteKeyToJObject(rootNode As JContainer)
            JsonTools.WriteElementValueFromPath(rootNode, "key", ObjectToWrite.GetHardwareId)
        End Sub

        ''' <summary>
        ''' Left empty on purpose in effect, so the output JSON carries no object identifier.
        ''' </summary>
        Protected Overrides Sub WriteObjectIdentifierToJObject(rootNode As JContainer)
        End Sub

        Private Sub WriteModuleNumberToJObject(rootNode As JContainer)
            ' The module number is written as a string, not as a JSON number.
            JsonTools.WriteElementValueFromPath(rootNode, "module", ObjectToWrite.GetModuleNumber.ToString)
        End Sub

        Private Sub WriteStateTexts(rootNode As JContainer)
            ' "state-text" is written only for a configured output with a 0–10 V analog or digital
            ' signal. In every other case the property is left out entirely.
            If ObjectToWrite.IsConfigured AndAlso {BacnetIPOutputSignalType.Analog0To10Volts, BacnetIPOutputSignalType.Digital}.Contains(ObjectToWrite.SignalType.Value) Then
                Dim array = GetStateTextArray()
                DirectCast(JsonTools.CreatePropertyFromPath(rootNode, "state-text"), JProperty).Value = array
            End If
        End Sub

        Private Function GetStateTextArray() As JArray
            Dim array As New JArray()
            Dim dict As New Generic.Dictionary(Of Object, String)
            ' Repeats the signal types tested by the caller, so any other type would leave the
            ' dictionary empty and return an empty array.
            Select Case ObjectToWrite.SignalType.Value
                Case BacnetIPOutputSignalType.Analog0To10Volts, BacnetIPOutputSignalType.Digital
                    Dim states = EnumStatesHelper.GetStatesFromFormat(ObjectToWrite.ResourceFormat, ObjectToWrite.Project, {"Inactive", "Active"})
                    ' Takes at most two states. Index 0 is keyed false and index 1 is keyed true;
                    ' if the helper returns a single state, only the false entry is written.
                    For i As Integer = 0 To 1
                        If i >= states.Count Then Exit For
                        dict.Add((i <> 0), states(i))
                    Next
            End Select

            Dim token As JObject
            ' Each entry becomes {"string": text, "value": bool}. For example, the states
            ' ["Off","On"] give [{"string":"Off","value":false},{"string":"On","value":true}].
            For Each item In dict
                token = New JObject
                token.Add(New JProperty("string", item.Value))
                token.Add(New JProperty("value", item.Key))

                array.Add(token)
            Next

            Return array
        End Function

#End Region

#End Region

    End Class


    ''' <summary>
    ''' Input counterpart, registered without a context name.
    ''' </summary>
    <ObjectAttributeProvider(GetType(IP2HardwareInputResourceJsonAttributeProvider))>
    Public Class IP2HardwareInputResourceHardwareIOModuleJsonWriter
        Inherits IPResourceJsonWriter

#Region "Properties"
        Public Overloads Property ObjectToWrite As IP2BacnetHardwareInputResource
            Get
                Return DirectCast(MyBase.ObjectToWrite, IP2BacnetHardwareInputResource)
            End Get
            Set(value As IP2BacnetHardwareInputResource)
                MyBase.ObjectToWrite = value
            End Set
        End Property
#End Region

#Region "Methods"
        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(IP2BacnetHardwareInputResource).IsAssignableFrom(objectType)
        End Function
        ''' <summary>
        ''' Returning False for every property keeps the base property loop from writing anything.
        ''' </summary>
        Protected Overrides Function ShouldWriteProperty(prop As ObjectProperty) As Boolean
            Return False
        End Function
        ''' <summary>
        ''' Empty override, so no description is written for input resources.
        ''' </summary>
        Protected Overrides Sub WriteDescriptionToJObject(node As JContainer)
        End Sub

#End Region

    End Class

End Namespace
