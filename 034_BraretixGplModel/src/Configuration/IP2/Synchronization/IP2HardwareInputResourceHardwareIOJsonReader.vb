' Reads a hardware input resource back from its HardwareIO synchronization JSON, mirroring the
' matching writer. ReadPropertiesFromJObject reads the signal interpretation first and then hands
' off to the base pass, which routes each property through ReadPropertyFromJObject. Default and
' ThermistorType need custom conversion and get their own readers. ShouldReadProperty gates
' properties on configuration state, object type and the interpretation just read. The
' m_SignalInterpretationWasRead flag lets the interpretation be refused after its first read. The
' format is rebuilt per BACnet object type: from the object unit for analog inputs, and from the
' "state-text" array for binary and multi-state inputs.
Imports Newtonsoft.Json.Linq

Imports JSonS = Braretix.Shared.Json
Imports CFGIP = Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Shared.Properties
Imports Braretix.Shared
Imports Braretix.Shared.Runtime
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Network.Data.Bacnet

Namespace Configuration.IP2.Synchronization

    ''' <summary>
    ''' Represent a JSON reader for the "HardwareIO" module settings for an <seealso cref="IP2BacnetHardwareInputResource"/>
    ''' </summary>
    <ObjectAttributeProvider(GetType(IP2HardwareInputResourceJsonAttributeProvider), "HardwareIO")>
    Public Class IP2HardwareInputResourceHardwareIOJsonReader : Inherits IP2ObjectResourceBacnetJsonReader

        ''' <summary>
        ''' Indicate whether the signal interpretation was read
        ''' </summary>
        ''' <remarks>
        ''' Setting the format has an impact on the signal interpretation value: updating it could set it to 'DefaultUnit' value;
        ''' as when reading from JSON format can be set before signal interpretation (to avoid validation when writing, the format is updated if it changes)
        ''' the signal restoration value would be incorrectly updated to 'DefaultUnit'
        ''' </remarks>
        Dim m_SignalInterpretationWasRead As Boolean = False

        ''' <inheritdoc cref="JsonOutputObjectReader.ObjectToRead" />
        Public Overloads Property ObjectToRead As IP2BacnetHardwareInputResource
            Get
                Return CType(MyBase.ObjectToRead, IP2BacnetHardwareInputResource)
            End Get
            Set(value As IP2BacnetHardwareInputResource)
                MyBase.ObjectToRead = value
            End Set
        End Property

        ''' <inheritdoc cref="JsonObjectReaderBase.CanRead" />
        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(IP2BacnetHardwareInputResource).IsAssignableFrom(objectType)
        End Function

        ''' <inheritdoc />
        Protected Overrides Function ShouldReadProperty(prop As ObjectProperty) As Boolean

            ' Base filtering wins first. The Select Case True below then takes the first matching
            ' case, so the order of the cases matters.
            If Not MyBase.ShouldReadProperty(prop) Then
                Return False
            End If

            Select Case True
                ' The interpretation test comes before the IsConfigured test. An unconfigured
                ' resource therefore still has its interpretation read once, besides its name,
                ' which matches what the writer emits for unconfigured resources.
                Case prop Is ObjectToRead.SignalInterpretation : Return Not m_SignalInterpretationWasRead
                Case Not ObjectToRead.IsConfigured : Return prop Is ObjectToRead.ObjectName
                Case prop Is ObjectToRead.ObjectUnit : Return ObjectToRead.ObjectType = Network.Data.Bacnet.ObjectType.analogInput
                ' This depends on the interpretation value already loaded, which is why
                ' ReadPropertiesFromJObject reads the interpretation before any other property.
                Case prop Is ObjectToRead.ThermistorType : Return ObjectToRead.SignalInterpretation.Value = CFGIP.BacnetIPInputSignalInterpretation.Thermistor
                Case Else : Return True
            End Select

        End Function

        ''' <inheritdoc />
        Protected Overrides Sub ReadPropertiesFromJObject(node As JContainer)

            ' This call goes straight to ReadPropertyFromJObject and so skips ShouldReadProperty.
            ' It also sets the flag, after which ShouldReadProperty returns False for the
            ' interpretation.
            ReadPropertyFromJObject(ObjectToRead.SignalInterpretation, node)
            MyBase.ReadPropertiesFromJObject(node)

        End Sub

        ''' <inheritdoc />
        Protected Overrides Sub ReadPropertyFromJObject(prop As ObjectProperty, node As JContainer)

            Select Case True

                Case prop Is ObjectToRead.SignalInterpretation
                    ReadSignalInterpretationFromJObject(node)

                Case prop Is ObjectToRead.Default
                    ReadDefaultFromJObject(node)

                Case prop Is ObjectToRead.ThermistorType
                    ReadThermistorTypeFromJObject(node)

                Case Else
                    MyBase.ReadPropertyFromJObject(prop, node)

            End Select

        End Sub

        ''' <summary>
        ''' Process <paramref name="node"/> to get the Signal interpretation
        ''' </summary>
        Private Sub ReadSignalInterpretationFromJObject(node As JContainer)

            Dim jsonPath = AttributeResolver.GetJsonPropertyName(ObjectToRead.SignalInterpretation)
            Dim signalInterpretationValue As CFGIP.BacnetIPInputSignalInterpretation = Nothing
            ' If the property is absent, the current interpretation is kept.
            If Json.JsonTools.ReadIfAvailable(node, jsonPath, signalInterpretationValue) Then
                ObjectToRead.SignalInterpretation.FastSetValue(signalInterpretationValue)
            End If

            ' The flag is set even when the property was absent, so the interpretation counts as
            ' handled in either case.
            m_SignalInterpretationWasRead = True

        End Sub

        ''' <summary>
        ''' Process <paramref name="node"/> to get the Default value
        ''' </summary>
        Private Sub ReadDefaultFromJObject(node As JContainer)

            Dim jsonPath = AttributeResolver.GetJsonPropertyName(ObjectToRead.Default)
            Dim defaultValue As Object = Nothing
            If Json.JsonTools.ReadIfAvailable(node, jsonPath, defaultValue) Then

                Dim realValue As Single
                ' A JSON null becomes NaN. Otherwise a binary input maps true to 1 and false to 0,
                ' matching the writer's Boolean output. Other types convert numerically, so a
                ' multi-state value of 3 becomes 3.0.
                If defaultValue Is Nothing Then
                    realValue = Single.NaN
                Else
                    Select Case ObjectToRead.ObjectType
                        Case Network.Data.Bacnet.ObjectType.binaryInput
                            realValue = If(Convert.ToBoolean(defaultValue), 1, 0)
                        Case Else
                            realValue = Convert.ToSingle(defaultValue)
                    End Select
                End If

                ObjectToRead.Default.FastSetValue(realValue)

            End If

        End Sub

        Private Sub ReadThermistorTypeFromJObject(node As JContainer)

            Dim jsonPath = AttributeResolver.GetJsonPropertyName(ObjectToRead.ThermistorType)
            Dim thermistorName As String = Nothing
            If Json.JsonTools.ReadIfAvailable(node, jsonPath, thermistorName) Then

                ' The thermistor is matched by name, case-insensitively, and the first match wins.
                ' An unknown name leaves ThermistorType unchanged, and a known one stores its ID,
                ' the reverse of the writer's ID-to-name lookup.
                Dim realThermistor = ThermistorManager.Thermistors.FirstOrDefault(Function(t) String.Equals(t.Name, thermistorName, StringComparison.InvariantCultureIgnoreCase))
                If realThermistor IsNot Nothing Then
                    ObjectToRead.ThermistorType.FastSetValue(realThermistor.ID)
                End If

            End If

        End Sub

        ''' <inheritdoc />
        Protected Overrides Sub ReadFormatFromJContainer(rootNode As JContainer)

            ' Object types other than these three leave the format untouched.
            Select Case ObjectToRead.ObjectType

                'Object type unit
                Case Network.Data.Bacnet.ObjectType.analogInput
                    ReadFormatFromObjectUnit(ObjectToRead.ObjectUnit.Value)

                'Object type binary
                Case Network.Data.Bacnet.ObjectType.binaryInput
                    ReadFormatFromTrueAndFalseTexts(ReadTrueAndFalseTexts(rootNode))

                'Object type state
                Case Network.Data.Bacnet.ObjectType.multiStateInput
                    ReadFormatFromStateTexts(ReadStateTexts(rootNode))

            End Select

        End Sub

        Protected Overrides Function ReadTrueAndFalseTexts(node As JContainer) As Dictionary(Of Boolean, String)
            ' Binary true and false texts come from the same "state-text" array that the writer
            ' fills with Boolean "value" keys.
            Return ReadTrueAndFalseTextsFromStateTexts(node, "state-text")
        End Function

        Protected Overrides Function ReadStateTexts(node As JContainer) As Dictionary(Of Integer, String)

            ' jsonPath is reused for each key read. When an exception is caught, it names the last
            ' key attempted: "state-text", "value" or "string".
            Dim jsonPath As String = "state-text"
            Dim jsonStates As JArray = Nothing
            Try
                ' An absent "state-text" property skips the loop and returns Nothing without
                ' logging anything.
                If Json.JsonTools.ReadIfAvailable(node, jsonPath, jsonStates) Then

                    Dim stateTexts As New Dictionary(Of Integer, String)

                    For Each itemToken In jsonStates


                        Dim stateTextValue As Integer = Nothing
                        Dim stateTextString As String = String.Empty

                        jsonPath = "value"
                        ' An entry missing "value" or "string" throws here. The catch below turns
                        ' the failure into a logged FormatException.
                        If Not Json.JsonTools.ReadIfAvailable(itemToken, jsonPath, stateTextValue) Then
                            Throw New NullReferenceException($"Missing state text {NameOf(stateTextValue)} ({jsonPath})")
                        End If

                        jsonPath = "string"
                        If Not Json.JsonTools.ReadIfAvailable(itemToken, jsonPath, stateTextString) Then
                            Throw New NullReferenceException($"Missing state text {NameOf(stateTextString)} ({jsonPath})")
                        End If

                        ' A duplicate "value" makes Dictionary.Add throw. That exception is also
                        ' caught and logged, and the function returns Nothing.
                        stateTexts.Add(stateTextValue, stateTextString)

                    Next

                    Return stateTexts

                End If
            Catch ex As Exception

                ' Errors are only logged in the background and not rethrown, so callers receive
                ' Nothing rather than a partial dictionary.
                ErrorManager.LogErrorBackgroundOnly(New FormatException($"Invalid '{jsonPath}' property for resource '{ObjectToRead.SummarizedObjectIdentification}'", ex))

            End Try

            Return Nothing

        End Function

        Protected Overrides Function ShouldReadFormat() As Boolean

            ' With no format yet, the format is always read.
            If ObjectToRead.ResourceFormat Is Nothing Then
                Return True
            End If

            ' With an existing format, it is read only when that format is of the kind this object
            ' type produces. For example, an analog input with an EngineeringUnitsFormat is
            ' re-read, while any other object type returns False.
            Select Case ObjectToRead.ObjectType

                Case Network.Data.Bacnet.ObjectType.analogInput
                    Return TypeOf ObjectToRead.ResourceFormat Is EngineeringUnitsFormat

                Case Network.Data.Bacnet.ObjectType.binaryInput, Network.Data.Bacnet.ObjectType.multiStateInput
                    Return TypeOf ObjectToRead.ResourceFormat Is BooleanFormat OrElse TypeOf ObjectToRead.ResourceFormat Is EnumFormat

                Case Else
                    Return False

            End Select

        End Function

    End Class

End Namespace
