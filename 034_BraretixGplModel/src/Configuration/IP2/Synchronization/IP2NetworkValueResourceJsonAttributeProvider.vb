' Supplies JSON serialization attributes for BACnet network value resources. After the base
' provider's attributes, it hides a fixed set of GFX properties and renames the object name,
' description and policy. It then adds attributes that depend on ProviderContext. In the "Write"
' context, Target, Operation and DefaultValue are hidden. In the "Read" context, they are shown,
' renamed and placed under "url" or "body" paths. A provider built with the parameterless
' constructor has an empty context and gets only the shared attributes.
Imports Braretix.Shared.Properties
Imports System.Reflection
Imports System.Linq.Expressions

Namespace Configuration.IP2.Synchronization
    Public Class IP2NetworkValueResourceJsonAttributeProvider
        Inherits IPResourceJsonAttributeProvider

#Region "Constants"

        ''' <summary>
        ''' These are compared exactly against ProviderContext in GetPropertiesAttributes, and any
        ''' other value selects neither context.
        ''' </summary>
        Public Const ReadContext As String = "Read"
        Public Const WriteContext As String = "Write"

#End Region

#Region " Properties "

        ''' <summary>
        ''' This is set only by the constructors and exposed read-only, so a provider keeps one
        ''' context for its lifetime.
        ''' </summary>
        Private _ProviderContext As String

        Public ReadOnly Property ProviderContext As String
            Get
                Return _ProviderContext
            End Get
        End Property

#End Region

#Region "Constructor"

        Public Sub New()
            ' An empty context matches neither Case below, so only the shared attributes are
            ' added.
            Me.New(String.Empty)
        End Sub

        Public Sub New(providerContext As String)
            _ProviderContext = providerContext
        End Sub

#End Region

