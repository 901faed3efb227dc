' Supplies JSON attributes for scene configuration resources. It hides the manager XML, the
' bindings XML and the default scene timeout, and gives six display and timing properties
' hyphenated JSON names. It then sets the visibility of those six according to the context string
' given at construction: Default makes them visible, Store hides them, and any other context adds
' no visibility attribute for them.
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.Synchronization
    Public Class IP2SmartVueSceneConfigurationResourceJsonAttributeProvider
        Inherits IPResourceJsonAttributeProvider

        ''' <summary>
        ''' These context strings are compared against ProviderContext in GetPropertiesAttributes to
        ''' choose the visibility branch.
        ''' </summary>
        Public Const DefaultContext As String = "Default"
        Public Const StoreContext As String = "Store"

        Dim _ProviderContext As String
        Public ReadOnly Property ProviderContext As String
            Get
                Return _ProviderContext
            End Get
        End Property

        Public Sub New()
            ' The parameterless form uses an empty context, which matches neither constant.
            Me.New(String.Empty)
        End Sub

        Public Sub New(providerContext As String)
            _ProviderContext = providerContext
        End Sub

        ''' <inheritdoc />
        Public Overrides Function CanProvide(objectType As System.Type) As Boolean
            Return GetType(IP2SmartVueSceneConfigurationResource).IsAssignableFrom(objectType)
        End Function

        Overrides Sub GetPropertiesAttributes(container As IObjectPropertyContainer, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
            ' The base attributes are added first, and the lines below add further attributes to
            ' the same dictionary.
            MyBase.GetPropertiesAttributes(container, propertyAttributes)

            Dim resource = TryCast(container, IP2SmartVueSceneConfigurationResource)
            ' A container of another type gets only the base attributes.
            If resource Is Nothing Then Exit Sub

            ' These three are hidden in every context.
            propertyAttributes.AddAttribute(resource.ManagerXml, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.BindingsXml, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.DefaultSceneTimeout, New JsonVisibleAttribute(False))

            ' The JSON names apply in every context; only the visibility of these six varies.
            propertyAttributes.AddAttribute(resource.DateTimeFormat, New JsonPropertyNameAttribute("date-time-format"))
            propertyAttributes.AddAttribute(resource.TimeFormat, New JsonPropertyNameAttribute("time-format"))
            propertyAttributes.AddAttribute(resource.DateFormat, New JsonPropertyNameAttribute("date-format"))
            propertyAttributes.AddAttribute(resource.ActivityBacklight, New JsonPropertyNameAttribute("activity-backlight"))
            propertyAttributes.AddAttribute(resource.InactivityBacklight, New JsonPropertyNameAttribute("inactivity-backlight"))
            propertyAttributes.AddAttribute(resource.MotionApplicationType, New JsonPropertyNameAttribute("motion-application-type"))

            ' An unrecognized context matches no case and adds no visibility attribute for the six
            ' properties.
            Select Case ProviderContext
                Case DefaultContext
                    GetDefaultPropertiesAttributes(resource, propertyAttributes)

                Case StoreContext
                    GetStorePropertiesAttributes(resource, propertyAttributes)

            End Select
        End Sub

        Private Sub GetDefaultPropertiesAttributes(resource As IP2SmartVueSceneConfigurationResource, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
            ' The Default context marks all six named properties as visible.
            propertyAttributes.AddAttribute(resource.DateTimeFormat, New JsonVisibleAttribute(True))
            propertyAttributes.AddAttribute(resource.TimeFormat, New JsonVisibleAttribute(True))
            propertyAttributes.AddAttribute(resource.DateFormat, New JsonVisibleAttribute(True))
            propertyAttributes.AddAttribute(resource.ActivityBacklight, New JsonVisibleAttribute(True))
            propertyAttributes.AddAttribute(resource.InactivityBacklight, New JsonVisibleAttribute(True))
            propertyAttributes.AddAttribute(resource.MotionApplicationType, New JsonVisibleAttribute(True))
        End Sub

        Private Sub GetStorePropertiesAttributes(resource As IP2SmartVueSceneConfigurationResource, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
            ' The Store context marks all six named properties as hidden, so they are left out of
            ' stored output.
            propertyAttributes.AddAttribute(resource.DateTimeFormat, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.TimeFormat, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.DateFormat, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.ActivityBacklight, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.InactivityBacklight, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.MotionApplicationType, New JsonVisibleAttribute(False))
        End Sub

    End Class
End Namespace
