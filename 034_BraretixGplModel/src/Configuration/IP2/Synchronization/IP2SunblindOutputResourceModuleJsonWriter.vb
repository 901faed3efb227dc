' Writes the module part of a sunblind output resource for the "WriteLightSunblind" request, using
' no ordinary properties. After the base virtual entries, it adds "configured-module-type" and
' "mac-address". The first comes from the module catalogue through the module's identifier, the
' second from the module's Number. Each step fetches the related module on its own.
' InvalidOperationException is thrown when that module is missing or not an
' IP2BacnetLightAndSunblindModuleResource, and also when LightAndSunblindModuleManager does not
' know its identifier.
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools
Imports Newtonsoft.Json.Linq
Imports System

Namespace Configuration.IP2.Synchronization
    <ObjectAttributeProvider(GetType(IP2SunblindOutputResourceJsonAttributeProvider))>
    Public Class IP2SunblindOutputResourceModuleJsonWriter
        Inherits IPResourceJsonWriter

        Public Sub New()
            MyBase.New()
        End Sub

#Region "Properties"

        ''' <summary>
        ''' Typed view over the base ObjectToWrite; CType throws if an unrelated resource was
        ''' assigned.
        ''' </summary>
        Public Overloads Property ObjectToWrite As IP2BacnetSunblindOutputResource
            Set(value As IP2BacnetSunblindOutputResource)
                MyBase.ObjectToWrite = value
            End Set
            Get
                Return CType(MyBase.ObjectToWrite, IP2BacnetSunblindOutputResource)
            End Get
        End Property

        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(IP2BacnetSunblindOutputResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' Every property is refused, so attribute-driven output is empty and only the virtual
        ''' entries carry data.
        ''' </summary>
        Protected Overrides Function ShouldWriteProperty(prop As ObjectProperty) As Boolean
            ' No attribute write.
            Return False
        End Function

        Protected Overrides Sub WriteVirtualPropertiesToJObject(rootNode As JContainer)
            MyBase.WriteVirtualPropertiesToJObject(rootNode)

            ' Sunblind module.
            WriteModuleIdentifierToJObject(rootNode)

            ' Number.
            WriteModuleNumberToJObject(rootNode)
        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' A missing module and a module of another type both make TryCast return Nothing, and both
        ''' lead to the same exception.
        ''' </summary>
        Private Sub WriteModuleIdentifierToJObject(node As JContainer)
            ' Get the related module.
            Dim relatedModule As IP2BacnetLightAndSunblindModuleResource = TryCast(ObjectToWrite.GetModuleResource(), IP2BacnetLightAndSunblindModuleResource)

            If relatedModule Is Nothing Then
                Throw New InvalidOperationException($"{ObjectToWrite.Name} needs to be related to a {ResourceManager.GetResourceDisplayName(GetType(IP2BacnetLightAndSunblindModuleResource))} to be written to json")
            End If

            ' Get the module info.
            Dim moduleInfo As LightAndSunblindModuleInfo = LightAndSunblindModuleManager.GetLightAndSunblindModule(relatedModule.ModuleIdentifier.Value)

            ' An identifier unknown to the manager yields Nothing. The message then names the
            ' identifier property and its raw value.
            If moduleInfo Is Nothing Then
                Throw New InvalidOperationException($"Invalid {relatedModule.ModuleIdentifier.DisplayName} ({relatedModule.ModuleIdentifier.Value})")
            End If

            ' Writes the catalogue's ModuleType, not the raw ModuleIdentifier value.
            JsonTools.WriteElementValueFromPath(node, "configured-module-type", moduleInfo.ModuleType)
        End Sub

        ''' <summary>
        ''' Does its own lookup and check, so the call order with WriteModuleIdentifierToJObject
        ''' does not matter for correctness. The module's Number value is written as "mac-address".
        ''' </summary>
        Private Sub WriteModuleNumberToJObject(node As JContainer)
            ' Get the related module.
            Dim relatedModule As IP2BacnetLightAndSunblindModuleResource = TryCast(ObjectToWrite.GetModuleResource(), IP2BacnetLightAndSunblindModuleResource)

            If relatedModule Is Nothing Then
                Throw New InvalidOperationException($"{ObjectToWrite.Name} needs to be related to a {ResourceManager.GetResourceDisplayName(GetType(IP2BacnetLightAndSunblindModuleResource))} to be written to json")
            End If

            JsonTools.WriteElementValueFromPath(node, "mac-address", relatedModule.Number.Value)
        End Sub

        ''' <summary>
        ''' This empty override keeps the base description out of the module JSON.
        ''' </summary>
        Protected Overrides Sub WriteDescriptionToJObject(node As JContainer)
            ' No description.
        End Sub

#End Region

    End Class
End Namespace
