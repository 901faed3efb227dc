' Writes a hardware input resource into HardwareIO JSON for synchronization, producing the shape
' the matching reader parses. ShouldWriteProperty filters properties by configuration state,
' object type and signal interpretation. WritePropertyToJObject converts Default and
' ThermistorType into the JSON forms the reader expects. Beyond the properties, the resource is
' keyed by its hardware ID rather than by a BACnet object identifier. A module number is added,
' and for configured Digital or MultiLevel inputs a "state-text" array of value/string pairs is
' built from the resource format.
Imports Newtonsoft.Json.Linq
Imports CFGIP = Braretix.Gpl.Model.Configuration.IP
Imports JSonS = Braretix.Shared.Json
Imports Braretix.Shared
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Network.Data.Bacnet

Namespace Configuration.IP2.Synchronization

    ''' <summary>
    ''' Represent a JSON writer for <seealso cref="IP2BacnetHardwareInputResource"/> to be used in Synchronization
    ''' </summary>
    <ObjectAttributeProvider(GetType(IP2HardwareInputResourceJsonAttributeProvider), "HardwareIO")>
    Public Class IP2HardwareInputResourceHardwareIOJsonWriter : Inherits IP2ObjectResourceBacnetJsonWriter

        ''' <inheritdoc cref="JsonObjectWriterBase.ObjectToWrite" />
        Public Overloads Property ObjectToWrite As IP2BacnetHardwareInputResource
            Get
                Return CType(MyBase.ObjectToWrite, IP2BacnetHardwareInputResource)
            End Get
            Set(value As IP2BacnetHardwareInputResource)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        ''' <inheritdoc cref="JsonObjectWriterBase.CanWrite" />
        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(IP2BacnetHardwareInputResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' Indicate if <paramref name="prop"/> should be written to the JSON
        ''' </summary>
        Protected Overrides Function ShouldWriteProperty(prop As ObjectProperty) As Boolean

            If Not MyBase.ShouldWriteProperty(prop) Then
                Return False
            End If

            Select Case True
                ' An unconfigured resource emits only its name and signal interpretation, the same
                ' pair the reader accepts in that state.
                Case Not ObjectToWrite.IsConfigured : Return prop Is ObjectToWrite.ObjectName OrElse prop Is ObjectToWrite.SignalInterpretation
                Case prop Is ObjectToWrite.ObjectUnit : Return ObjectToWrite.ObjectType = Network.Data.Bacnet.ObjectType.analogInput
                Case prop Is ObjectToWrite.ThermistorType : Return ObjectToWrite.SignalInterpretation.Value = CFGIP.BacnetIPInputSignalInterpretation.Thermistor
                Case Else : Return True
            End Select

        End Function

        ''' <inheritdoc cref="JsonOutputObjectWriter.WritePropertyToJObject" />
        Protected Overrides Sub WritePropertyToJObject(prop As ObjectProperty, node As JContainer)

            Select Case True

                Case prop Is ObjectToWrite.Default
                    WriteDefaultToJObject(node)

                Case prop Is ObjectToWrite.ThermistorType
                    WriteThermistorTypeToJObject(node)

                Case Else
                    MyBase.WritePropertyToJObject(prop, node)

            End Select

        End Sub

        ''' <inheritdoc />
        Protected Overrides Sub WriteVirtualPropertiesToJObject(rootNode As JContainer)
            ' The base virtual properties are written first, then the module number, then the
            ' state texts.
            MyBase.WriteVirtualPropertiesToJObject(rootNode)
            WriteModuleNumberToJObject(rootNode)
            WriteStateTexts(rootNode)
        End Sub

        ''' <summary>
        ''' Write the default property to the JSON
        ''' </summary>
        Private Sub WriteDefaultToJObject(node As JContainer)

            Dim jsonPath = AttributeResolver.GetJsonPropertyName(ObjectToWrite.Default)
            Dim defaultValue As Object
            ' The Single default is reshaped for each type. A binary input writes a Boolean, so 1
            ' becomes true and 0 becomes false. A multi-state input writes an integer through
            ' CInt, which rounds half to even, so 2.5 becomes 2. Other types write the Single
            ' unchanged.
            Select Case ObjectToWrite.ObjectType
                Case Network.Data.Bacnet.ObjectType.binaryInput
                    defaultValue = ObjectToWrite.Default.Value <> 0.0F
                Case Network.Data.Bacnet.ObjectType.multiStateInput
                    defaultValue = CInt(ObjectToWrite.Default.Value)
                Case Else
                    defaultValue = ObjectToWrite.Default.Value
            End Select

            JsonS.JsonTools.WriteElementValueFromPath(node, jsonPath, defaultValue)

        End Sub

        ''' <summary>
        ''' Write the thermistor type to the JSON
        ''' </summary>
        Private Sub WriteThermistorTypeToJObject(node As JContainer)

            ' The ?. yields Nothing when the ID has no thermistor, and that case is written as an
            ' empty string instead of a JSON null.
            Dim thermistor = ThermistorManager.GeThermistor(ObjectToWrite.ThermistorType.Value)?.Name

            Dim jsonPath = AttributeResolver.GetJsonPropertyName(ObjectToWrite.ThermistorType)
            JsonS.JsonTools.WriteElementValueFromPath(node, jsonPath, If(String.IsNullOrEmpty(thermistor), String.Empty, thermistor))

        End Sub

        ''' <inheritdoc cref="JsonOutputObjectWriter.WriteKeyToJObject" />
        Protected Overrides Sub WriteKeyToJObject(rootNode As JContainer)
            ' The key is the hardware ID, since the object identifier is deliberately left out
            ' below.
            JsonS.JsonTools.WriteElementValueFromPath(rootNode, "key", ObjectToWrite.GetHardwareId)
        End Sub

        ''' <inheritdoc cref="JsonOutputObjectWriter.WriteObjectIdentifierToJObject" />
        Protected Overrides Sub WriteObjectIdentifierToJObject(rootNode As JContainer)
            ' Cannot write Object identifier on Synchronization
        End Sub

        ''' <summary>
        ''' Write the module number to the JSON
        ''' </summary>
        Private Sub WriteModuleNumberToJObject(rootNode As JContainer)
            JsonS.JsonTools.WriteElementValueFromPath(rootNode, "module", ObjectToWrite.GetModuleNumber.ToString())
        End Sub

        ''' <summary>
        ''' Reverse of <see cref="IP2HardwareInputResourceHardwareIOJsonReader.ReadStateTexts"/>
        ''' </summary>
        Private Sub WriteStateTexts(rootNode As JContainer)

            ' State texts are emitted only for configured inputs interpreted as Digital or
            ' MultiLevel. Other inputs get no "state-text" property at all.
            If ObjectToWrite.IsConfigured AndAlso
               {CFGIP.BacnetIPInputSignalInterpretation.Digital,
                CFGIP.BacnetIPInputSignalInterpretation.MultiLevel}.Contains(ObjectToWrite.SignalInterpretation.Value) Then

                Dim AllStateTextsArray = GetStateTextArray()

                Dim prop = JsonS.JsonTools.CreatePropertyFromPath(rootNode, "state-text")
                ' The created property's value is replaced by the whole array, so an existing
                ' "state-text" value is overwritten rather than merged.
                CType(prop, JProperty).Value = AllStateTextsArray

            End If

        End Sub

        ''' <summary>
        ''' Helper that retrieve an <see cref="JArray"/> of State texts
        ''' </summary>
        ''' <returns><see cref="JArray"/> of State texts, empty if none (should not happen)</returns>
        Private Function GetStateTextArray() As JArray

            Dim returnedJArray As New JArray
            ' Object keys let one dictionary hold Boolean keys for Digital inputs and Integer keys
            ' for MultiLevel inputs.
            Dim stateTextDictionary As New Dictionary(Of Object, String)

            Select Case ObjectToWrite.SignalInterpretation.Value

                Case CFGIP.BacnetIPInputSignalInterpretation.Digital
                    Dim states = EnumStatesHelper.GetStatesFromFormat(ObjectToWrite.ResourceFormat, ObjectToWrite.Project, {"Inactive", "Active"})
                    ' At most two states are used: index 0 becomes key False and index 1 becomes
                    ' key True. A single state yields only False, and none yields an empty array.
                    For stateIdx = 0 To Math.Min(states.Count - 1, 1)
                        stateTextDictionary.Add(stateIdx <> 0, states(stateIdx))
                    Next

                Case CFGIP.BacnetIPInputSignalInterpretation.MultiLevel
                    ' Multi-level values are 1-based, so three states become values 1, 2 and 3.
                    Dim max = 1
                    For Each state In EnumStatesHelper.GetStatesFromFormat(ObjectToWrite.ResourceFormat, ObjectToWrite.Project)
                        stateTextDictionary.Add(max, state)
                        max += 1
                    Next

            End Select

            ' Each entry becomes {"string": text, "value": key}, the pair the reader requires.
            ' Boolean keys serialize as JSON true or false.
            For Each value In stateTextDictionary
                Dim binaryObject As New JObject
                binaryObject.Add(New JProperty("string", value.Value))
                binaryObject.Add(New JProperty("value", value.Key))

                returnedJArray.Add(binaryObject)
            Next

            Return returnedJArray

        End Function

    End Class

End Namespace
