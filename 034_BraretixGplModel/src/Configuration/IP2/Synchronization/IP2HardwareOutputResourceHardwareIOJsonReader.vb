Imports Newtonsoft.Json.Linq
Imports CFGIP = Braretix.Gpl.Model.Configuration.IP
Imports JSonS = Braretix.Shared.Json
Imports Braretix.Shared
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Network.Data.Bacnet

Namespace Configuration.IP2.Synchronization
    ''' <summary>
    ''' Represent a JSON reader for the "HardwareIO" module settings for an <seealso cref="IP2BacnetHardwareOutputResource"/>
    ''' </summary>
    <ObjectAttributeProvider(GetType(IP2HardwareOutputResourceJsonAttributeProvider), "HardwareIO")>
    Public Class IP2HardwareOutputResourceHardwareIOJsonReader : Inherits IP2ObjectResourceBacnetJsonReader

        ''' <inheritdoc cref="JsonOutputObjectReader.ObjectToRead" />
        Public Overloads Property ObjectToRead As IP2BacnetHardwareOutputResource
            Get
                Return CType(MyBase.ObjectToRead, IP2BacnetHardwareOutputResource)
            End Get
            Set(value As IP2BacnetHardwareOutputResource)
                MyBase.ObjectToRead = value
            End Set
        End Property

        ''' <inheritdoc cref="JsonObjectReaderBase.CanRead" />
        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(IP2BacnetHardwareOutputResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' Indicate wehther the signal interpretation was read
        ''' </summary>
        ''' <remarks>
        ''' Setting the format has an impact on the signal interpretation value: updating it could set it to 'DefaultUnit' value;
        ''' as when reading from JSON format can be set before signal interpretation (to avoid validation when writing, the format is updated if it changes)
        ''' the signal restoration value would be incorrectly updated to 'DefaultUnit'
        ''' </remarks>
        Dim m_SignalTypeWasRead As Boolean = False

        ''' <inheritdoc />
        Protected Overrides Sub ReadPropertiesFromJObject(node As JContainer)

            ' Signal type is read before the other properties and the format, for the same reason
            ' as the input reader's signal interpretation.
            ReadPropertyFromJObject(ObjectToRead.SignalType, node)
            MyBase.ReadPropertiesFromJObject(node)

        End Sub

        ''' <inheritdoc />
        Protected Overrides Sub ReadPropertyFromJObject(prop As ObjectProperty, node As JContainer)

            Select Case True

                Case prop Is ObjectToRead.SignalType
                    ' Each special case applies ShouldReadProperty itself, so the direct call
                    ' above is filtered too.
                    If ShouldReadProperty(prop) Then
                        ReadSignalTypeFromJObject(node)
                    End If

                Case prop Is ObjectToRead.Default
                    If ShouldReadProperty(prop) Then
                        ReadDefaultFromJObject(node)
                    End If

                Case prop Is ObjectToRead.DuoUseTriac
                    If ShouldReadProperty(prop) Then
                        ReadDuoUseTriacFromJObject(node)
                    End If

                Case Else
                    MyBase.ReadPropertyFromJObject(prop, node)

            End Select

        End Sub

        ''' <summary>
        ''' Process <paramref name="node"/> to get the Signal type
        ''' </summary>
        Private Sub ReadSignalTypeFromJObject(node As JContainer)

            Dim jsonPath = AttributeResolver.GetJsonPropertyName(ObjectToRead.SignalType)
            Dim signalTypeValue As CFGIP.BacnetIPOutputSignalType = Nothing
            If Json.JsonTools.ReadIfAvailable(node, jsonPath, signalTypeValue) Then
                ObjectToRead.SignalType.FastSetValue(signalTypeValue)
            End If

            ' Set even when the property is absent.
            m_SignalTypeWasRead = True

        End Sub

        ''' <summary>
        ''' Process <paramref name="node"/> to get the Default value
        ''' </summary>
        Private Sub ReadDefaultFromJObject(node As JContainer)

            Dim jsonPath = AttributeResolver.GetJsonPropertyName(ObjectToRead.Default)
            Dim defaultValue As Object = Nothing
            If Json.JsonTools.ReadIfAvailable(node, jsonPath, defaultValue) Then

                Dim realValue As Single
                ' A JSON null that is present becomes NaN; an absent property leaves the current
                ' default untouched.
                If defaultValue Is Nothing Then
                    realValue = Single.NaN
                Else
                    Select Case ObjectToRead.ObjectType
                        Case Network.Data.Bacnet.ObjectType.binaryOutput
                            ' Binary outputs store the boolean as a number, e.g. true -> 1, false
                            ' -> 0.
                            realValue = If(Convert.ToBoolean(defaultValue), 1, 0)
                        Case Else
                            ' Convert.ToSingle throws on a non-numeric value, and nothing here
                            ' catches it.
                            realValue = Convert.ToSingle(defaultValue)
                    End Select
                End If

                ObjectToRead.Default.FastSetValue(realValue)

            End If

        End Sub

        ''' <summary>
        ''' Process <paramref name="node"/> to gets the DuoUseTriac
        ''' </summary>
        Private Sub ReadDuoUseTriacFromJObject(node As JContainer)

            Dim jsonPath As String = AttributeResolver.GetJsonPropertyName(ObjectToRead.DuoUseTriac)
            Dim defaultValue As String = Nothing
            If Json.JsonTools.ReadIfAvailable(node, jsonPath, defaultValue) Then
                ' "Default" or an absent property leaves DuoUseTriac unchanged. "Duo24Vac" ->
                ' True, "Duo12Vdc" -> False, as the writer maps them. Any other text throws
                ' JSonReadException to the caller.
                Select Case defaultValue

                    Case "Default"

                    Case "Duo24Vac"
                        ObjectToRead.DuoUseTriac.FastSetValue(True)
                        Return

                    Case "Duo12Vdc"
                        ObjectToRead.DuoUseTriac.FastSetValue(False)
                        Return

                    Case Else
                        Throw New Json.JSonReadException(node, jsonPath, $"{defaultValue} is not recognized for the {ObjectToRead.DuoUseTriac.Name} property")

                End Select
            End If

        End Sub

        ''' <inheritdoc />
        Protected Overrides Sub ReadFormatFromJContainer(rootNode As JContainer)

            Select Case ObjectToRead.ObjectType

                'Object type unit
                Case Network.Data.Bacnet.ObjectType.analogOutput
                    ' The analog format is derived from the unit, so ObjectUnit must already be
                    ' read.
                    ReadFormatFromObjectUnit(ObjectToRead.ObjectUnit.Value)

                'Object type binary
                Case Network.Data.Bacnet.ObjectType.binaryOutput
                    ReadFormatFromTrueAndFalseTexts(ReadTrueAndFalseTexts(rootNode))

            End Select

        End Sub

        Protected Overrides Function ReadTrueAndFalseTexts(node As JContainer) As Dictionary(Of Boolean, String)
            Return ReadTrueAndFalseTextsFromStateTexts(node, "state-text")
        End Function

        Protected Overrides Function ShouldReadFormat() As Boolean

            ' With no format yet, one is always built from the JSON.
            If ObjectToRead.ResourceFormat Is Nothing Then
                Return True
            End If

            Select Case ObjectToRead.ObjectType

                Case Network.Data.Bacnet.ObjectType.analogOutput
                    ' An existing format is replaced only when it is of a kind this output type
                    ' produces; other kinds are kept. No multi-state case exists here.
                    Return TypeOf ObjectToRead.ResourceFormat Is EngineeringUnitsFormat

                Case Network.Data.Bacnet.ObjectType.binaryOutput
                    Return TypeOf ObjectToRead.ResourceFormat Is BooleanFormat OrElse TypeOf ObjectToRead.ResourceFormat Is EnumFormat

                Case Else
                    Return False

            End Select

        End Function

    End Class

End Namespace
