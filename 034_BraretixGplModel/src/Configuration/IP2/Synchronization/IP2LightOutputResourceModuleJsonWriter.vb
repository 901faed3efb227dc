' Writes the module-level JSON for a light output: no ordinary properties and no description, only
' the configured module type and the module number as mac-address. Both values come from the
' light-and-sunblind module the output is related to. The write fails with
' InvalidOperationException when that module or its type lookup is missing.
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.IP2.Bacnet
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Json
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP2.Synchronization

    ''' <summary>
    ''' Class used to write the json for synchronizing the lightOutputObjectResource linked to the relay module resource
    ''' </summary>
    <ObjectAttributeProvider(GetType(IP2LightOutputResourceJsonAttributeProvider))>
    Public Class IP2LightOutputResourceModuleJsonWriter
        Inherits IPResourceJsonWriter

        ''' <summary>
        ''' Typed view over the base ObjectToWrite, read by both module helpers.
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
        ''' Every ordinary property is rejected, so the JSON carries only what the base writes on
        ''' its own plus the two virtual elements below.
        ''' </summary>
        Protected Overrides Function ShouldWriteProperty(ByVal prop As ObjectProperty) As Boolean
            Return False
        End Function

        Protected Overrides Sub WriteVirtualPropertiesToJObject(ByVal rootNode As JContainer)
            MyBase.WriteVirtualPropertiesToJObject(rootNode)
            Me.WriteModuleIdentifierToJObject(rootNode)
            Me.WriteModuleNumberToJObject(rootNode)
        End Sub

        ''' <summary>
        ''' The related module must be a light-and-sunblind module resource; any other module type,
        ''' or no module, stops the write.
        ''' </summary>
        Private Sub WriteModuleIdentifierToJObject(ByVal node As JContainer)

            Dim [module] As IP2BacnetLightAndSunblindModuleResource = TryCast(Me.ObjectToWrite.GetModuleResource(), IP2BacnetLightAndSunblindModuleResource)
            If [module] Is Nothing Then
                Throw New InvalidOperationException(String.Format("{0} needs to be related to a {1} to be written to json", Me.ObjectToWrite.Name, ResourceManager.GetResourceDisplayName(GetType(IP2BacnetLightAndSunblindModuleResource))))
            End If

            ' The identifier is looked up in LightAndSunblindModuleManager to get the module type;
            ' an unknown identifier throws rather than writing an empty value.
            Dim moduleInfo = LightAndSunblindModuleManager.GetLightAndSunblindModule([module].ModuleIdentifier.Value)
            If moduleInfo Is Nothing Then
                Throw New InvalidOperationException(String.Format("Invalid {0} ({1})", [module].ModuleIdentifier.DisplayName, [module].ModuleIdentifier.Value))
            End If

            JsonTools.WriteElementValueFromPath(node, "configured-module-type", moduleInfo.ModuleType)
        End Sub

        ''' <summary>
        ''' Repeats the module check, so this method enforces the same precondition when called on
        ''' its own.
        ''' </summary>
        Private Sub WriteModuleNumberToJObject(ByVal node As JContainer)
            Dim [module] As IP2BacnetLightAndSunblindModuleResource = TryCast(Me.ObjectToWrite.GetModuleResource(), IP2BacnetLightAndSunblindModuleResource)
            If [module] Is Nothing Then
                Throw New InvalidOperationException(String.Format("{0} needs to be related to a {1} to be written to json", Me.ObjectToWrite.Name, ResourceManager.GetResourceDisplayName(GetType(IP2BacnetLightAndSunblindModuleResource))))
            End If

            ' The module number is written under the mac-address key.
            JsonTools.WriteElementValueFromPath(node, "mac-address", [module].Number.Value)
        End Sub

        Protected Overrides Sub WriteDescriptionToJObject(ByVal node As JContainer)
            'Do not write description object
        End Sub
    End Class
End Namespace
