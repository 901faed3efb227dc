' Decides, for each property of a light and sunblind module input, whether it appears in JSON and
' under which name. For an input resource, GetPropertiesAttributes first applies a shared set: the
' object name is shown, low-level identifiers are hidden, and the Bacnet fields get hyphenated
' names. It then adds context-specific attributes chosen by the ProviderContext string given to
' the constructor. The two writers of this resource name this provider with
' LightSunblindInputContext or BacnetContext, which hide or show the Bacnet fields respectively.
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.Synchronization

Public Class IP2LightAndSunblindModuleInputResourceJsonAttributeProvider
    Inherits IP2ObjectResourceJsonAttributeProvider

    ''' <summary>
    ''' These context values are matched by the Select Case in GetPropertiesAttributes, and the
    ''' writers pass these constants in their ObjectAttributeProviderAttribute.
    ''' </summary>
    Public Const LightSunblindInputContext As String = "LightSunblindInput"
    Public Const BacnetContext As String = "Bacnet"

    Private _ProviderContext As String


    Public ReadOnly Property ProviderContext As String
        Get
            Return Me._ProviderContext
        End Get
    End Property

    ''' <summary>CTOR</summary>
    Public Sub New()
        ' With an empty context neither case matches, so only the base and shared attributes are
        ' applied.
        Me.New(String.Empty)
    End Sub

    ''' <summary>CTOR</summary>
    Public Sub New(providerContext As String)
        Me._ProviderContext = providerContext
    End Sub

    Public Overrides Function CanProvide(objectType As Type) As Boolean
        Return GetType(IP2BacnetLightAndSunblindModuleInputResource).IsAssignableFrom(objectType)
    End Function

    Public Overrides Sub GetPropertiesAttributes(container As IObjectPropertyContainer, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))

        MyBase.GetPropertiesAttributes(container, propertyAttributes)

        ' A container of any other type gets only the base attributes, because everything below is
        ' skipped when the cast yields Nothing.
        Dim resource As IP2BacnetLightAndSunblindModuleInputResource = TryCast(container, IP2BacnetLightAndSunblindModuleInputResource)

        If resource IsNot Nothing Then


            ' Sending the name as ObjectName
            propertyAttributes.AddAttribute(resource.ObjectName, New JsonVisibleAttribute(True))

            ' Low level, should be ignored
            propertyAttributes.AddAttribute(resource.ModuleNumber, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.InputNumber, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.TypeId, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.ProgrammerName, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.ModuleIdentifier, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.ReportableType, New JsonVisibleAttribute(False))

            ' Shared attributes 
            propertyAttributes.AddAttribute(resource.BroadcastMode, New JsonPropertyNameAttribute("broadcast-mode"))
            propertyAttributes.AddAttribute(resource.CovMinSendTime, New JsonPropertyNameAttribute("cov-min-send-time"))
            ' CovPeriod is published under the name "cov-max-send-time", not under a name derived
            ' from the property.
            propertyAttributes.AddAttribute(resource.CovPeriod, New JsonPropertyNameAttribute("cov-max-send-time"))
            propertyAttributes.AddAttribute(resource.AlarmProperty, New JsonPropertyNameAttribute("alarm"))

            ' Any context other than the two constants adds nothing beyond the shared attributes.
            Select Case Me.ProviderContext
                Case LightSunblindInputContext
                    Me.GetLightSunblindInputPropertiesAttributes(resource, propertyAttributes)

                Case BacnetContext
                    Me.GetBacnetPropertiesAttributes(resource, propertyAttributes)
            End Select
        End If
    End Sub

    ''' <summary> Get the Properties Attributes for Light and sunblind Input Json context</summary>
    Private Sub GetLightSunblindInputPropertiesAttributes(resource As IP2BacnetLightAndSunblindModuleInputResource, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
        ' Bacnet attributes Hiding
        propertyAttributes.AddAttribute(resource.BroadcastMode, New JsonVisibleAttribute(False))
        ' In the input context, the four Bacnet fields named above are hidden again, so each of
        ' them gets both a name attribute and a visibility attribute, in that order.
        propertyAttributes.AddAttribute(resource.CovMinSendTime, New JsonVisibleAttribute(False))
        propertyAttributes.AddAttribute(resource.CovPeriod, New JsonVisibleAttribute(False))
        propertyAttributes.AddAttribute(resource.AlarmProperty, New JsonVisibleAttribute(False))

        ' Special overide for the object name !
        propertyAttributes.AddAttribute(resource.ObjectName, New JsonPropertyNameAttribute("name"))

    End Sub

    ''' <summary>Get the Properties Attributes for Bacnet Json context</summary>
    Private Sub GetBacnetPropertiesAttributes(resource As IP2BacnetLightAndSunblindModuleInputResource, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
        ' Bacnet attributes visible
        propertyAttributes.AddAttribute(resource.BroadcastMode, New JsonVisibleAttribute(True))
        ' In the Bacnet context the same four fields are marked visible. ObjectName keeps its
        ' default naming, since no name attribute is added for it in this context.
        propertyAttributes.AddAttribute(resource.CovMinSendTime, New JsonVisibleAttribute(True))
        propertyAttributes.AddAttribute(resource.CovPeriod, New JsonVisibleAttribute(True))
        propertyAttributes.AddAttribute(resource.AlarmProperty, New JsonVisibleAttribute(True))

    End Sub

End Class


End Namespace
