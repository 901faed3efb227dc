' Builds the module-level JSON for a light and sunblind input, describing the module the input
' belongs to rather than the input itself. No ordinary property is written. After the base virtual
' properties, it adds "configured-module-type", taken from the catalogue entry of the owning
' module resource, and "mac-address", the module resource's Number, and it omits the description.
' The input GFX writer uses it for its "WriteLightSunblind" request.
Imports Braretix.Gpl.Model.Configuration.Shared

Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP2.Synchronization
<ObjectAttributeProviderAttribute(GetType(IP2LightAndSunblindModuleInputResourceJsonAttributeProvider))>
Public Class IP2LightAndSunblindModuleInputResourceModuleJsonWriter
    Inherits IPResourceJsonWriter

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

    Protected Overrides Function ShouldWriteProperty(prop As ObjectProperty) As Boolean
        ' Returning False for every property leaves the output to the virtual properties written
        ' below.
        Return False
    End Function

    Protected Overrides Sub WriteVirtualPropertiesToJObject(rootNode As JContainer)
        MyBase.WriteVirtualPropertiesToJObject(rootNode)
        ' Both helpers resolve the owning module resource on their own and throw if it is not an
        ' IP2BacnetLightAndSunblindModuleResource. Writing therefore fails before any module field
        ' is added.
        Me.WriteModuleIdentifierToJObject(rootNode)
        Me.WriteModuleNumberToJObject(rootNode)
    End Sub

    Private Sub WriteModuleIdentifierToJObject(node As JContainer)
        Dim resource As IP2BacnetLightAndSunblindModuleResource = TryCast(ObjectToWrite.GetModuleResource, IP2BacnetLightAndSunblindModuleResource)
        If resource Is Nothing Then Throw New InvalidOperationException($"{ObjectToWrite.Name} needs to be related to a {ResourceManager.GetResourceDisplayName(GetType(IP2BacnetLightAndSunblindModuleResource))} to be written to json")

        ' The module identifier value is looked up in LightAndSunblindModuleManager. An identifier
        ' with no entry raises an error naming the identifier and its value, instead of writing an
        ' empty type.
        Dim moduleInfo As Common.LightAndSunblindModuleInfo = Common.LightAndSunblindModuleManager.GetLightAndSunblindModule(resource.ModuleIdentifier.Value)
        If moduleInfo Is Nothing Then Throw New InvalidOperationException($"Invalid {resource.ModuleIdentifier.DisplayName} ({resource.ModuleIdentifier.Value})")

        JsonTools.WriteElementValueFromPath(node, "configured-module-type", moduleInfo.ModuleType)
    End Sub


    ''' <summary>
    ''' Write the module index to the json
    ''' </summary>
    Private Sub WriteModuleNumberToJObject(node As JContainer)

        Dim resource As IP2BacnetLightAndSunblindModuleResource = TryCast(ObjectToWrite.GetModuleResource, IP2BacnetLightAndSunblindModuleResource)

        If resource Is Nothing Then
            Throw New InvalidOperationException($"{ObjectToWrite.Name} needs to be related to a {ResourceManager.GetResourceDisplayName(GetType(IP2BacnetLightAndSunblindModuleResource))} to be written to json")
        End If

        ' The raw Number value of the module resource goes out as "mac-address" with no offset,
        ' unlike the module writer's key, which adds one to Index.
        JsonTools.WriteElementValueFromPath(node, "mac-address", resource.Number.Value)
    End Sub


    ''' <summary> remove description</summary>
    Protected Overrides Sub WriteDescriptionToJObject(rootNode As JContainer)
        ' Do nothing
    End Sub
End Class
End Namespace
