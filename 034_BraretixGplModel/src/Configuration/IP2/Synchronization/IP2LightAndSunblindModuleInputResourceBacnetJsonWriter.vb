' Produces the Bacnet-context JSON for a light and sunblind module input. The base Bacnet writer
' emits the properties that the attribute provider leaves visible in its Bacnet context. This
' class drops an alarm that has no value, then appends a "state-text" array built from the
' BacnetLightSunblindInputSignal enumeration. The GFX writer for this resource registers this
' class for its "WriteBacnet" request.
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.Shared

Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP2.Synchronization
''' <summary>Json writer for a <see cref="IP2BacnetLightAndSunblindModuleInputResource"/> in the Bacnet context of IP2.</summary>
<ObjectAttributeProviderAttribute(GetType(IP2LightAndSunblindModuleInputResourceJsonAttributeProvider), IP2LightAndSunblindModuleInputResourceJsonAttributeProvider.BacnetContext)>
Public Class IP2LightAndSunblindModuleInputResourceBacnetJsonWriter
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

    ''' <summary>
    ''' Accepts the input resource type and any type derived from it.
    ''' </summary>
    Public Overrides Function CanWrite(objectType As Type) As Boolean
        Return GetType(IP2BacnetLightAndSunblindModuleInputResource).IsAssignableFrom(objectType)
    End Function

    Protected Overrides Function ShouldWriteProperty(prop As ObjectProperty) As Boolean
        ' The base filter runs first, so a property it rejects stays out even if this class would
        ' keep it.
        If Not MyBase.ShouldWriteProperty(prop) Then Return False

        ' The alarm is only written when it has a value
        If prop Is ObjectToWrite.AlarmProperty Then Return ObjectToWrite.AlarmProperty.Value IsNot Nothing

        Return True
    End Function

    Protected Overrides Sub WriteVirtualPropertiesToJObject(rootNode As JContainer)
        ' The base virtual properties are written before "state-text" is added to the same root
        ' node.
        MyBase.WriteVirtualPropertiesToJObject(rootNode)
        ' Add the extra property -> state texts !
        Me.WriteStateTexts(rootNode)
    End Sub

    ''' <summary>Write the state text values</summary>
    Private Sub WriteStateTexts(rootNode As JContainer)

        ' state-text
        Dim value As JArray = Me.GetStateTextArray()
        ' CreatePropertyFromPath gives the "state-text" property on rootNode, which then receives
        ' the array as its value. Unlike the LightSunblindInput writer, the array is set here even
        ' when it is empty.
        Dim stateTextElementProperty As JProperty = JsonTools.CreatePropertyFromPath(rootNode, "state-text")
        stateTextElementProperty.Value = value

    End Sub

    ''' <summary>Gets the state text values
    ''' ["on"]
    ''' </summary>
    Private Function GetStateTextArray() As JArray
        Dim stateTextJsonArray As New JArray()

        ' Get the related enum
        Dim inputEnumerationName As String = "BacnetLightSunblindInputSignal"
        Dim inputEnumeration As CustomEnumerations.Enumeration = LightAndSunblindModuleManager.GetLightAndSunblindEnumeration(inputEnumerationName)

        ' A missing enumeration is an error in this context, whereas the LightSunblindInput writer
        ' returns an empty array in the same case.
        If inputEnumeration Is Nothing Then
            Throw New InvalidOperationException($"Cannot retrieve the {"inputEnumeration"} definition (""{inputEnumerationName}"")")
        End If

        inputEnumeration.Members.SortByValue()

        ' Each member contributes only its text, so the array holds plain strings in the order of
        ' the sorted members. For example, members with values 2 and 1 come out as the text of 1
        ' followed by the text of 2.
        For Each item As CustomEnumerations.FixedValueEnumerationMember In inputEnumeration.Members
            stateTextJsonArray.Add(item.TextValue)
        Next

        Return stateTextJsonArray
    End Function

End Class

End Namespace
