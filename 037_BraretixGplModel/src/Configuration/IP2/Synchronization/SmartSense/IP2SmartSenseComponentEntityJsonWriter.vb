' Serializes SmartSense components to and from JSON by narrowing generic component readers and
' writers to SmartSense types. Each reader or writer shadows its object property with a cast to
' its specific type. It accepts any type assignable to that type, and names the attribute provider
' to use through ObjectAttributeProvider. The ownable-component attribute provider keeps the base
' attributes and maps the Name property to the JSON key "name".
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.Synchronization.SmartSense
    <ObjectAttributeProvider(GetType(IP2SmartSenseComponentEntityJsonAttributeProvider))>
    Public Class IP2SmartSenseComponentEntityJsonReader
        Inherits ComponentJsonReader

#Region "Construction"

        Public Sub New()
        End Sub

#End Region

#Region "Properties"

        ''' <summary>
        ''' The getter casts the base object with CType, which throws InvalidCastException if the
        ''' base holds a different type.
        ''' </summary>
        Public Shadows Property ObjectToRead As SmartSenseComponentEntity
            Get
                Return CType(MyBase.ObjectToRead, SmartSenseComponentEntity)
            End Get

            Set(value As SmartSenseComponentEntity)
                MyBase.ObjectToRead = value
            End Set
        End Property

#End Region

        ''' <summary>
        ''' IsAssignableFrom also accepts subclasses of SmartSenseComponentEntity.
        ''' </summary>
        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(SmartSenseComponentEntity).IsAssignableFrom(objectType)
        End Function
    End Class

    <ObjectAttributeProvider(GetType(IP2SmartSenseComponentEntityJsonAttributeProvider))>
    Public Class IP2SmartSenseComponentEntityJsonWriter
        Inherits ComponentJsonWriter

#Region "Construction"

        Public Sub New()
        End Sub

#End Region

#Region "Properties"

        Public Shadows Property ObjectToWrite As SmartSenseComponentEntity
            Get
                Return CType(MyBase.ObjectToWrite, SmartSenseComponentEntity)
            End Get

            Set(value As SmartSenseComponentEntity)
                MyBase.ObjectToWrite = value
            End Set
        End Property

#End Region

        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(SmartSenseComponentEntity).IsAssignableFrom(objectType)
        End Function
    End Class

    ''' <summary>
    ''' The attribute provider named here is defined at the end of this file and supplies the "name"
    ''' key for Name.
    ''' </summary>
    <ObjectAttributeProvider(GetType(IP2SmartSenseEntityOwnableComponentJsonAttributeProvider))>
    Public Class IP2SmartSenseEntityOwnableComponentJsonWriter
        Inherits ComponentJsonWriter

#Region "Construction"

        Public Sub New()
        End Sub

#End Region

#Region "Properties"

        Public Shadows Property ObjectToWrite As SmartSenseEntityOwnableComponent
            Get
                Return CType(MyBase.ObjectToWrite, SmartSenseEntityOwnableComponent)
            End Get

            Set(value As SmartSenseEntityOwnableComponent)
                MyBase.ObjectToWrite = value
            End Set
        End Property

#End Region

        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(SmartSenseEntityOwnableComponent).IsAssignableFrom(objectType)
        End Function
    End Class

    Public Class IP2SmartSenseEntityOwnableComponentJsonAttributeProvider
        Inherits ComponentJsonAttributeProvider

        Public Overrides Function CanProvide(objectType As Type) As Boolean
            Return GetType(SmartSenseEntityOwnableComponent).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' Base attributes are collected first. The "name" key is added only when the container
        ''' really is a SmartSenseEntityOwnableComponent.
        ''' </summary>
        Public Overrides Sub GetPropertiesAttributes(container As IObjectPropertyContainer, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
            MyBase.GetPropertiesAttributes(container, propertyAttributes)

            Dim entityOwnableComponent = TryCast(container, SmartSenseEntityOwnableComponent)

            If entityOwnableComponent IsNot Nothing Then
                propertyAttributes.AddAttribute(entityOwnableComponent.Name, New JsonPropertyNameAttribute("name"))
            End If
        End Sub
    End Class
End Namespace
