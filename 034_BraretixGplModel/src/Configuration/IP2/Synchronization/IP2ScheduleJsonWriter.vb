' Provides JSON reading and writing for BacnetIPDaysOfWeekProperty. The reader and the writer both
' take their property attributes from one shared attribute provider through
' ObjectAttributeProvider. That provider hides the Name property and gives each of the seven day
' properties a lowercase JSON key. The reader and writer only narrow the object type and declare
' what they accept; the actual traversal is inherited from the component base classes.
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.Synchronization
#Region "Days of week"

    Public Class IP2DaysOfWeekPropertyJsonAttributeProvider
        Inherits ComponentJsonAttributeProvider

        ''' <summary>
        ''' Subclasses of the days-of-week property are accepted as well.
        ''' </summary>
        Public Overrides Function CanProvide(ObjectType As Type) As Boolean
            Return GetType(BacnetIPDaysOfWeekProperty).IsAssignableFrom(ObjectType)
        End Function

        Public Overrides Sub GetPropertiesAttributes(container As IObjectPropertyContainer, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
            ' Base attributes are added first, so the entries below are added on top of them.
            MyBase.GetPropertiesAttributes(container, propertyAttributes)

            ' For any other container TryCast yields Nothing and only the base attributes apply.
            Dim propertyContainer As BacnetIPDaysOfWeekProperty = TryCast(container, BacnetIPDaysOfWeekProperty)
            If propertyContainer IsNot Nothing Then
                ' Name is hidden from JSON, so only the seven day flags appear.
                propertyAttributes.AddAttribute(propertyContainer.Name, New JsonVisibleAttribute(False))

                ' Each day maps to its English name in lowercase, from "sunday" through
                ' "saturday".
                propertyAttributes.AddAttribute(propertyContainer.Sunday, New JsonPropertyNameAttribute("sunday"))
                propertyAttributes.AddAttribute(propertyContainer.Monday, New JsonPropertyNameAttribute("monday"))
                propertyAttributes.AddAttribute(propertyContainer.Tuesday, New JsonPropertyNameAttribute("tuesday"))
                propertyAttributes.AddAttribute(propertyContainer.Wednesday, New JsonPropertyNameAttribute("wednesday"))
                propertyAttributes.AddAttribute(propertyContainer.Thursday, New JsonPropertyNameAttribute("thursday"))
                propertyAttributes.AddAttribute(propertyContainer.Friday, New JsonPropertyNameAttribute("friday"))
                propertyAttributes.AddAttribute(propertyContainer.Saturday, New JsonPropertyNameAttribute("saturday"))
            End If
        End Sub
    End Class

    ''' <summary>
    ''' The reader uses the same provider as the writer, so the keys it expects match those written.
    ''' </summary>
    <ObjectAttributeProvider(GetType(IP2DaysOfWeekPropertyJsonAttributeProvider))>
    Public Class IP2DaysOfWeekPropertyJsonReader
        Inherits ComponentJsonReader

        ''' <summary>
        ''' DirectCast throws if the base object is not a days-of-week property.
        ''' </summary>
        Public Overloads Property ObjectToRead As BacnetIPDaysOfWeekProperty
            Get
                Return DirectCast(MyBase.ObjectToRead, BacnetIPDaysOfWeekProperty)
            End Get
            Set(value As BacnetIPDaysOfWeekProperty)
                MyBase.ObjectToRead = value
            End Set
        End Property

        Public Overrides Function CanRead(objectType As System.Type) As Boolean
            Return GetType(BacnetIPDaysOfWeekProperty).IsAssignableFrom(objectType)
        End Function
    End Class

    ''' <summary>
    ''' Shares the attribute provider with the reader so both sides use the same names and
    ''' visibility.
    ''' </summary>
    <ObjectAttributeProvider(GetType(IP2DaysOfWeekPropertyJsonAttributeProvider))>
    Public Class IP2DaysOfWeekPropertyJsonWriter
        Inherits ComponentJsonWriter

        Public Overloads Property ObjectToWrite As BacnetIPDaysOfWeekProperty
            Get
                Return DirectCast(MyBase.ObjectToWrite, BacnetIPDaysOfWeekProperty)
            End Get
            Set(value As BacnetIPDaysOfWeekProperty)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        Public Overrides Function CanWrite(ObjectType As System.Type) As Boolean
            Return GetType(BacnetIPDaysOfWeekProperty).IsAssignableFrom(ObjectType)
        End Function
    End Class


#End Region
End Namespace
