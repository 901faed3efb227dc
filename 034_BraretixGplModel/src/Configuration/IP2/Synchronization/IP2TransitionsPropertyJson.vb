' Serializes a BACnet IP transitions property, which holds three flags, through the shared
' component JSON machinery. The provider hides Name and renames the flags to "to-off-normal",
' "to-normal" and "to-fault". The reader and writer add nothing of their own: each only declares
' its supported type and gives typed access to the object, so all property handling comes from the
' base classes using the provider's attributes.
Option Strict On
Option Infer Off

Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json

Namespace Configuration.IP2.Synchronization
    Public Class IP2TransitionsPropertyJsonAttributeProvider
        Inherits ComponentJsonAttributeProvider

        Public Overrides Function CanProvide(objectType As System.Type) As Boolean
            Return GetType(BacnetIPTransitionsProperty).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' The base attributes are added first, and these entries are then added for the
        ''' transitions container.
        ''' </summary>
        Public Overrides Sub GetPropertiesAttributes(container As Braretix.Shared.Properties.IObjectPropertyContainer, propertyAttributes As Braretix.Shared.Properties.DynamicAttributesDictionary(Of Braretix.Shared.Properties.ObjectProperty))
            MyBase.GetPropertiesAttributes(container, propertyAttributes)

            Dim transitionsProperty As BacnetIPTransitionsProperty = TryCast(container, BacnetIPTransitionsProperty)

            If transitionsProperty IsNot Nothing Then
                ' Name is hidden, so only the three flags appear in JSON.
                propertyAttributes.AddAttribute(transitionsProperty.Name, New JsonVisibleAttribute(visible:=False))
                propertyAttributes.AddAttribute(transitionsProperty.ToOffNormal, New JsonPropertyNameAttribute("to-off-normal"))
                propertyAttributes.AddAttribute(transitionsProperty.ToNormal, New JsonPropertyNameAttribute("to-normal"))
                propertyAttributes.AddAttribute(transitionsProperty.ToFault, New JsonPropertyNameAttribute("to-fault"))
            End If
        End Sub

    End Class

    <ObjectAttributeProviderAttribute(GetType(IP2TransitionsPropertyJsonAttributeProvider))>
    Public Class IP2TransitionsPropertyJsonReader
        Inherits ComponentJsonReader

        ''' <summary>
        ''' Narrows the base ObjectToRead to the transitions type. The cast fails if a different
        ''' object was assigned through the base property.
        ''' </summary>
        Public Overloads Property ObjectToRead As BacnetIPTransitionsProperty
            Get
                Return DirectCast(MyBase.ObjectToRead, BacnetIPTransitionsProperty)
            End Get
            Set(value As BacnetIPTransitionsProperty)
                MyBase.ObjectToRead = value
            End Set
        End Property

        Public Overrides Function CanRead(objectType As System.Type) As Boolean
            Return GetType(BacnetIPTransitionsProperty).IsAssignableFrom(objectType)
        End Function

    End Class

    <ObjectAttributeProviderAttribute(GetType(IP2TransitionsPropertyJsonAttributeProvider))>
    Public Class IP2TransitionsPropertyJsonWriter
        Inherits ComponentJsonWriter

        ''' <summary>
        ''' Same narrowing for the writer, using the same provider and so the same JSON names.
        ''' </summary>
        Public Overloads Property ObjectToWrite As BacnetIPTransitionsProperty
            Get
                Return DirectCast(MyBase.ObjectToWrite, BacnetIPTransitionsProperty)
            End Get
            Set(value As BacnetIPTransitionsProperty)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        Public Overrides Function CanWrite(objectType As System.Type) As Boolean
            Return GetType(BacnetIPTransitionsProperty).IsAssignableFrom(objectType)
        End Function
    End Class

End Namespace
