Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Gpl.Model.Configuration.IP2.SmartSense
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq
Namespace Configuration.IP2.Synchronization.SmartSense
    ''' <summary>
    ''' The json writer for the input SmartSense properties in the gfx file
    ''' </summary>
    <ObjectAttributeProvider(GetType(IP2SmartSenseObjectResourceJsonAttributeProvider), IP2SmartSenseObjectResourceJsonAttributeProvider.SmartSenseInputContext)>
    Public Class IP2SmartSenseObjectResourceSmartSenseInputJsonWriter
        Inherits IP2ObjectResourceBacnetJsonWriter

#Region "Object properties"
        ''' <summary>
        ''' Gets or Sets the IP2SmartSenseObjectResource object.
        ''' </summary>
        Public Shadows Property ObjectToWrite As IP2SmartSenseObjectResource
            Get
                Return DirectCast(MyBase.ObjectToWrite, IP2SmartSenseObjectResource)
            End Get
            Set(ByVal value As IP2SmartSenseObjectResource)
                MyBase.ObjectToWrite = value
            End Set
        End Property
#End Region
#Region "Overriden methods"
        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(IP2SmartSenseObjectResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' CovIncrement needs no check here because it is hidden in the input context.
        ''' </summary>
        Protected Overrides Function ShouldWriteProperty(prop As ObjectProperty) As Boolean
            If MyBase.ShouldWriteProperty(prop) = False Then
                Return False
            End If

            Select Case True
                Case prop Is ObjectToWrite.ObjectUnit
                    ' Units are written only for analog input objects.
                    Return ObjectToWrite.ObjectType = ObjectType.AnalogInput
                Case Else
                    Return True
            End Select
        End Function

        Protected Overrides Sub WriteVirtualPropertiesToJObject(rootNode As Newtonsoft.Json.Linq.JContainer)
            MyBase.WriteVirtualPropertiesToJObject(rootNode)
            ' State texts are added after the base virtual properties.
            WriteStateTexts(rootNode)
        End Sub
        ''' <summary>
        ''' These empty overrides stop the base writer from emitting the key, the object identifier
        ''' and the description in the input request.
        ''' </summary>
        Protected Overrides Sub WriteKeyToJObject(rootNode As Newtonsoft.Json.Linq.JContainer)
            ' Not written for this element
        End Sub
        Protected Overrides Sub WriteObjectIdentifierToJObject(rootNode As Newtonsoft.Json.Linq.JContainer)
            ' Not written for this element
        End Sub
        Protected Overrides Sub WriteDescriptionToJObject(node As JContainer)
            ' Not supported by SmartSense object
        End Sub

        ''' <summary>
        ''' Override the writing method for the multistates text values
        ''' </summary>
        ''' <param name="rootNode">The root Json node</param>
        Private Sub WriteStateTexts(rootNode As Newtonsoft.Json.Linq.JContainer)
            ' Only DiscreteIn inputs carry state texts, and other input types get no "state-text".
            If ObjectToWrite.InputType.Value = SmartSenseInputType.Motion Then
                ' Get and write the list of state texts.
                Dim stateTextArray = GetStateTextArray()
                ' An empty array writes no "state-text" property at all.
                If stateTextArray.Count > 0 Then
                    ' CreatePropertyFromPath must return a JProperty here, otherwise the CType
                    ' conversion throws.
                    Dim stateTextJProp = CType(JsonTools.CreatePropertyFromPath(rootNode, "state-text"), JProperty)
                    stateTextJProp.Value = stateTextArray
                End If
            End If
        End Sub

        ''' <summary>
        ''' Gets the JSon array containing the state texts.
        ''' </summary>
        ''' <returns>The JSon array containing the state texts.</returns>
        Private Function GetStateTextArray() As Newtonsoft.Json.Linq.JArray
            Dim resultArray As New Newtonsoft.Json.Linq.JArray

            ' Dictionary containing the map of the values for the 'value' property of the state-text property and its associated state text.
            ' The key defines the value of the 'value' property of the state-text property and the value defines the state text.
            Const statesUsedByDistributor As Integer = 2
            Dim statesDictionary As New Dictionary(Of Object, String)()
            ' The format's states are read with "Inactive" and "Active" passed to the helper.
            Dim states = EnumStatesHelper.GetStatesFromFormat(ObjectToWrite.ResourceFormat, ObjectToWrite.Project, {"Inactive", "Active"})

            ' At most two states are used, and any extra states from the format are ignored.
            For valueCounter = 0 To statesUsedByDistributor - 1
                ' With fewer than two states, the loop stops early and writes only the states
                ' found.
                If valueCounter >= states.Count Then
                    Exit For
                End If
                ' The key is a Boolean, so counter 0 gives False and counter 1 gives True. The two
                ' keys are always distinct. For example, states "Off","On" give the entries Off
                ' with false and On with true.
                statesDictionary.Add(valueCounter <> 0, states(valueCounter))
            Next

            ' Iterate throught the list of values and get the JObject to add to the result array.
            For Each stateTextEntry In statesDictionary
                Dim stateTextObject As New Newtonsoft.Json.Linq.JObject
                stateTextObject.Add(New Newtonsoft.Json.Linq.JProperty("string", stateTextEntry.Value))
                ' "value" is written as a JSON Boolean, not a number.
                stateTextObject.Add(New Newtonsoft.Json.Linq.JProperty("value", stateTextEntry.Key))

                resultArray.Add(stateTextObject)
            Next

            Return resultArray
        End Function

#End Region
    End Class
End Namespace
