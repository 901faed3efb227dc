' Reads a light and sunblind module resource from JSON, handling the module identifier separately
' from the base property pass. ReadPropertiesFromJObject reads the identifier first, and the base
' pass then runs over the other properties. During that pass, ShouldReadProperty blocks a second
' read of the identifier through m_ModuleIdentifierWasRead and reads Number only once the
' identifier is no longer -1. The JSON holds the identifier as a module type string, which is
' mapped to an id through the modules supported on the resource's device platform.
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Shapes.Properties
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP2.Synchronization

    ''' <summary>
    ''' Ip2 light sunblind resource module json reader for gfx synchronization. It uses a synchronizer JSON attribute provider.
    ''' </summary>
    <ObjectAttributeProvider(GetType(IP2LightAndSunblindModuleResourceJsonAttributeProvider))>
    Public Class IP2LightAndSunblindModuleResourceJsonReader
        Inherits IPResourceJsonReader

#Region "Properties"
        ''' <summary>
        ''' Light and sunblind module to read
        ''' </summary>
        Public Shadows Property ObjectToRead As IP2BacnetLightAndSunblindModuleResource
            Get
                Return DirectCast(MyBase.ObjectToRead, IP2BacnetLightAndSunblindModuleResource)
            End Get
            Set(value As IP2BacnetLightAndSunblindModuleResource)
                MyBase.ObjectToRead = value
            End Set
        End Property
#End Region

        ''' <summary>
        ''' Set after the first identifier read, even when the JSON lacks it or no module matches,
        ''' so the base pass never reads it again on this reader instance.
        ''' </summary>
        Private m_ModuleIdentifierWasRead As Boolean = False

        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(IP2BacnetLightAndSunblindModuleResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' Reads the module identifier first
        ''' </summary>
        ''' <param name="node">The container to read from</param>
        Protected Overrides Sub ReadPropertiesFromJObject(node As JContainer)
            ' The identifier must be settled before the base pass, because whether Number is read
            ' depends on its value.
            TryReadPropertyFromJObject(ObjectToRead.ModuleIdentifier, node)
            MyBase.ReadPropertiesFromJObject(node)
        End Sub

        ''' <summary>
        ''' We should read the module identifier only once.
        ''' </summary>
        ''' <param name="prop">The object property</param>
        ''' <returns></returns>
        Protected Overrides Function ShouldReadProperty(prop As ObjectProperty) As Boolean
            ' Exclusions from the base reader always win over the cases below.
            If Not MyBase.ShouldReadProperty(prop) Then
                Return False
            End If

            Select Case True
                Case prop Is ObjectToRead.ModuleIdentifier
                    Return Not m_ModuleIdentifierWasRead
                ' Example: when the type string matches no supported module, the identifier keeps
                ' its prior value, and if that is -1 then Number is skipped.
                Case prop Is ObjectToRead.Number
                    'Number should only be read when module is defined
                    Return ObjectToRead.ModuleIdentifier.Value <> -1
            End Select

            Return True
        End Function

        Protected Overrides Sub ReadPropertyFromJObject(prop As ObjectProperty, node As JContainer)
            Select Case True
                Case prop Is ObjectToRead.ModuleIdentifier
                    ' The identifier needs a string-to-id mapping rather than the base direct
                    ' value read.
                    ReadModuleIdentifierFromJObject(node)
                Case Else
                    MyBase.ReadPropertyFromJObject(prop, node)
            End Select
        End Sub

        Private Sub ReadModuleIdentifierFromJObject(node As JContainer)
            Dim statePropertyName As String = AttributeResolver.GetJsonPropertyName(ObjectToRead.ModuleIdentifier)

            Dim valueAsString As String = String.Empty

            ' When the property is absent, the identifier keeps its current value.
            If JsonTools.ReadIfAvailable(node, statePropertyName, valueAsString) Then

                ' The search is linear and the first module whose ModuleType equals the string
                ' wins, while no match leaves the identifier unchanged.
                For Each moduleInfo As LightAndSunblindModuleInfo In LightAndSunblindModuleManager.GetSupportedLightAndSunblindModules(ObjectToRead.DevicePlatform)
                    If moduleInfo.ModuleType = valueAsString Then

                        ObjectToRead.ModuleIdentifier.FastSetValue(moduleInfo.Identifier)

                        Exit For
                    End If
                Next
            End If

            ' Marked as read whatever the outcome, so ShouldReadProperty rejects the identifier
            ' afterwards.
            m_ModuleIdentifierWasRead = True

        End Sub

    End Class

End Namespace
