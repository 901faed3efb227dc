Imports System.Collections.Generic
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP2.Synchronization

    ''' <summary>
    ''' Ip2 light output resource json reader for gfx synchronization. It uses a synchronizer JSON attribute provider.
    ''' </summary>
    <ObjectAttributeProvider(GetType(IP2LightOutputResourceJsonAttributeProvider), "LightOutput")>
    Public Class IP2LightOutputResourceJsonReader
        Inherits IP2ObjectResourceBacnetJsonReader

#Region "Properties"
        ''' <summary>
        ''' Light output to read
        ''' </summary>
        Public Shadows Property ObjectToRead As IP2BacnetLightOutputResource
            Get
                ' Shadows only retypes the base slot. The cast throws InvalidCastException if
                ' another type was stored there.
                Return DirectCast(MyBase.ObjectToRead, IP2BacnetLightOutputResource)
            End Get
            Set(value As IP2BacnetLightOutputResource)
                MyBase.ObjectToRead = value
            End Set
        End Property
#End Region

        ''' <summary>
        ''' This flag belongs to one reader instance. It stops the base pass from reading the output
        ''' type again after the early read in ReadPropertiesFromJObject.
        ''' </summary>
        Private m_OutputTypeWasRead As Boolean = False

        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(IP2BacnetLightOutputResource).IsAssignableFrom(objectType)
        End Function


        ''' <summary>
        ''' Additionaly to base function Insert
        ''' </summary>
        ''' <param name="prop">The object property</param>
        ''' <returns></returns>
        Protected Overrides Function ShouldReadProperty(prop As ObjectProperty) As Boolean
            If Not MyBase.ShouldReadProperty(prop) Then
                Return False
            End If

            Select Case True
                Case prop Is ObjectToRead.OutputType
                    Return Not m_OutputTypeWasRead
                ' This depends on OutputType having been read already, which is why the output
                ' type is read before the base pass.
                Case prop Is ObjectToRead.ColorManagement
                    'ColorManagement should only be read when output type is RGB
                    Return ObjectToRead.OutputType.Value = LightAndSunblindOutputType.Rgb
                ' ObjectType is not read by this reader. It is whatever the resource already
                ' holds.
                Case prop Is ObjectToRead.DimmingManagement
                    'DimmingManagement should only be read when bacnet type is an analog output
                    Return ObjectToRead.ObjectType = ObjectType.AnalogOutput
                Case prop Is ObjectToRead.FadeTime
                    'FadeTime should only be read when bacnet type is an analog output
                    Return ObjectToRead.ObjectType = ObjectType.AnalogOutput
                Case prop Is ObjectToRead.ObjectUnit
                    'ObjectUnit should only be read when bacnet type is an analog output
                    Return ObjectToRead.ObjectType = ObjectType.AnalogOutput
            End Select

            Return True
        End Function

        ''' <summary>
        ''' Reads the output type first
        ''' </summary>
        ''' <param name="node">The container to read from</param>
        Protected Overrides Sub ReadPropertiesFromJObject(node As JContainer)
            ' The output type must be read before the base pass, because whether ColorManagement
            ' is read depends on it.
            TryReadPropertyFromJObject(ObjectToRead.OutputType, node)
            MyBase.ReadPropertiesFromJObject(node)
        End Sub

        Protected Overrides Sub ReadPropertyFromJObject(prop As ObjectProperty, node As JContainer)
            Select Case True
                Case prop Is ObjectToRead.OutputType
                    ReadOutputTypeFromJObject(node)
                Case prop Is ObjectToRead.ColorManagement
                    ReadColorManagementFromJObject(node)
                Case prop Is ObjectToRead.DimmingManagement
                    ReadDimmingManagementFromJObject(node)
                Case prop Is ObjectToRead.FadeTime
                    ReadFadeTimeFromJObject(node)
                Case prop Is ObjectToRead.DefaultAction
                    ReadDefaultActionFromJObject(node)
                Case Else
                    MyBase.ReadPropertyFromJObject(prop, node)
            End Select
        End Sub

        Private Sub ReadOutputTypeFromJObject(node As JContainer)
            ' MyBase calls the base reader directly. This avoids going back through this class's
            ' Select and looping into this method.
            MyBase.ReadPropertyFromJObject(ObjectToRead.OutputType, node)
            ' The flag is set only after the base read returns.
            m_OutputTypeWasRead = True
        End Sub

        Private Sub ReadColorManagementFromJObject(node As JContainer)
            Dim statePropertyName As String = AttributeResolver.GetJsonPropertyName(ObjectToRead.ColorManagement)

            Dim valueAsString As String = Nothing

            ' A missing key leaves the value unchanged. A key that is present but invalid throws.
            If JsonTools.ReadIfAvailable(node, statePropertyName, valueAsString) Then
                Dim valueAsColorManagement As LightColorManagement

                ' TryParse is case-sensitive here and also accepts numeric strings. For example,
                ' "7" parses even if no member has that value.
                If Not [Enum].TryParse(valueAsString, valueAsColorManagement) Then
                    Throw New JSonReadException(node, statePropertyName, $"{valueAsString} is not a valid {GetType(LightColorManagement).Name} enum member")
                End If

                ' The value is stored as the enum's integer value, not its name.
                ObjectToRead.ColorManagement.FastSetValue(CInt(valueAsColorManagement))
            End If
        End Sub

        Private Sub ReadDimmingManagementFromJObject(node As JContainer)
            Dim statePropertyName As String = AttributeResolver.GetJsonPropertyName(ObjectToRead.DimmingManagement)

            Dim valueAsString As String = Nothing

            ' A missing key leaves the value unchanged. A key that is present but invalid throws.
            If JsonTools.ReadIfAvailable(node, statePropertyName, valueAsString) Then
                Dim valueAsDimmingManagement As LightDimmingManagement

                ' This TryParse has the same rules: it is case-sensitive and accepts undefined
                ' numeric strings.
                If Not [Enum].TryParse(valueAsString, valueAsDimmingManagement) Then
                    Throw New JSonReadException(node, statePropertyName, $"{valueAsString} is not a valid {GetType(LightDimmingManagement).Name} enum member")
                End If

                ObjectToRead.DimmingManagement.FastSetValue(CInt(valueAsDimmingManagement))
            End If
        End Sub


        Private Sub ReadFadeTimeFromJObject(node As JContainer)
            Dim statePropertyName As String = AttributeResolver.GetJsonPropertyName(ObjectToRead.FadeTime)

            Dim valueAsSingle As Single = 0.0F

            ' The JSON value is in seconds. It is converted when the property uses other units;
            ' for example, 1.5 becomes 1500 for milliseconds.
            If JsonTools.ReadIfAvailable(node, statePropertyName, valueAsSingle) Then
                Dim nativeUnits As EngineeringUnits = EngineeringUnits.second
                Dim resourceUnits As EngineeringUnits = ObjectToRead.FadeTime.Units.Id

                If nativeUnits <> resourceUnits Then
                    valueAsSingle = CSng(UnitsManager.ConvertValue(valueAsSingle, nativeUnits, resourceUnits))
                End If

                ObjectToRead.FadeTime.FastSetValue(valueAsSingle)
            End If
        End Sub

        Private Sub ReadDefaultActionFromJObject(node As JContainer)
            Dim statePropertyName As String = AttributeResolver.GetJsonPropertyName(ObjectToRead.DefaultAction)

            Dim valueAsObject As Object = Nothing

            ' A missing key leaves DefaultAction unchanged. An explicit JSON null is stored as
            ' NaN.
            If JsonTools.ReadIfAvailable(node, statePropertyName, valueAsObject) Then
                Dim valueAsSingle As Single

                If valueAsObject Is Nothing Then
                    valueAsSingle = Single.NaN
                Else
                    Select Case ObjectToRead.ObjectType
                        Case ObjectType.BinaryOutput
                            ' Binary outputs store 1 for true and 0 for false. Convert.ToBoolean
                            ' maps any non-zero number to true, so 2 becomes 1, and it throws
                            ' FormatException on strings other than "True" or "False".
                            valueAsSingle = If(Convert.ToBoolean(valueAsObject), 1.0F, 0.0F)
                        Case Else
                            ' Other types are converted numerically. A non-numeric string throws
                            ' FormatException.
                            valueAsSingle = Convert.ToSingle(valueAsObject)
                    End Select
                End If

                ObjectToRead.DefaultAction.FastSetValue(valueAsSingle)
            End If
        End Sub

        ''' <summary>
        ''' Processes formats
        ''' </summary>
        ''' <param name="rootNode">The container to read from</param>
        Protected Overrides Sub ReadFormatFromJContainer(rootNode As JContainer)
            'To read the format: see the synchronization chart in IP2 driver gfx synchronization document 
            'and the legacy FactoryController.cpp => EnumInputToFormatMap and CreateEngineeringUnitFormat.
            Select Case ObjectToRead.ObjectType
                ' The format is built from the ObjectUnit value the resource holds at this point.
                Case ObjectType.AnalogOutput
                    'Analog output have engineering units
                    ReadFormatFromObjectUnit(ObjectToRead.ObjectUnit.Value)

                ' For binary outputs the format comes from the true and false texts. All other
                ' object types read no format.
                Case ObjectType.BinaryOutput
                    'Binary output have state texts.    
                    ReadFormatFromTrueAndFalseTexts(ReadTrueAndFalseTexts(rootNode))
            End Select

        End Sub

        ''' <summary>
        '''	Read true and false text from given json node
        ''' </summary>
        ''' <param name="node">The json node to read from</param>
        ''' <returns>Dictionary of true and false text if found</returns>
        Protected Overrides Function ReadTrueAndFalseTexts(node As JContainer) As Dictionary(Of Boolean, String)

            ' The true and false texts are taken from the "state-text" entry.
            Return ReadTrueAndFalseTextsFromStateTexts(node, "state-text")

        End Function

        ''' <summary>
        ''' State-text and Engineering are only read for binary output (analog output have engineering units)
        ''' </summary>
        ''' <returns>True to read the state-texts</returns>
        Protected Overrides Function ShouldReadFormat() As Boolean
            'A format can only be configured for binary Output.
            If ObjectToRead.ResourceFormat Is Nothing Then
                ' With no format yet, it is read whatever the object type is.
                Return True
            ElseIf ObjectToRead.ObjectType = ObjectType.AnalogOutput Then
                ' An existing format is replaced only when its kind fits the object type:
                ' engineering units for analog outputs, boolean or enum for binary outputs.
                Return TypeOf ObjectToRead.ResourceFormat Is Shapes.Blocks.EngineeringUnitsFormat
            ElseIf ObjectToRead.ObjectType = ObjectType.BinaryOutput Then
                Return TypeOf ObjectToRead.ResourceFormat Is Shapes.Blocks.BooleanFormat OrElse
                       TypeOf ObjectToRead.ResourceFormat Is Shapes.Blocks.EnumFormat
            End If

            ' For other object types an existing format is kept.
            Return False
        End Function


    End Class

End Namespace
