' Sets up JSON reading for TagComponent and its subtypes. The attribute provider adds the JSON
' property name "Tag" to the type attributes it gets from its base provider, and the reader takes
' those attributes through ObjectAttributeProvider. The reader's ObjectToRead only adds a typed
' cast over the base value, and a shadowing helper recognizes a tag object by its "Kind" and
' "Data" members.
Imports System.Reflection
Imports Braretix.Shared.Json
Imports Braretix.Shared.ObjectRead
Imports Braretix.Shared.ObjectWrite
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP2.Synchronization
    Public Class TagComponentJsonAttributeProvider
        Inherits ComponentJsonAttributeProvider

        Public Overrides Function CanProvide(objectType As Type) As Boolean
            Return GetType(TagComponent).IsAssignableFrom(objectType)
        End Function

        Public Overrides Sub GetTypeAttributes(objectType As Type, typeAttributes As DynamicAttributeCollection)
            MyBase.GetTypeAttributes(objectType, typeAttributes)
            ' The base attributes are gathered first, and the "Tag" name is added on top of them.
            typeAttributes.AddAttribute(New JsonPropertyNameAttribute("Tag"))
        End Sub
    End Class

    <ObjectAttributeProvider(GetType(TagComponentJsonAttributeProvider))>
    Public Class TagComponentJsonReader
        Inherits ComponentJsonReader

        Public Sub New()
        End Sub

        Public Shadows Property ObjectToRead As TagComponent
            Get
                Return DirectCast(MyBase.ObjectToRead, TagComponent)
            End Get
            Set(value As TagComponent)
                MyBase.ObjectToRead = value
            End Set
        End Property

        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(TagComponent).IsAssignableFrom(objectType)
        End Function

#Region "Reading Helper"
        ''' <summary>
        ''' A JObject indexer returns Nothing for a missing key, so both members must be present;
        ''' being Shared and Shadows, this version is used only when called through this class.
        ''' </summary>
        Protected Shared Shadows Function JsonCanRead(token As JObject) As Boolean
            Return token("Kind") IsNot Nothing AndAlso token("Data") IsNot Nothing
        End Function
#End Region
    End Class
End Namespace
