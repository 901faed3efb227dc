Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.Shared

Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP2.Synchronization
''' <summary>Json writer for a <see cref="IP2BacnetLightAndSunblindModuleInputResource"/> in the Light and Sunblind input context of IP2.</summary>
<ObjectAttributeProviderAttribute(GetType(IP2LightAndSunblindModuleInputResourceJsonAttributeProvider), IP2LightAndSunblindModuleInputResourceJsonAttributeProvider.LightSunblindInputContext)>
Public Class IP2LightAndSunblindModuleInputResourceJsonWriter
    Inherits IP2ObjectResourceBacnetJsonWriter


    ''' <summary>CTOR</summary>
    Public Sub New()
        MyBase.New()
    End Sub


    ''' <summary>Gets the Resource we want to create the json from.</summary>
    Public Shadows Property ObjectToWrite As IP2BacnetLightAndSunblindModuleInputResource
        Get
            Return DirectCast(MyBase.ObjectToWrite, IP2BacnetLightAndSunblindModuleInputResource)
        End Get
        Set(value As IP2BacnetLightAndSunblindModuleInputResource)
            MyBase.ObjectToWrite = value
        End Set
    End Property

    Public Overrides Function CanWrite(objectType As Type) As Boolean
        Return GetType(IP2BacnetLightAndSunblindModuleInputResource).IsAssignableFrom(objectType)
    End Function

    Protected Overrides Sub WriteVirtualPropertiesToJObject(rootNode As JContainer)
        ' Base virtual properties are written first, then state-text.
        MyBase.WriteVirtualPropertiesToJObject(rootNode)
        ' Add the extra property -> state texts !
        Me.WriteStateTexts(rootNode)
    End Sub

    ''' <summary>Writes the key as the input id</summary>
    Protected Overrides Sub WriteKeyToJObject(rootNode As JContainer)
        ' The key is the input id, not a one-based index like the module key.
        JsonTools.WriteElementValueFromPath(rootNode, "key", ObjectToWrite.GetInputId())
    End Sub

    ''' <summary>The object identifier is not written in this context</summary>
    Protected Overrides Sub WriteObjectIdentifierToJObject(rootNode As JContainer)
        ' Do nothing
    End Sub

    ''' <summary>Write the state text values</summary>
    Private Sub WriteStateTexts(rootNode As Newtonsoft.Json.Linq.JContainer)

        ' state-text, only when there are values
        Dim value As Newtonsoft.Json.Linq.JArray = Me.GetStateTextArray()
        ' An empty array leaves state-text out entirely, while the BACnet writer always writes it.
        If value.Count > 0 Then
            Dim stateTextElementProperty As JProperty = JsonTools.CreatePropertyFromPath(rootNode, "state-text")
            stateTextElementProperty.Value = value
        End If

    End Sub

    ''' <summary>Gets the state text values
    ''' [{"string": "on", "value": 1}]
    ''' </summary>
    Private Function GetStateTextArray() As JArray
        Dim stateTextJsonArray As New JArray()

        ' Get the related enum
        Dim InputEnumeration As CustomEnumerations.Enumeration = LightAndSunblindModuleManager.GetLightAndSunblindEnumeration("BacnetLightSunblindInputSignal")

        ' A missing enumeration gives an empty array, so state-text is omitted instead of throwing
        ' as the BACnet writer does.
        If InputEnumeration Is Nothing Then
            Return stateTextJsonArray
        End If

        ' Members are ordered by value before writing, so the array order does not follow
        ' definition order.
        InputEnumeration.Members.SortByValue()

        For Each item As CustomEnumerations.FixedValueEnumerationMember In InputEnumeration.Members
            Dim stateTextItem As New JObject()
            stateTextItem.Add(New JProperty("string", item.TextValue))
            ' CInt rounds a fractional value to the nearest even integer and throws
            ' OverflowException outside the Int32 range.
            stateTextItem.Add(New JProperty("value", CInt(item.NumericValue)))
            stateTextJsonArray.Add(stateTextItem)
        Next

        Return stateTextJsonArray
    End Function

End Class

End Namespace
