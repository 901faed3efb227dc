' Serialises a light and sunblind module resource itself. The attribute provider renames
' ObjectName, ModuleIdentifier and Number to "name", "configured-module-type" and "mac-address".
' The writer uses those names and replaces the numeric module identifier with the module type text
' from LightAndSunblindModuleManager. It also leaves out the mac address for an unconfigured
' module and adds a one-based "key". The module GFX writer registers this writer for its single
' "Write" request.
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.Shared
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.Synchronization
''' <summary>Json attribute provider for a <see cref="IP2BacnetLightAndSunblindModuleResource"/> in IP2 context.</summary>
Public Class IP2LightAndSunblindModuleResourceJsonAttributeProvider
    Inherits IPResourceJsonAttributeProvider

    ''' <summary>CTOR</summary>
    Public Sub New()
        MyBase.New()
    End Sub

    Public Overrides Function CanProvide(objectType As Type) As Boolean
        Return GetType(IP2BacnetLightAndSunblindModuleResource).IsAssignableFrom(objectType)
    End Function

    Public Overrides Sub GetPropertiesAttributes(container As IObjectPropertyContainer, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
        MyBase.GetPropertiesAttributes(container, propertyAttributes)

        ' Get the resource itself
        Dim resource As IP2BacnetLightAndSunblindModuleResource = TryCast(container, IP2BacnetLightAndSunblindModuleResource)
        ' Any other container type keeps only the base attributes.
        If resource Is Nothing Then Exit Sub

        ' Resource Name
        propertyAttributes.AddAttribute(resource.ObjectName, New JsonPropertyNameAttribute("name"))
        propertyAttributes.AddAttribute(resource.ModuleIdentifier, New JsonPropertyNameAttribute("configured-module-type"))
        propertyAttributes.AddAttribute(resource.Number, New JsonPropertyNameAttribute("mac-address"))
    End Sub
End Class

''' <summary>
''' Links this writer to the provider above, which supplies the renamed JSON property names.
''' </summary>
<ObjectAttributeProviderAttribute(GetType(IP2LightAndSunblindModuleResourceJsonAttributeProvider))>
Public Class IP2LightAndSunblindModuleResourceJsonWriter
    Inherits IPResourceJsonWriter

    ''' <summary>CTOR</summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>Gets the Resource we want to create the json from.</summary>
    Public Shadows Property ObjectToWrite As IP2BacnetLightAndSunblindModuleResource
        Get
            Return DirectCast(MyBase.ObjectToWrite, IP2BacnetLightAndSunblindModuleResource)
        End Get
        Set(value As IP2BacnetLightAndSunblindModuleResource)
            MyBase.ObjectToWrite = value
        End Set
    End Property

    Public Overrides Function CanWrite(objectType As Type) As Boolean
        Return GetType(IP2BacnetLightAndSunblindModuleResource).IsAssignableFrom(objectType)
    End Function

    Protected Overrides Function ShouldWriteProperty(prop As ObjectProperty) As Boolean
        ' The base filter runs first. After it, only Number is conditional: it is omitted when
        ' ModuleIdentifier.Value is -1, which this code treats as an unconfigured module.
        If Not MyBase.ShouldWriteProperty(prop) Then Return False

        ' The mac address is not present if the module is not configured 
        If prop Is ObjectToWrite.Number Then Return ObjectToWrite.ModuleIdentifier.Value <> -1

        Return True
    End Function

    Protected Overrides Sub WritePropertyToJObject(prop As ObjectProperty, node As Newtonsoft.Json.Linq.JContainer)
        ' ModuleIdentifier bypasses the base writer so that its module type text is written
        ' instead of its numeric value.
        If prop Is ObjectToWrite.ModuleIdentifier Then
            Me.WriteModuleIdentifierToJObject(node)
        Else
            MyBase.WritePropertyToJObject(prop, node)
        End If
    End Sub

    ''' <summary>Writes the Module Identifier</summary>
    Private Sub WriteModuleIdentifierToJObject(node As Newtonsoft.Json.Linq.JContainer)
        Dim value As String = String.Empty

        ' Taking the name from the AttributeResolver keeps the JSON key in line with the
        ' provider's "configured-module-type" renaming.
        Dim attrName As String = Me.AttributeResolver.GetJsonPropertyName(ObjectToWrite.ModuleIdentifier)

        Dim moduleInfo As LightAndSunblindModuleInfo = LightAndSunblindModuleManager.GetLightAndSunblindModule(ObjectToWrite.ModuleIdentifier.Value)
        ' When the identifier has no catalogue entry, the empty string set above is written, so
        ' the property is still present in the output.
        If moduleInfo IsNot Nothing Then
            value = moduleInfo.ModuleType
        End If
        JsonTools.WriteElementValueFromPath(node, attrName, value)
    End Sub

    Protected Overrides Sub WriteVirtualPropertiesToJObject(rootNode As Newtonsoft.Json.Linq.JContainer)
        MyBase.WriteVirtualPropertiesToJObject(rootNode)

        ' The key is added after the base virtual properties, on the same root node.
        Me.WriteKeyToJObject(rootNode)
    End Sub

    ''' <summary>Writes the key </summary>
    Private Sub WriteKeyToJObject(node As Newtonsoft.Json.Linq.JContainer)
        ' The key is Index plus one, written as text. For example, Index 0 gives "1" and Index 4
        ' gives "5".
        Dim valueToWrite As String = (ObjectToWrite.Index + 1).ToString
        Dim path As String = "key"
        JsonTools.WriteElementValueFromPath(node, path, valueToWrite)
    End Sub

End Class
End Namespace