#Region "IJsonObjectAttributeProvider Impelmentation"

        Public Overrides Function CanProvide(objectType As Type) As Boolean
            Return GetType(IP2BacnetNetworkValueResource).IsAssignableFrom(objectType)
        End Function

        Public Overrides Sub GetPropertiesAttributes(container As IObjectPropertyContainer, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
            ' Base attributes are added first, so the entries below are layered over them.
            MyBase.GetPropertiesAttributes(container, propertyAttributes)
            ' TryCast gives Nothing for any other container, and then only the base attributes
            ' remain.
            Dim networkValueResource As IP2BacnetNetworkValueResource = TryCast(container, IP2BacnetNetworkValueResource)
            'This should be allways true
            If networkValueResource IsNot Nothing Then
                'Manage hidden GFX properties
                propertyAttributes.AddAttribute(networkValueResource.ControllerSpecific, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(networkValueResource.UseAnyDevices, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(networkValueResource.DeviceDisplayName, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(networkValueResource.DataType, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(networkValueResource.ReadMethod, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(networkValueResource.ConfirmedCov, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(networkValueResource.CovSubscriptionTime, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(networkValueResource.MaxReceiveTime, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(networkValueResource.MinSendTime, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(networkValueResource.CovIncrement, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(networkValueResource.UpdateInterval, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(networkValueResource.ReportableDeviceInstance, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(networkValueResource.ReportableObjectInstance, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(networkValueResource.ReportableProperty, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(networkValueResource.ReportableTimeInterval, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(networkValueResource.ReportableTrendLogImage, New JsonVisibleAttribute(False))
                ' This is the only hidden property checked for Nothing; every other one is passed
                ' as it is.
                If networkValueResource.GenerateTrendLogProperty IsNot Nothing Then
                    propertyAttributes.AddAttribute(networkValueResource.GenerateTrendLogProperty, New JsonVisibleAttribute(False))
                End If

                'Manage Naming Difference
                propertyAttributes.AddAttribute(networkValueResource.ObjectName, New JsonPropertyNameAttribute("local-name"))
                ' In the read context, these names are combined with the "body" path added in
                ' GetReadPropertiesAttributes.
                propertyAttributes.AddAttribute(networkValueResource.ObjectDescription, New JsonPropertyNameAttribute("local-description"))
                propertyAttributes.AddAttribute(networkValueResource.Policy, New JsonPropertyNameAttribute("policy"))

                '----------------------------
                '      Read/Write Context
                '----------------------------
                Select Case ProviderContext
                    ' Write hides Target, Operation and DefaultValue, and Read shows them. There
                    ' is no Case Else, so any other context adds nothing here.
                    Case WriteContext
                        GetWritePropertiesAttributes(networkValueResource, propertyAttributes)
                    Case ReadContext
                        GetReadPropertiesAttributes(networkValueResource, propertyAttributes)
                End Select
            End If
        End Sub

        ''' <summary>
        ''' Gets property attributes specific to write operation
        ''' </summary>
        ''' <param name="resource">Source resource <see cref="IP2BacnetNetworkValueResource"/></param>
        ''' <param name="propertyAttributes">A JsonAttributesColletion used to configure the json serialization</param>
        Private Sub GetWritePropertiesAttributes(resource As IP2BacnetNetworkValueResource, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
            'Hiden by default
            propertyAttributes.AddAttribute(resource.Target, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.Operation, New JsonVisibleAttribute(False))
            ' These are the same three properties that the read context makes visible and renames.
            propertyAttributes.AddAttribute(resource.DefaultValue, New JsonVisibleAttribute(False))

        End Sub

        ''' <summary>
        ''' Gets property attributes specific to read operation.
        ''' </summary>
        ''' <param name="resource">Source resource <see cref="IP2BacnetNetworkValueResource"/></param>
        ''' <param name="propertyAttributes">A JsonAttributesColletion used to configure the json serialization</param>
        Private Sub GetReadPropertiesAttributes(resource As IP2BacnetNetworkValueResource, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
            ' Visibility True is set explicitly for the three properties that the write context
            ' hides.
            propertyAttributes.AddAttribute(resource.Target, New JsonVisibleAttribute(True))
            propertyAttributes.AddAttribute(resource.Operation, New JsonVisibleAttribute(True))
            propertyAttributes.AddAttribute(resource.DefaultValue, New JsonVisibleAttribute(True))
            ' ObjectDescription is checked for Nothing before its visibility is added.
            If (resource.ObjectDescription IsNot Nothing) Then
                propertyAttributes.AddAttribute(resource.ObjectDescription, New JsonVisibleAttribute(True))
            End If

            '--------------------------------------------------------------------------------------
            '  NOTE: As we are not supporting subfield request:
            '      Operation, Target and DefaultValue subfield are visibles and mapped to same jsonProperty 
            '        (accross differents object) so final json representation property will be overwritten, 
            '        as last read json object wins.
            '--------------------------------------------------------------------------------------

            'Manage Naming Difference
            propertyAttributes.AddAttribute(resource.Operation, New JsonPropertyNameAttribute("operation"))
            ' The "key" name is attached to the PropertyIdentifier inside Target.Value, not to
            ' Target itself, so Target.Value must be set when this runs.
            propertyAttributes.AddAttribute(resource.Target.Value.PropertyIdentifier, New JsonPropertyNameAttribute("key"))
            propertyAttributes.AddAttribute(resource.DefaultValue, New JsonPropertyNameAttribute("fallback-value"))

            ' The paths pair with the names set earlier. ObjectName ("local-name"),
            ' ObjectDescription ("local-description") and Policy ("policy") go under "body", while
            ' Target goes under "url".
            propertyAttributes.AddAttribute(resource.ObjectName, New JsonPropertyPathAttribute("body"))
            propertyAttributes.AddAttribute(resource.ObjectDescription, New JsonPropertyPathAttribute("body"))
            propertyAttributes.AddAttribute(resource.Target, New JsonPropertyPathAttribute("url"))
            propertyAttributes.AddAttribute(resource.Policy, New JsonPropertyPathAttribute("body"))
        End Sub

#End Region

    End Class
End Namespace
