' Declares an IP2 job error response as a subclass of the BACnet IP error response and sets up how
' it is read from JSON. The class attribute names its reader, and the reader's attribute names the
' provider that sets per-property JSON metadata. The provider applies the base attributes first,
' then hides four inherited properties and renames one.
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Shared.ObjectRead.Json
Imports Braretix.Shared.Properties

Namespace Configuration.IP2

''' <summary>
''' This links the type to its reader, which in turn names the provider, so all three classes belong
''' together.
''' </summary>
<ObjectJsonReader(GetType(IP2JobErrorResponseJsonReader))>
Public Class IP2JobErrorResponse
    Inherits BacnetIPJobErrorResponse

End Class

#Region "Json Serialization"
Public Class IP2JobErrorResponseJsonAttributeProvider
    Inherits ComponentJsonAttributeProvider

#Region "ObjectAttributeProvider"

    Public Overrides Function CanProvide(objectType As System.Type) As Boolean
        Return GetType(IP2JobErrorResponse).IsAssignableFrom(objectType)
    End Function

    Public Overrides Sub GetPropertiesAttributes(container As IObjectPropertyContainer,
                                                 propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
        ' The base attributes are added first, so the additions below come after them for the same
        ' properties.
        MyBase.GetPropertiesAttributes(container,
                                       propertyAttributes)
        ' For any other container, TryCast yields Nothing and only the base attributes apply.
        Dim errorResponse = TryCast(container, IP2JobErrorResponse)
        If errorResponse IsNot Nothing Then
            ' Name, ErrorCode, Status and Details are excluded from JSON. Only ErrorMessage is
            ' read, under the key "message".
            propertyAttributes.AddAttribute(errorResponse.Name, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(errorResponse.ErrorCode, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(errorResponse.Status, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(errorResponse.Details, New JsonVisibleAttribute(False))

            propertyAttributes.AddAttribute(errorResponse.ErrorMessage, New JsonPropertyNameAttribute("message"))
        End If
    End Sub
#End Region
End Class

<ObjectAttributeProvider(GetType(IP2JobErrorResponseJsonAttributeProvider))>
Public Class IP2JobErrorResponseJsonReader
    Inherits ComponentJsonReader

    ''' <summary>
    ''' Overloads shadows the base property by name so callers get the typed object, while the
    ''' setter still stores through the base property.
    ''' </summary>
    Public Overloads Property ObjectToRead As IP2JobErrorResponse
        Get
            ' CType throws if the base reader holds an object of another type.
            Return CType(MyBase.ObjectToRead, IP2JobErrorResponse)
        End Get
        Set(value As IP2JobErrorResponse)
            MyBase.ObjectToRead = value
        End Set
    End Property

    ''' <summary>
    ''' IsAssignableFrom also accepts subclasses of IP2JobErrorResponse.
    ''' </summary>
    Public Overrides Function CanRead(objectType As System.Type) As Boolean
        ' This is the same test as the provider's CanProvide, so any type this reader accepts also
        ' gets the provider's attributes.
        Return GetType(IP2JobErrorResponse).IsAssignableFrom(objectType)
    End Function
End Class
#End Region
End Namespace
