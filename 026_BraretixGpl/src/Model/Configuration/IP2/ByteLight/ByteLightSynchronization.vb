' Connects the IP2 ByteLight group resource to JSON reading and attribute handling. While reading
' its configuration, the Gfx reader registers the Bacnet reader for the resource's runtime type
' under the "ReadBacnet" request. The Bacnet reader is tied through its ObjectAttributeProvider
' attribute to the attribute provider, which hides some resource properties from JSON and gives
' others kebab-case names. All three types accept a type when it is IP2ByteLightGroupResource or
' derives from it.
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization
Imports Braretix.Shared.ObjectRead
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq

Namespace Model.Configuration.IP2.ByteLight

#Region "Bacnet reader/attributes provider"

    ''' <summary>
    ''' The attribute names the provider defined below, linking this reader to that provider's
    ''' property visibility and names.
    ''' </summary>
    <ObjectAttributeProvider(GetType(IP2ByteLightGroupResourceJsonAttributeProvider))>
    Public Class IP2ByteLightGroupResourceBacnetJsonReader
        Inherits IP2ObjectResourceBacnetJsonReader

        ''' <summary>
        ''' Shadows the base property with a typed view, and the getter's DirectCast throws if the
        ''' base holds an object of another type.
        ''' </summary>
        Public Shadows Property ObjectToRead As IP2ByteLightGroupResource
            Get
                Return DirectCast(MyBase.ObjectToRead, IP2ByteLightGroupResource)
            End Get
            Set(value As IP2ByteLightGroupResource)
                MyBase.ObjectToRead = value
            End Set
        End Property

        ''' <summary>
        ''' IsAssignableFrom accepts the resource type itself and any subclass of it.
        ''' </summary>
        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(IP2ByteLightGroupResource).IsAssignableFrom(objectType)
        End Function

    End Class

#End Region

#Region "Gfx reader"

    Public Class IP2ByteLightGroupResourceGfxJsonReader
        Inherits IP2GfxConfigurableResourceJsonReader

        Public Shadows Property ObjectToRead As IP2ByteLightGroupResource
            Get
                Return DirectCast(MyBase.ObjectToRead, IP2ByteLightGroupResource)
            End Get
            Set(value As IP2ByteLightGroupResource)
                ' The setter stores the value through the base property, which is typed as
                ' IIP2Resource.
                MyBase.ObjectToRead = DirectCast(value, IIP2Resource)
            End Set
        End Property

        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(IP2ByteLightGroupResource).IsAssignableFrom(objectType)
        End Function

        Protected Overrides Sub ReadConfigration(node As JToken)
            ReadBacnetConfiguration(node)
        End Sub

        Private Sub ReadBacnetConfiguration(node As JToken)
            ' The callback reads ObjectToRead.GetType() when it runs, so ObjectToRead must be set
            ' by then. Registration keys on the runtime type, so a subclass instance registers
            ' under its own type.
            MyBase.ReadRequestConfiguration(node, "ReadBacnet", Sub(readerResolver As ObjectReaderResolver)
                                                                    readerResolver.RegisterObjectReader(ObjectToRead.GetType(), GetType(IP2ByteLightGroupResourceBacnetJsonReader))
                                                                End Sub)

        End Sub

    End Class

#End Region

#Region "Json attribute provider"

    Public Class IP2ByteLightGroupResourceJsonAttributeProvider
        Inherits IP2ObjectResourceJsonAttributeProvider

        Public Overrides Function CanProvide(objectType As Type) As Boolean
            Return GetType(IP2ByteLightGroupResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' Base attributes are applied first and these are added after them; a container that is
        ''' not an IP2ByteLightGroupResource gets only the base attributes.
        ''' </summary>
        Public Overrides Sub GetPropertiesAttributes(container As IObjectPropertyContainer, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
            MyBase.GetPropertiesAttributes(container, propertyAttributes)

            Dim typedContainer As IP2ByteLightGroupResource = TryCast(container, IP2ByteLightGroupResource)

            If typedContainer IsNot Nothing Then
                ' GroupNumber, ChannelNumber and Timeout are hidden from JSON, while the remaining
                ' properties below are given explicit JSON names.
                propertyAttributes.AddAttribute(typedContainer.GroupNumber, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(typedContainer.ChannelNumber, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(typedContainer.Timeout, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(typedContainer.BroadcastMode, New JsonPropertyNameAttribute("broadcast-mode"))
                propertyAttributes.AddAttribute(typedContainer.CovMinSendTime, New JsonPropertyNameAttribute("cov-min-send-time"))
                ' CovPeriod is exposed under the name cov-max-send-time, which does not match the
                ' property's own name.
                propertyAttributes.AddAttribute(typedContainer.CovPeriod, New JsonPropertyNameAttribute("cov-max-send-time"))
                propertyAttributes.AddAttribute(typedContainer.CovIncrement, New JsonPropertyNameAttribute("cov-increment"))
                propertyAttributes.AddAttribute(typedContainer.DefaultValue, New JsonPropertyNameAttribute("default-value"))
                propertyAttributes.AddAttribute(typedContainer.AlarmProperty, New JsonPropertyNameAttribute("alarm"))
            End If

        End Sub

    End Class

#End Region

End Namespace
