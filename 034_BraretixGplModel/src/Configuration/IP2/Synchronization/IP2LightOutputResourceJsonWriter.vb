' Turns a light output resource into JSON for two synchronization targets.
' IP2LightOutputResourceJsonWriter produces the output configuration object. It filters properties
' by output type and object type, writes the management enums by member name and converts fade
' time to seconds. It also writes the key from the output id and adds state texts for 230 V light
' outputs. IP2LightOutputResourceBacnetJsonWriter produces the BACnet object: it filters COV, unit
' and alarm properties and writes binary default actions and state texts as strings. Each writer
' gets its keys and visibility from IP2LightOutputResourceJsonAttributeProvider, in the context
' named in its class attribute.
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.IP2.Bacnet
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Json
Imports Braretix.Network.Data.Units
Imports Newtonsoft.Json.Linq
Imports Braretix.Shared.Tools
Imports Braretix.Network.Data.Bacnet

Namespace Configuration.IP2.Synchronization

    ''' <summary>
    ''' Class used to write the json for synchronizing the object resource linked to the IP2
    ''' </summary>
    <ObjectAttributeProvider(GetType(IP2LightOutputResourceJsonAttributeProvider), IP2LightOutputResourceJsonAttributeProvider.LightOutputContext)>
    Public Class IP2LightOutputResourceJsonWriter
        Inherits IP2ObjectResourceBacnetJsonWriter

        ''' <summary>
        ''' Typed view over the base ObjectToWrite; every member below reads the resource through
        ''' it, so it must be set before writing.
        ''' </summary>
        Public Overloads Property ObjectToWrite() As IP2BacnetLightOutputResource
            Get
                Return MyBase.ObjectToWrite
            End Get
            Set(ByVal value As IP2BacnetLightOutputResource)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        ''' <summary>
        ''' Able to write all IP2BacnetLightOutputResource objects
        ''' </summary>
        Public Overrides Function CanWrite(ByVal objectType As System.Type) As Boolean
            Return GetType(IP2BacnetLightOutputResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' A property must pass the base filter first; the rules below can only drop more
        ''' properties, never restore one the base rejected.
        ''' </summary>
        Protected Overrides Function ShouldWriteProperty(ByVal prop As ObjectProperty) As Boolean
            If Not MyBase.ShouldWriteProperty(prop) Then
                Return False
            Else
                ' Select Case True takes the first branch whose condition holds; the Is tests
                ' compare property instances, not values.
                Select Case True
                    Case prop Is Me.ObjectToWrite.ColorManagement
                        ' Color management is written only for RGB outputs and dropped for every
                        ' other output type.
                        Return Me.ObjectToWrite.OutputType.Value = LightAndSunblindOutputType.Rgb
                    Case prop Is Me.ObjectToWrite.DimmingManagement
                        ' Dimming, fade time and units are written only for analog outputs; any
                        ' other object type leaves all three out.
                        Return Me.ObjectToWrite.ObjectType = ObjectType.AnalogOutput
                    Case prop Is Me.ObjectToWrite.FadeTime
                        Return Me.ObjectToWrite.ObjectType = ObjectType.AnalogOutput
                    Case prop Is Me.ObjectToWrite.ObjectUnit
                        Return Me.ObjectToWrite.ObjectType = ObjectType.AnalogOutput
                    Case Else
                        Return True
                End Select
            End If
        End Function

        ''' <summary>
        ''' Four properties get custom formatting; every other property goes through the base
        ''' writer.
        ''' </summary>
        Protected Overrides Sub WritePropertyToJObject(ByVal prop As ObjectProperty, ByVal node As JContainer)
            Select Case True
                Case prop Is Me.ObjectToWrite.ColorManagement
                    Me.WriteColorManagementToJObject(node)
                Case prop Is Me.ObjectToWrite.DimmingManagement
                    Me.WriteDimmingManagementToJObject(node)
                Case prop Is Me.ObjectToWrite.FadeTime
                    Me.WriteFadeTimeToJObject(node)
                Case prop Is Me.ObjectToWrite.DefaultAction
                    Me.WriteDefaultActionToJObject(node)
                Case Else
                    MyBase.WritePropertyToJObject(prop, node)
            End Select
        End Sub

        ''' <summary>
        ''' Writes the enum member name rather than its number. Enum.GetName returns Nothing for a
        ''' value that is not a defined member, and that raises InvalidEnumArgumentException naming
        ''' the property and the raw value.
        ''' </summary>
        Private Sub WriteColorManagementToJObject(ByVal node As JContainer)
            Dim value As String = System.Enum.GetName(GetType(LightColorManagement), Me.ObjectToWrite.ColorManagement.Value)
            Dim key As String = MyBase.AttributeResolver.GetJsonPropertyName(Me.ObjectToWrite.ColorManagement)
            If String.IsNullOrEmpty(value) Then
                Throw New ComponentModel.InvalidEnumArgumentException(String.Format("Invalid {0}: {1}", Me.ObjectToWrite.ColorManagement.DisplayName, Me.ObjectToWrite.ColorManagement.Value))
            Else
                JsonTools.WriteElementValueFromPath(node, key, value)
            End If
        End Sub

        ''' <summary>
        ''' Same pattern as color management, using LightDimmingManagement.
        ''' </summary>
        Private Sub WriteDimmingManagementToJObject(ByVal node As JContainer)
            Dim value As String = System.Enum.GetName(GetType(LightDimmingManagement), Me.ObjectToWrite.DimmingManagement.Value)
            Dim key As String = MyBase.AttributeResolver.GetJsonPropertyName(Me.ObjectToWrite.DimmingManagement)
            If String.IsNullOrEmpty(value) Then
                Throw New ComponentModel.InvalidEnumArgumentException(String.Format("Invalid {0}: {1}", Me.ObjectToWrite.DimmingManagement.DisplayName, Me.ObjectToWrite.DimmingManagement.Value))
            Else
                JsonTools.WriteElementValueFromPath(node, key, value)
            End If
        End Sub

        ''' <summary>
        ''' The JSON always carries fade time in seconds. A value stored in another engineering unit
        ''' is converted by UnitsManager; a value already in seconds is written as is.
        ''' </summary>
        Private Sub WriteFadeTimeToJObject(ByVal node As JContainer)
            Dim value As Single = Me.ObjectToWrite.FadeTime.Value
            Dim key As String = MyBase.AttributeResolver.GetJsonPropertyName(Me.ObjectToWrite.FadeTime)

            Dim sourceUnit As EngineeringUnits = Me.ObjectToWrite.FadeTime.Units.Id
            Dim expectedUnit As EngineeringUnits = EngineeringUnits.Seconds
            If (sourceUnit <> expectedUnit) Then
                value = UnitsManager.ConvertValue(value, sourceUnit, expectedUnit)
            End If

            JsonTools.WriteElementValueFromPath(node, key, value)
        End Sub

        ''' <summary>
        ''' For binary outputs the default action becomes a JSON boolean: 0 gives false, and any
        ''' other value, such as 1 or 5, gives true. Other object types write the stored value
        ''' unchanged.
        ''' </summary>
        Private Sub WriteDefaultActionToJObject(ByVal node As JContainer)
            Dim key As String = MyBase.AttributeResolver.GetJsonPropertyName(Me.ObjectToWrite.DefaultAction)
            Dim value As Object
            Select Case Me.ObjectToWrite.ObjectType
                Case ObjectType.BinaryOutput
                    value = If(Me.ObjectToWrite.DefaultAction.Value = 0, False, True)
                Case Else
                    value = Me.ObjectToWrite.DefaultAction.Value
            End Select
            JsonTools.WriteElementValueFromPath(node, key, value)
        End Sub

        ''' <summary>
        ''' State texts are appended after the base writer's virtual properties.
        ''' </summary>
        Protected Overrides Sub WriteVirtualPropertiesToJObject(ByVal rootNode As JContainer)
            MyBase.WriteVirtualPropertiesToJObject(rootNode)
            Me.WriteStateTexts(rootNode)
        End Sub

        ''' <summary>
        ''' Replaces the base key with the resource's output id.
        ''' </summary>
        Protected Overrides Sub WriteKeyToJObject(ByVal rootNode As JContainer)
            JsonTools.WriteElementValueFromPath(rootNode, "key", Me.ObjectToWrite.GetOutputId())
        End Sub

        Protected Overrides Sub WriteObjectIdentifierToJObject(ByVal rootNode As JContainer)
            'Must not write object-identifier element at config object level
        End Sub

        ''' <summary>
        ''' Only 230 V light outputs get a state-text element, and only when at least one state text
        ''' was found; otherwise the element is not created.
        ''' </summary>
        Private Sub WriteStateTexts(ByVal rootNode As JContainer)
            If Me.ObjectToWrite.OutputType.Value = LightAndSunblindOutputType.Light230V Then
                Dim array As JArray = Me.GetStateTextArray()
                If array.Count > 0 Then
                    CType(JsonTools.CreatePropertyFromPath(rootNode, "state-text"), JProperty).Value = array
                End If
            End If
        End Sub

        ''' <summary>
        ''' Builds up to two entries mapping false and true to texts taken from the resource format,
        ''' with Inactive and Active passed to the helper as default names.
        ''' </summary>
        Private Function GetStateTextArray() As JArray
            Dim array = New JArray
            Dim statesDictionary As New Dictionary(Of Object, String)

            Dim states = Configuration.Common.EnumStatesHelper.GetStatesFromFormat(Me.ObjectToWrite.ResourceFormat, Me.ObjectToWrite.Project, {"Inactive", "Active"})
            ' CBool(0) is False and CBool(1) is True. If the helper returns a single state, only
            ' False is added, and an empty result gives an empty array.
            For i As Integer = 0 To 1
                If i >= states.Count Then
                    Exit For
                End If

                statesDictionary.Add(CBool(i), states(i))
            Next

            ' Each entry becomes an object with "string" set to the state text and "value" set to
            ' the boolean key.
            For Each kvp As KeyValuePair(Of Object, String) In statesDictionary
                Dim stateDefinitionObject = New JObject
                stateDefinitionObject.Add(New JProperty("string", kvp.Value))
                stateDefinitionObject.Add(New JProperty("value", kvp.Key))
                array.Add(stateDefinitionObject)
            Next

            Return array
        End Function
    End Class

    ''' <summary>
    ''' Class used to write the json for synchronizing the object resource linked to the bacnet
    ''' </summary>
    <ObjectAttributeProvider(GetType(IP2LightOutputResourceJsonAttributeProvider), IP2LightOutputResourceJsonAttributeProvider.BacnetContext)>
    Public Class IP2LightOutputResourceBacnetJsonWriter
        Inherits IP2ObjectResourceBacnetJsonWriter

        ''' <summary>
        ''' Same typed view over ObjectToWrite as in the output writer.
        ''' </summary>
        Public Overloads Property ObjectToWrite() As IP2BacnetLightOutputResource
            Get
                Return MyBase.ObjectToWrite
            End Get
            Set(ByVal value As IP2BacnetLightOutputResource)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        ''' <summary>
        ''' Able to write all IP2BacnetLightOutputResource objects
        ''' </summary>
        Public Overrides Function CanWrite(ByVal objectType As System.Type) As Boolean
            Return GetType(IP2BacnetLightOutputResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' COV increment and units are written only for analog outputs; the alarm property is
        ''' written only when its value is not Nothing.
        ''' </summary>
        Protected Overrides Function ShouldWriteProperty(ByVal prop As ObjectProperty) As Boolean
            If Not MyBase.ShouldWriteProperty(prop) Then
                Return False
            Else
                Select Case True
                    Case prop Is Me.ObjectToWrite.CovIncrement
                        Return Me.ObjectToWrite.ObjectType = ObjectType.AnalogOutput
                    Case prop Is Me.ObjectToWrite.ObjectUnit
                        Return Me.ObjectToWrite.ObjectType = ObjectType.AnalogOutput
                    Case prop Is Me.ObjectToWrite.AlarmProperty
                        Return Me.ObjectToWrite.AlarmProperty.Value IsNot Nothing
                    Case Else
                        Return True
                End Select
            End If
        End Function

        ''' <summary>
        ''' Only the default action gets custom formatting here; everything else goes through the
        ''' base writer.
        ''' </summary>
        Protected Overrides Sub WritePropertyToJObject(ByVal prop As ObjectProperty, ByVal node As JContainer)
            Select Case True
                Case prop Is Me.ObjectToWrite.DefaultAction
                    Me.WriteDefaultActionToJObject(node)
                Case Else
                    MyBase.WritePropertyToJObject(prop, node)
            End Select
        End Sub

        ''' <summary>
        ''' Unlike the output writer, a binary output's default action is sent as the string
        ''' Inactive for 0 and Active for any other value. Non-binary outputs write the raw value.
        ''' </summary>
        Private Sub WriteDefaultActionToJObject(ByVal node As JContainer)
            Dim key As String = MyBase.AttributeResolver.GetJsonPropertyName(Me.ObjectToWrite.DefaultAction)
            Dim value As Object
            Select Case Me.ObjectToWrite.ObjectType
                Case ObjectType.BinaryOutput
                    value = If(Me.ObjectToWrite.DefaultAction.Value = 0, "Inactive", "Active")
                Case Else
                    value = Me.ObjectToWrite.DefaultAction.Value
            End Select
            JsonTools.WriteElementValueFromPath(node, key, value)
        End Sub

        ''' <summary>
        ''' Binary state texts are appended after the base writer's virtual properties.
        ''' </summary>
        Protected Overrides Sub WriteVirtualPropertiesToJObject(ByVal rootNode As JContainer)
            MyBase.WriteVirtualPropertiesToJObject(rootNode)
            Me.WriteTrueAndFalseTexts(rootNode)
        End Sub

        ''' <summary>
        ''' Only binary outputs get inactive-text and active-text. Indexes 0 and 1 are both read, so
        ''' the helper must return at least two states here.
        ''' </summary>
        Private Sub WriteTrueAndFalseTexts(ByVal rootNode As JContainer)
            If Me.ObjectToWrite.ObjectType = ObjectType.BinaryOutput Then
                Dim states = EnumStatesHelper.GetBinaryStatesFromFormat(Me.ObjectToWrite.ResourceFormat, Me.ObjectToWrite.Project)
                JsonTools.WriteElementValueFromPath(rootNode, "inactive-text", states(0))
                JsonTools.WriteElementValueFromPath(rootNode, "active-text", states(1))
            End If
        End Sub

    End Class
End Namespace
