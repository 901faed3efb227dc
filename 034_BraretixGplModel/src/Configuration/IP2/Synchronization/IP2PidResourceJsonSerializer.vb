' Maps IP2BacnetPidResource properties to JSON. The provider hides ObjectUnit and the trend-log
' image, names the COV, PID tuning, deadband, bias, ramp, saturation and reverse-action fields,
' and attaches platform enum maps to both unit properties. The reader intercepts only
' ReverseAction, turning its JSON text into a boolean: "Reverse" gives True and any other text
' gives False. All other properties go to the inherited reader.
Imports Braretix.Shared
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP2.Synchronization
    Public Class IP2PidResourceJsonAttributeProvider
        Inherits IP2ObjectResourceJsonAttributeProvider

        ''' <summary>
        ''' Public text values for ReverseAction; the reader keeps private copies with the same
        ''' text.
        ''' </summary>
        Public Const ReverseJsonValue As String = "Reverse"
        Public Const DirectJsonValue As String = "Direct"

        Public Overrides Function CanProvide(objectType As System.Type) As Boolean
            ' Claims only PID resources and their subclasses.
            Return GetType(IP2BacnetPidResource).IsAssignableFrom(objectType)
        End Function

        Public Overrides Sub GetPropertiesAttributes(container As Properties.IObjectPropertyContainer, propertyAttributes As Properties.DynamicAttributesDictionary(Of Properties.ObjectProperty))
            MyBase.GetPropertiesAttributes(container, propertyAttributes)

            Dim pidResource = TryCast(container, IP2BacnetPidResource)

            If pidResource IsNot Nothing Then

                ' ObjectUnit is hidden, yet it still receives an enum map below.
                propertyAttributes.AddAttribute(pidResource.ObjectUnit, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(pidResource.ReportableTrendLogImage, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(pidResource.BroadcastMode, New JsonPropertyNameAttribute("broadcast-mode"))
                propertyAttributes.AddAttribute(pidResource.CovMinSendTime, New JsonPropertyNameAttribute("cov-min-send-time"))
                propertyAttributes.AddAttribute(pidResource.CovPeriod, New JsonPropertyNameAttribute("cov-max-send-time"))
                propertyAttributes.AddAttribute(pidResource.CovIncrement, New JsonPropertyNameAttribute("cov-increment"))
                propertyAttributes.AddAttribute(pidResource.InputUnit, New JsonPropertyNameAttribute("controlled-variable-units"))
                ' The JSON names differ from the model names, e.g. ProportionalBand is read and
                ' written as "proportional-constant".
                propertyAttributes.AddAttribute(pidResource.ProportionalBand, New JsonPropertyNameAttribute("proportional-constant"))
                propertyAttributes.AddAttribute(pidResource.IntegralTime, New JsonPropertyNameAttribute("integral-constant"))
                propertyAttributes.AddAttribute(pidResource.DerivativeTime, New JsonPropertyNameAttribute("derivative-constant"))
                propertyAttributes.AddAttribute(pidResource.DeadBand, New JsonPropertyNameAttribute("loop-deadband"))
                propertyAttributes.AddAttribute(pidResource.Bias, New JsonPropertyNameAttribute("bias"))
                propertyAttributes.AddAttribute(pidResource.RampTime, New JsonPropertyNameAttribute("ramp-time"))
                propertyAttributes.AddAttribute(pidResource.SaturationTime, New JsonPropertyNameAttribute("saturation-time"))

                ' ReverseAction is a boolean in the model but text in JSON; the reader converts
                ' it.
                propertyAttributes.AddAttribute(pidResource.ReverseAction, New JsonPropertyNameAttribute("reverse-action"))

                propertyAttributes.AddAttribute(pidResource.SaturationLowLimitEnabled, New JsonPropertyNameAttribute("saturation-low-limit-enable"))
                propertyAttributes.AddAttribute(pidResource.SaturationHighLimitEnabled, New JsonPropertyNameAttribute("saturation-high-limit-enable"))

                Dim mapper = pidResource.DevicePlatform.DefaultEnumMemberRepresentationMapper
                propertyAttributes.AddAttribute(pidResource.ObjectUnit, New JsonEnumMemberRepresentationMapAttribute(mapper.GetMap(pidResource.ObjectUnit.ValueType)))
                ' InputUnit, named "controlled-variable-units" above, is mapped through the same
                ' platform mapper as ObjectUnit.
                propertyAttributes.AddAttribute(pidResource.InputUnit, New JsonEnumMemberRepresentationMapAttribute(mapper.GetMap(pidResource.InputUnit.ValueType)))
            End If
        End Sub
    End Class

    <ObjectAttributeProvider(GetType(IP2PidResourceJsonAttributeProvider))>
    Public Class IP2PidResourceBacnetJsonReader
        Inherits IP2ObjectResourceBacnetJsonReader

        ''' <summary>
        ''' Duplicates the provider's public constants, so a change to the JSON text must be made in
        ''' both places.
        ''' </summary>
        Private Const ReverseJsonValue As String = "Reverse"
        Private Const DirectJsonValue As String = "Direct"

        Public Overloads Property ObjectToRead() As IP2BacnetPidResource
            Set(value As IP2BacnetPidResource)
                MyBase.ObjectToRead = value
            End Set
            Get
                Return DirectCast(MyBase.ObjectToRead, IP2BacnetPidResource)
            End Get
        End Property

        Public Overrides Function CanRead(objectType As System.Type) As Boolean
            Return GetType(IP2BacnetPidResource).IsAssignableFrom(objectType)
        End Function

        Protected Overrides Sub ReadPropertyFromJObject(prop As Properties.ObjectProperty, node As JContainer)
            ' Only ReverseAction is handled here; every other property falls through to the base
            ' reader.
            If prop Is ObjectToRead.ReverseAction Then
                ' The lookup uses the provider's name "reverse-action" relative to node, and
                ' ?.Parent yields the property or Nothing.
                Dim enumProperty As JProperty = node.SelectToken(AttributeResolver.GetJsonPropertyName(prop))?.Parent

                If enumProperty IsNot Nothing Then
                    ' Only the exact text "Reverse" gives True; "Direct", "reverse" or any other
                    ' text gives False. A missing property leaves the value unchanged.
                    ObjectToRead.ReverseAction.Value = If(CStr(enumProperty.Value) = ReverseJsonValue, True, False)
                End If
            Else
                ' Non-reverse properties use the inherited reading with the provider's names and
                ' maps.
                MyBase.ReadPropertyFromJObject(prop, node)
            End If
        End Sub
    End Class
End Namespace
