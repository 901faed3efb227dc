Imports System.ComponentModel
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Tools

Namespace Properties
    ''' <summary>
    ''' Objects that implements <see cref="IObjectAttributeProvider"></see> are able to handle objects of a given type.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Class, AllowMultiple:=False, Inherited:=True)>
    Public Class ObjectAttributeProviderAttribute
        Inherits Attribute

        Private m_ProviderType As Type
        Public ReadOnly Property ProviderType As Type
            Get
                Return m_ProviderType
            End Get
        End Property

        Public ReadOnly Property HasProvider As Boolean
            Get
                Return m_ProviderType IsNot Nothing
            End Get
        End Property

        Private m_ProviderContext As String
        Public ReadOnly Property ProviderContext As String
            Get
                Return m_ProviderContext
            End Get
        End Property

        Public ReadOnly Property HasProviderContext As Boolean
            Get
                Return Not String.IsNullOrEmpty(m_ProviderContext)
            End Get
        End Property

        ''' <summary>
        ''' An empty context makes HasProviderContext False, so readers and writers create the
        ''' provider with its parameterless constructor.
        ''' </summary>
        Public Sub New(ByVal providerType As Type)
            Me.New(providerType, String.Empty)
        End Sub

        ''' <summary>
        ''' Creates a new <see cref="ObjectAttributeProviderAttribute"></see> for the given providerType.
        ''' </summary>
        ''' <param name="providerType">The type of the runtime objects that will be used as provider.</param>
        ''' <exception cref="ArgumentException"></exception>
        Public Sub New(ByVal providerType As Type, ByVal providerContext As String)
            ' Nothing is accepted and gives an attribute with no provider. Any other type must
            ' implement IObjectAttributeProvider, or the attribute throws ArgumentException when
            ' it is constructed.
            If providerType IsNot Nothing AndAlso Not GetType(IObjectPropertyContainerAttributeProvider).IsAssignableFrom(providerType) Then
                Throw New ArgumentException(String.Format("{0} does not implement {1}", providerType.FullName, NameOf(IObjectPropertyContainerAttributeProvider)), NameOf(providerType))
            End If

            m_ProviderType = providerType
            m_ProviderContext = providerContext
        End Sub
    End Class

    ''' <summary>
    ''' Represents a json attribute resolver (i.e. knowing how to get json attributes of an object's type or property).
    ''' </summary>
    Public Class JsonAttributeResolver

        Inherits AttributeResolver(Of IJsonAttribute)

        ''' <summary>
        ''' Tells if the given property should be browsable in a json representation.
        ''' </summary>
        ''' <param name="prop">The property under test.</param>
        ''' <returns>Trus if the property should be browsable in a json representation, false otherwise.</returns>
        Public Function IsPropertyBrowsable(ByVal prop As ObjectProperty) As Boolean
            ' With no attribute, a property is browsable.
            Dim attr = GetPropertyAttribute(Of JsonBrowsableAttribute)(prop)
            If attr IsNot Nothing Then
                Return attr.Browsable
            End If
            Return True
        End Function

        ''' <summary>
        ''' Tells if the given property should be visible in a json representation (e.g. count towards total index in the json stream.)
        ''' </summary>
        ''' <param name="prop">The property under test.</param>
        ''' <returns>Trus if the property should be visible in a json representation, false otherwise.</returns>
        Public Function IsPropertyVisible(ByVal prop As ObjectProperty) As Boolean
            ' With no attribute, a property is visible.
            Dim attr = GetPropertyAttribute(Of JsonVisibleAttribute)(prop)
            If attr IsNot Nothing Then
                Return attr.Visible
            End If
            Return True
        End Function

        Public Function GetJsonPropertyName(ByVal prop As ObjectProperty) As String
            Dim attr = GetPropertyAttribute(Of JsonPropertyNameAttribute)(prop)
            If attr IsNot Nothing Then
                Return attr.Name
            End If
            Return prop.Name
        End Function

        ''' <summary>
        ''' Precedence is the property's own path attribute, then the owner type's default path,
        ''' then an empty path meaning the root. An explicit path on the property wins over the
        ''' owner default, even when that path is empty.
        ''' </summary>
        Public Function GetJsonPropertyPath(ByVal prop As ObjectProperty) As String
            Dim attr = GetPropertyAttribute(Of JsonPropertyPathAttribute)(prop)
            If attr IsNot Nothing Then
                Return attr.Path
            End If
            If prop.Owner IsNot Nothing Then
                Dim ownerAttr = GetTypeAttribute(Of DefaultJsonPropertyPathAttribute)(prop.Owner.GetType())
                If ownerAttr IsNot Nothing Then
                    Return ownerAttr.Path
                End If
            End If
            Return String.Empty
        End Function

        ''' <summary>
        ''' Path and name are joined with a backslash, e.g. path "a\b" and name "x" give "a\b\x". An
        ''' empty or Nothing path gives just the name.
        ''' </summary>
        Public Function GetJsonPropertyFullName(ByVal prop As ObjectProperty) As String
            Dim path As String = GetJsonPropertyPath(prop)
            Dim name As String = GetJsonPropertyName(prop)
            If Not String.IsNullOrEmpty(path) Then
                Return String.Format("{0}\{1}", path, name)
            Else
                Return name
            End If
        End Function

        ''' <summary>
        ''' With no attribute, a fresh empty map is returned on each call, so changes to it are not
        ''' shared.
        ''' </summary>
        Public Function GetJsonPropertyEnumMemberRepresentationMap(ByVal prop As ObjectProperty) As RepresentationMap
            Dim attr = GetPropertyAttribute(Of JsonEnumMemberRepresentationMapAttribute)(prop)
            If attr IsNot Nothing Then
                Return attr.Map
            End If
            Return New RepresentationMap()
        End Function

        ''' <summary>
        ''' Keyed collections always use AsKeyMap, ignoring both the attribute and the default, so
        ''' element keys appear in the JSON.
        ''' </summary>
        Public Function GetPropertyJsonCollectionRepresentation(ByVal prop As ObjectProperty, ByVal defaultRepresentation As JsonCollectionRepresentation) As JsonCollectionRepresentation
            If TypeOf prop.Value Is IKeyedCollection Then
                Return JsonCollectionRepresentation.AsKeyMap
            Else
                Dim attribute = GetPropertyAttribute(Of JsonCollectionRepresentationAttribute)(prop)
                If attribute IsNot Nothing Then
                    Return attribute.Representation
                Else
                    Return defaultRepresentation
                End If
            End If
        End Function

    End Class

End Namespace
