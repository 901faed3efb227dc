Imports System
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.Synchronization
    ''' <summary>
    ''' Represents a <see cref="BacnetIPLimitsProperty"/> attribute provider.
    ''' </summary>
    Public Class IP2LimitsPropertyJsonAttributeProvider
        Inherits ComponentJsonAttributeProvider

        ''' <summary>
        ''' Initializes a new instance of <see cref="IP2LimitsPropertyJsonAttributeProvider"/> class.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Determines whether or not the provider can provide information for the given <see cref="Type"/>.
        ''' </summary>
        ''' <param name="objectType">The <see cref="Type"/> of the object.</param>
        ''' <returns>True if the provider can provide information about this type of object; otherwise, false.</returns>
        Public Overrides Function CanProvide(ByVal objectType As Type) As Boolean
            ' Subclasses of BacnetIPLimitsProperty are accepted too.
            Return GetType(BacnetIPLimitsProperty).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' Gets the attributes for the properties of the given <see cref="IObjectPropertyContainer"/>.
        ''' </summary>
        ''' <param name="container">The <see cref="IObjectPropertyContainer"/> for which to retrieve the property attributes.</param>
        ''' <param name="propertyAttributes">The <see cref="DynamicAttributesDictionary(Of ObjectProperty)">attributes dictionary</see> to fill.</param>
        Public Overrides Sub GetPropertiesAttributes(ByVal container As IObjectPropertyContainer, ByVal propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
            ' Runs before the entries below, so they are added after whatever the base provider
            ' set.
            MyBase.GetPropertiesAttributes(container, propertyAttributes)

            Dim limits = TryCast(container, BacnetIPLimitsProperty)
            If limits Is Nothing Then Return

            ' Name never appears in the JSON.
            propertyAttributes.AddAttribute(limits.Name, New JsonVisibleAttribute(False))
            ' HighLimit and LowLimit are written under "-enable" keys, so match the JSON by these
            ' keys rather than by the property names.
            propertyAttributes.AddAttribute(limits.HighLimit, New JsonPropertyNameAttribute("high-limit-enable"))
            propertyAttributes.AddAttribute(limits.LowLimit, New JsonPropertyNameAttribute("low-limit-enable"))
        End Sub
    End Class

    ''' <summary>
    ''' Represents a <see cref="BacnetIPLimitsProperty"/> json reader.
    ''' </summary>
    <ObjectAttributeProvider(GetType(IP2LimitsPropertyJsonAttributeProvider))>
    Public Class IP2LimitsPropertyJsonReader
        Inherits ComponentJsonReader

        ''' <summary>
        ''' Gets or sets the object to read.
        ''' </summary>
        Public Shadows Property ObjectToRead() As BacnetIPLimitsProperty
            Get
                ' DirectCast throws InvalidCastException if the base holds another type.
                Return DirectCast(MyBase.ObjectToRead, BacnetIPLimitsProperty)
            End Get
            Set(value As BacnetIPLimitsProperty)
                MyBase.ObjectToRead = value
            End Set
        End Property

        ''' <summary>
        ''' Reader and writer add no rules of their own. Which properties appear, and under what
        ''' key, comes only from the provider named in their attribute.
        ''' </summary>
        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(BacnetIPLimitsProperty).IsAssignableFrom(objectType)
        End Function
    End Class

    ''' <summary>
    ''' Represents a <see cref="BacnetIPLimitsProperty"/> json writer.
    ''' </summary>
    <ObjectAttributeProvider(GetType(IP2LimitsPropertyJsonAttributeProvider))>
    Public Class IP2LimitsPropertyJsonWriter
        Inherits ComponentJsonWriter

        ''' <summary>
        ''' Gets or sets the object to write.
        ''' </summary>
        Public Shadows Property ObjectToWrite() As BacnetIPLimitsProperty
            Get
                Return DirectCast(MyBase.ObjectToWrite, BacnetIPLimitsProperty)
            End Get
            Set(value As BacnetIPLimitsProperty)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(BacnetIPLimitsProperty).IsAssignableFrom(objectType)
        End Function
    End Class

End Namespace
