' Supplies per-property JSON metadata for sunblind output resources. It sets which properties are
' hidden or shown, which JSON names they use, which nested path they sit under and how OutputType
' values are represented. GetPropertiesAttributes first lets the base provider add its attributes.
' It then adds its own only when the container really is an IP2BacnetSunblindOutputResource. The
' readers and writers whose ObjectAttributeProvider points at this type map properties through
' this metadata.
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools
Imports System

Namespace Configuration.IP2.Synchronization
    Public Class IP2SunblindOutputResourceJsonAttributeProvider
        Inherits IPResourceJsonAttributeProvider

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Matches the sunblind output resource type and any subclass.
        ''' </summary>
        Public Overrides Function CanProvide(objectType As Type) As Boolean
            Return GetType(IP2BacnetSunblindOutputResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' Attributes accumulate in propertyAttributes, so one property can carry several of them.
        ''' OutputType, for example, ends up with visibility, a name and an enum map.
        ''' </summary>
        Public Overrides Sub GetPropertiesAttributes(container As IObjectPropertyContainer, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
            MyBase.GetPropertiesAttributes(container, propertyAttributes)

            ' TryCast returns Nothing for any other container, and then only the base attributes
            ' are present.
            Dim sunblinOutput As IP2BacnetSunblindOutputResource = TryCast(container, IP2BacnetSunblindOutputResource)

            If sunblinOutput IsNot Nothing Then
                ' ModuleNumber, OutputNumber, TypeId, ProgrammerName, ModuleIdentifier and
                ' ReportableType are marked not visible. OutputType is explicitly marked visible.
                propertyAttributes.AddAttribute(sunblinOutput.ModuleNumber, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(sunblinOutput.OutputNumber, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(sunblinOutput.OutputType, New JsonVisibleAttribute(True))
                propertyAttributes.AddAttribute(sunblinOutput.TypeId, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(sunblinOutput.ProgrammerName, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(sunblinOutput.ModuleIdentifier, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(sunblinOutput.ReportableType, New JsonVisibleAttribute(False))

                ' Maps properties to hyphenated JSON names; ObjectName, for example, is read and
                ' written as "name".
                propertyAttributes.AddAttribute(sunblinOutput.ObjectName, New JsonPropertyNameAttribute("name"))
                propertyAttributes.AddAttribute(sunblinOutput.OutputType, New JsonPropertyNameAttribute("output-type"))
                propertyAttributes.AddAttribute(sunblinOutput.BootDelay, New JsonPropertyNameAttribute("boot-delay"))

                ' Translation and rotation only attributes.
                propertyAttributes.AddAttribute(sunblinOutput.TranslationDefaultAction, New JsonPropertyNameAttribute("default-value"))
                propertyAttributes.AddAttribute(sunblinOutput.TranslationReverseAction, New JsonPropertyNameAttribute("reverse-action"))
                propertyAttributes.AddAttribute(sunblinOutput.TranslationMinPosition, New JsonPropertyNameAttribute("min-position"))
                propertyAttributes.AddAttribute(sunblinOutput.TranslationMaxPosition, New JsonPropertyNameAttribute("max-position"))
                propertyAttributes.AddAttribute(sunblinOutput.TranslationTime, New JsonPropertyNameAttribute("time"))

                ' Translation and rotation share the names "default-value", "reverse-action",
                ' "min-position", "max-position" and "time". They stay apart only through the path
                ' attributes added below.
                propertyAttributes.AddAttribute(sunblinOutput.RotationDefaultAction, New JsonPropertyNameAttribute("default-value"))
                propertyAttributes.AddAttribute(sunblinOutput.RotationReverseAction, New JsonPropertyNameAttribute("reverse-action"))
                propertyAttributes.AddAttribute(sunblinOutput.RotationMinPosition, New JsonPropertyNameAttribute("min-position"))
                propertyAttributes.AddAttribute(sunblinOutput.RotationMaxPosition, New JsonPropertyNameAttribute("max-position"))
                ' The absolute min and max positions, steps, inter-step delay and ratio exist only
                ' on the rotation side.
                propertyAttributes.AddAttribute(sunblinOutput.RotationRealMinPosition, New JsonPropertyNameAttribute("abs-min-position"))
                propertyAttributes.AddAttribute(sunblinOutput.RotationRealMaxPosition, New JsonPropertyNameAttribute("abs-max-position"))
                propertyAttributes.AddAttribute(sunblinOutput.RotationTime, New JsonPropertyNameAttribute("time"))
                propertyAttributes.AddAttribute(sunblinOutput.RotationSteps, New JsonPropertyNameAttribute("steps"))
                propertyAttributes.AddAttribute(sunblinOutput.RotationStepDelay, New JsonPropertyNameAttribute("inter-step-delay"))
                propertyAttributes.AddAttribute(sunblinOutput.RotationRatio, New JsonPropertyNameAttribute("ratio"))

                ' Places every translation property under the "translation" path. TranslationTime
                ' therefore becomes "time" within translation, while RotationTime becomes "time"
                ' within rotation.
                propertyAttributes.AddAttribute(sunblinOutput.TranslationDefaultAction, New JsonPropertyPathAttribute("translation"))
                propertyAttributes.AddAttribute(sunblinOutput.TranslationReverseAction, New JsonPropertyPathAttribute("translation"))
                propertyAttributes.AddAttribute(sunblinOutput.TranslationMinPosition, New JsonPropertyPathAttribute("translation"))
                propertyAttributes.AddAttribute(sunblinOutput.TranslationMaxPosition, New JsonPropertyPathAttribute("translation"))
                propertyAttributes.AddAttribute(sunblinOutput.TranslationTime, New JsonPropertyPathAttribute("translation"))

                ' Places every rotation property, including the rotation-only ones, under the
                ' "rotation" path.
                propertyAttributes.AddAttribute(sunblinOutput.RotationDefaultAction, New JsonPropertyPathAttribute("rotation"))
                propertyAttributes.AddAttribute(sunblinOutput.RotationReverseAction, New JsonPropertyPathAttribute("rotation"))
                propertyAttributes.AddAttribute(sunblinOutput.RotationMinPosition, New JsonPropertyPathAttribute("rotation"))
                propertyAttributes.AddAttribute(sunblinOutput.RotationMaxPosition, New JsonPropertyPathAttribute("rotation"))
                propertyAttributes.AddAttribute(sunblinOutput.RotationRealMinPosition, New JsonPropertyPathAttribute("rotation"))
                propertyAttributes.AddAttribute(sunblinOutput.RotationRealMaxPosition, New JsonPropertyPathAttribute("rotation"))
                propertyAttributes.AddAttribute(sunblinOutput.RotationTime, New JsonPropertyPathAttribute("rotation"))
                propertyAttributes.AddAttribute(sunblinOutput.RotationSteps, New JsonPropertyPathAttribute("rotation"))
                propertyAttributes.AddAttribute(sunblinOutput.RotationStepDelay, New JsonPropertyPathAttribute("rotation"))
                propertyAttributes.AddAttribute(sunblinOutput.RotationRatio, New JsonPropertyPathAttribute("rotation"))

                ' Get output type representation.
                Dim enumMap As EnumMemberRepresentationMapper = sunblinOutput.DevicePlatform.DefaultEnumMemberRepresentationMapper

                ' Uses the same lookup as IP2SunblindOutputObjectResourceSunblindOutputJsonWriter:
                ' the platform's default mapper, asked for OutputType's value type. Both therefore
                ' use the same map for a given output type.
                propertyAttributes.AddAttribute(sunblinOutput.OutputType, New JsonEnumMemberRepresentationMapAttribute(enumMap.GetMap(sunblinOutput.OutputType.ValueType)))
            End If
        End Sub

    End Class
End Namespace
