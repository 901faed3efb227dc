' Supplies per-property JSON attributes for light output resources: whether each property appears
' in the JSON, the key it is written under, and enum value maps for units and output type.
' GetPropertiesAttributes first lets the base provider add its attributes, then adds the settings
' shared by every context. Last, it branches on the context string fixed at construction, so one
' class serves both light output writers. The light-output context shows the lighting settings and
' hides the COV, broadcast and alarm settings; the BACnet context does the reverse.
Imports Braretix.Gpl.Model.Configuration.IP2.Bacnet
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools

Namespace Configuration.IP2.Synchronization

    Public Class IP2LightOutputResourceJsonAttributeProvider
        Inherits IP2ObjectResourceJsonAttributeProvider

        ''' <summary>
        ''' Context value that selects the light-output visibility set;
        ''' IP2LightOutputResourceJsonWriter passes it in its ObjectAttributeProvider attribute.
        ''' </summary>
        Public Const LightOutputContext As String = "LightOutput"
        ''' <summary>
        ''' Context value that selects the BACnet visibility set;
        ''' IP2LightOutputResourceBacnetJsonWriter passes it the same way.
        ''' </summary>
        Public Const BacnetContext As String = "Bacnet"

        ''' <summary>
        ''' The parameterless form uses an empty context, which matches neither Case in
        ''' GetPropertiesAttributes, so only the shared attributes are added.
        ''' </summary>
        Public Sub New()
            Me.New(String.Empty)
        End Sub

        ''' <summary>
        ''' The context is stored once and never changed, so an instance always yields the same
        ''' attribute set.
        ''' </summary>
        Public Sub New(ByVal providerContext As String)
            Me._ProviderContext = providerContext
        End Sub

        ''' <summary>
        ''' Accepts IP2BacnetLightOutputResource and any type derived from it.
        ''' </summary>
        Public Overrides Function CanProvide(ByVal objectType As Type) As Boolean
            Return GetType(IP2BacnetLightOutputResource).IsAssignableFrom(objectType)
        End Function

        Private _ProviderContext As String
        Public ReadOnly Property ProviderContext() As String
            Get
                Return Me._ProviderContext
            End Get
        End Property

        Public Overrides Sub GetPropertiesAttributes(ByVal container As Braretix.Shared.Properties.IObjectPropertyContainer, ByVal propertyAttributes As Braretix.Shared.Properties.DynamicAttributesDictionary(Of Braretix.Shared.Properties.ObjectProperty))
            ' Base attributes go in first; the calls below add to the same dictionary afterwards,
            ' sometimes for the same properties.
            MyBase.GetPropertiesAttributes(container, propertyAttributes)

            ' A container of any other type leaves the dictionary with only the base attributes.
            Dim resource As IP2BacnetLightOutputResource = TryCast(container, IP2BacnetLightOutputResource)
            If resource IsNot Nothing Then

                ' Identity and module bookkeeping: only the object name is shown, while number,
                ' type, programmer and module fields are hidden in every context.
                propertyAttributes.AddAttribute(resource.ObjectName, New JsonVisibleAttribute(True))
                propertyAttributes.AddAttribute(resource.ModuleNumber, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(resource.OutputNumber, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(resource.TypeId, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(resource.ProgrammerName, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(resource.ModuleIdentifier, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(resource.ReportableType, New JsonVisibleAttribute(False))

                ' DefaultAction and ObjectUnit are shown in every context; ReverseAction is
                ' hidden.
                propertyAttributes.AddAttribute(resource.DefaultAction, New JsonVisibleAttribute(True))
                propertyAttributes.AddAttribute(resource.ReverseAction, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(resource.ObjectUnit, New JsonVisibleAttribute(True))

                ' Writers read these keys through AttributeResolver.GetJsonPropertyName. Note that
                ' FadeTime goes out as dimming-time, DefaultAction as default-value and CovPeriod
                ' as cov-max-send-time.
                propertyAttributes.AddAttribute(resource.OutputType, New JsonPropertyNameAttribute("output-type"))
                propertyAttributes.AddAttribute(resource.ColorManagement, New JsonPropertyNameAttribute("color-management"))
                propertyAttributes.AddAttribute(resource.DimmingManagement, New JsonPropertyNameAttribute("dimming-management"))
                propertyAttributes.AddAttribute(resource.FadeTime, New JsonPropertyNameAttribute("dimming-time"))
                propertyAttributes.AddAttribute(resource.DefaultAction, New JsonPropertyNameAttribute("default-value"))
                propertyAttributes.AddAttribute(resource.BroadcastMode, New JsonPropertyNameAttribute("broadcast-mode"))
                propertyAttributes.AddAttribute(resource.CovMinSendTime, New JsonPropertyNameAttribute("cov-min-send-time"))
                propertyAttributes.AddAttribute(resource.CovPeriod, New JsonPropertyNameAttribute("cov-max-send-time"))
                propertyAttributes.AddAttribute(resource.CovIncrement, New JsonPropertyNameAttribute("cov-increment"))
                propertyAttributes.AddAttribute(resource.ObjectUnit, New JsonPropertyNameAttribute("units"))
                propertyAttributes.AddAttribute(resource.AlarmProperty, New JsonPropertyNameAttribute("alarm"))

                ' Enum maps come from the resource's device platform, so ObjectUnit and OutputType
                ' values are written in that platform's representation of each enum member.
                Dim mapper = resource.DevicePlatform.DefaultEnumMemberRepresentationMapper
                propertyAttributes.AddAttribute(resource.ObjectUnit, New JsonEnumMemberRepresentationMapAttribute(mapper.GetMap(resource.ObjectUnit.ValueType)))
                propertyAttributes.AddAttribute(resource.OutputType, New JsonEnumMemberRepresentationMapAttribute(mapper.GetMap(resource.OutputType.ValueType)))

                ' Context-specific visibility comes last; any context other than the two constants
                ' adds nothing here.
                Select Case Me.ProviderContext
                    Case LightOutputContext
                        Me.GetLightOutputPropertiesAttributes(resource, propertyAttributes)
                    Case BacnetContext
                        Me.GetBacnetPropertiesAttributes(resource, propertyAttributes)
                End Select
            End If
        End Sub

        ''' <summary>
        ''' Light-output view: lighting settings are visible, and broadcast, COV and alarm settings
        ''' are hidden.
        ''' </summary>
        Private Sub GetLightOutputPropertiesAttributes(ByVal resource As IP2BacnetLightOutputResource, ByVal propertyAttributes As Braretix.Shared.Properties.DynamicAttributesDictionary(Of Braretix.Shared.Properties.ObjectProperty))
            propertyAttributes.AddAttribute(resource.OutputType, New JsonVisibleAttribute(True))
            propertyAttributes.AddAttribute(resource.ColorManagement, New JsonVisibleAttribute(True))
            propertyAttributes.AddAttribute(resource.DimmingManagement, New JsonVisibleAttribute(True))
            propertyAttributes.AddAttribute(resource.FadeTime, New JsonVisibleAttribute(True))

            propertyAttributes.AddAttribute(resource.BroadcastMode, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.CovMinSendTime, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.CovPeriod, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.CovIncrement, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.AlarmProperty, New JsonVisibleAttribute(False))

            ' Only this context gives ObjectName a key name; the BACnet context adds none for it.
            propertyAttributes.AddAttribute(resource.ObjectName, New JsonPropertyNameAttribute("name"))
        End Sub

        ''' <summary>
        ''' BACnet view, the mirror image of the light-output view: lighting settings are hidden,
        ''' and broadcast, COV and alarm settings are visible.
        ''' </summary>
        Private Sub GetBacnetPropertiesAttributes(ByVal resource As IP2BacnetLightOutputResource, ByVal propertyAttributes As Braretix.Shared.Properties.DynamicAttributesDictionary(Of Braretix.Shared.Properties.ObjectProperty))
            propertyAttributes.AddAttribute(resource.OutputType, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.ColorManagement, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.DimmingManagement, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.FadeTime, New JsonVisibleAttribute(False))

            propertyAttributes.AddAttribute(resource.BroadcastMode, New JsonVisibleAttribute(True))
            propertyAttributes.AddAttribute(resource.CovMinSendTime, New JsonVisibleAttribute(True))
            propertyAttributes.AddAttribute(resource.CovPeriod, New JsonVisibleAttribute(True))
            propertyAttributes.AddAttribute(resource.CovIncrement, New JsonVisibleAttribute(True))
            propertyAttributes.AddAttribute(resource.AlarmProperty, New JsonVisibleAttribute(True))
        End Sub

    End Class

End Namespace
