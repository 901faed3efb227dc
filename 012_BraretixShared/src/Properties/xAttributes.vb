' Provides attribute lookup and the attribute classes used by the property, JSON and XML
' serialization code. AttributeResolver(Of TAttribute) answers type and property queries from two
' sources. The first is external dictionaries filled at run time, which only accept attribute
' types assignable to TAttribute. The second is attributes found by reflection on a type, or by
' the ObjectProperty itself for properties. AttributeResolutionMethod flags choose which sources
' are consulted, and an external entry, when present, takes priority. The remaining classes are
' single-value attributes; several expose their flag through IBooleanAttribute or mark themselves
' with IJsonAttribute or IXmlAttribute.
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Expressions
Imports Braretix.Shared.Tools
Imports System.Reflection


Namespace Properties
  ' ATTRIBUTES RESOLUTION ==============================================================================================================
  ' ====================================================================================================================================

  Public Class AttributeResolver(Of TAttribute)


    '--- Properties ------------------------------------------
    Private _TypeExternalAttributes As DynamicAttributesDictionary(Of Type)
    Private _PropertyExternalAttributes As DynamicAttributesDictionary(Of ObjectProperty)
    'OPTIMISATION utiliser des dictionnaries pour conserver les informations de cache (Attributes Memberinfo=>Values)
    Private Shared _CachedTypeStaticAttributes As Dictionary(Of Type, Object()) = New Dictionary(Of Type, Object())

    Public ReadOnly Property TypeExternalAttributes() As DynamicAttributesDictionary(Of Type)
      Get
        Return Me._TypeExternalAttributes
      End Get
    End Property
    Public ReadOnly Property PropertyExternalAttributes() As DynamicAttributesDictionary(Of ObjectProperty)
      Get
        Return Me._PropertyExternalAttributes
      End Get
    End Property


    '--- Methods ------------------------------------------
    Public Sub New()
      ' Both dictionaries start empty and use the same filter. Callers fill them through the
      ' read-only properties, so each resolver instance has its own external attributes.
      Me._TypeExternalAttributes = New DynamicAttributesDictionary(Of Type)(AddressOf AttributeTypeSupported)
      Me._PropertyExternalAttributes = New DynamicAttributesDictionary(Of ObjectProperty)(AddressOf AttributeTypeSupported)
    End Sub

    ''' <summary>
    ''' Filter used by both dictionaries. It accepts an attribute type only if it is TAttribute or
    ''' assignable to it; for example, with TAttribute = IJsonAttribute, JsonBrowsableAttribute
    ''' passes and XmlBrowsableAttribute does not.
    ''' </summary>
    Private Shared Function AttributeTypeSupported(ByVal attributeType As Type) As Boolean
      Return GetType(TAttribute).IsAssignableFrom(attributeType)
    End Function

    '---------------------------------------

    Public Function GetTypeAttribute(Of T)(ByVal type As Type) As T
      ' Uses AttributeResolutionMethod.Default with inherit True.
      Return GetTypeAttribute(Of T)(type, AttributeResolutionMethod.Default)
    End Function

    Public Function GetTypeAttribute(Of T)(ByVal type As Type, ByVal method As AttributeResolutionMethod) As T
      Return GetTypeAttribute(Of T)(type, method, True)
    End Function

    Public Function GetTypeAttribute(Of T)(ByVal type As Type, ByVal method As AttributeResolutionMethod, ByVal inherit As Boolean) As T
      Dim rslt As T = Nothing

      ' The external dictionary is checked first. If it holds a T for the type, its answer is
      ' final, even when Static is also requested, so a T declared on the class is then ignored.
      ' Static reflection is used only when External is not requested or has no entry for the
      ' type.
      If ((method And AttributeResolutionMethod.External) <> 0 AndAlso Me.TypeExternalAttributes.HasAttribute(Of T)(type)) Then
        rslt = Me.TypeExternalAttributes.GetAttribute(Of T)(type, inherit)

      ElseIf ((method And AttributeResolutionMethod.Static) <> 0) Then
        ' With inherit True, any attribute assignable to T matches. With False, only attributes of
        ' exactly type T match. The first match in the cached array wins, and the default value of
        ' T is returned if there is none.
        rslt = (From attr In Me.GetTypeStaticAttributes(type) Where (If(inherit, GetType(T).IsAssignableFrom(attr.GetType), attr.GetType Is GetType(T))) Select attr).Cast(Of T).FirstOrDefault

      End If

      Return rslt
    End Function

    Public Function GetTypeAttributes(Of T)(ByVal type As Type) As List(Of T)
      Return GetTypeAttributes(Of T)(type, AttributeResolutionMethod.Default)
    End Function

    Public Function GetTypeAttributes(Of T)(ByVal type As Type, ByVal method As AttributeResolutionMethod) As List(Of T)
      Return GetTypeAttributes(Of T)(type, method, True)
    End Function

    Public Function GetTypeAttributes(Of T)(ByVal type As Type, ByVal method As AttributeResolutionMethod, ByVal inherit As Boolean) As List(Of T)
      Dim rslt As List(Of T) = New List(Of T)

      If ((method And AttributeResolutionMethod.External) <> 0 AndAlso Me.TypeExternalAttributes.HasAttribute(Of T)(type)) Then
        rslt.AddRange(Me.TypeExternalAttributes(type).GetAttributes(Of T)(inherit))

      ElseIf ((method And AttributeResolutionMethod.Static) <> 0) Then
        ' Uses the same selection as GetTypeAttribute but returns every match. The list is empty
        ' when neither source applies.
        rslt.AddRange((From attr In Me.GetTypeStaticAttributes(type) Where (If(inherit, GetType(T).IsAssignableFrom(attr.GetType), attr.GetType Is GetType(T))) Select attr).Cast(Of T))

      End If

      Return rslt
    End Function

    Private Function GetTypeStaticAttributes(type As Type) As Object()
      Dim rslt As Object() = Nothing

      ' The cache is Shared, so it is common to every resolver with the same TAttribute. The lock
      ' ensures concurrent first lookups add each type only once. Callers receive the cached array
      ' itself, not a copy.
      SyncLock _CachedTypeStaticAttributes
        If (Not _CachedTypeStaticAttributes.TryGetValue(type, rslt)) Then
          ' Always includes attributes inherited from base types. The inherit parameter of the
          ' callers only switches between exact and assignable matching.
          rslt = type.GetCustomAttributes(True)
          _CachedTypeStaticAttributes.Add(type, rslt)
        End If
      End SyncLock
      Return rslt
    End Function

    '---------------------------------------

    Public Function GetPropertyAttribute(Of T)(ByVal prop As ObjectProperty) As T
      Return GetPropertyAttribute(Of T)(prop, AttributeResolutionMethod.Default)
    End Function

    Public Function GetPropertyAttribute(Of T)(ByVal prop As ObjectProperty, ByVal method As AttributeResolutionMethod) As T
      Return GetPropertyAttribute(Of T)(prop, method, True)
    End Function

    Public Function GetPropertyAttribute(Of T)(ByVal prop As ObjectProperty, ByVal method As AttributeResolutionMethod, ByVal inherit As Boolean) As T
      Dim rslt As T = Nothing

      ' Property lookups follow the same order as type lookups. The fallback is controlled by the
      ' Dynamic flag and asks the ObjectProperty itself, instead of using Static reflection.
      If ((method And AttributeResolutionMethod.External) <> 0 AndAlso Me.PropertyExternalAttributes.HasAttribute(Of T)(prop)) Then
        rslt = Me.PropertyExternalAttributes.GetAttribute(Of T)(prop, inherit)

      ElseIf ((method And AttributeResolutionMethod.Dynamic) <> 0) Then
        rslt = prop.GetAttribute(Of T)(inherit)

      End If

      Return rslt
    End Function

    Public Function GetPropertyAttributes(Of T)(ByVal prop As ObjectProperty) As List(Of T)
      Return GetPropertyAttributes(Of T)(prop, AttributeResolutionMethod.Default)
    End Function

    Public Function GetPropertyAttributes(Of T)(ByVal prop As ObjectProperty, ByVal method As AttributeResolutionMethod) As List(Of T)
      Return GetPropertyAttributes(Of T)(prop, method, True)
    End Function

    Public Function GetPropertyAttributes(Of T)(ByVal prop As ObjectProperty, ByVal method As AttributeResolutionMethod, ByVal inherit As Boolean) As List(Of T)
      Dim rslt As List(Of T) = New List(Of T)

      If ((method And AttributeResolutionMethod.External) <> 0 AndAlso Me.PropertyExternalAttributes.HasAttribute(Of T)(prop)) Then
        rslt.AddRange(Me.PropertyExternalAttributes.GetAttributes(Of T)(prop, inherit))

      ElseIf ((method And AttributeResolutionMethod.Dynamic) <> 0) Then
        ' Returns every match from the chosen source, or an empty list when no flag applies.
        rslt.AddRange(prop.GetAttributes(Of T)(inherit))

      End If

      Return rslt
    End Function

  End Class


  '- Non-Serialized Attributes ------------------------------
  <AttributeUsage(AttributeTargets.Property, [AllowMultiple]:=False)>
  Public Class LegacyNamesAttribute
    Inherits Attribute

    Private m_Names() As String
    Public ReadOnly Property Names() As String()
      Get
        Return Me.m_Names
      End Get
    End Property

    Public Sub New(ByVal ParamArray names() As String)
      ' The array is kept as passed. With no arguments, ParamArray supplies an empty array rather
      ' than Nothing.
      Me.m_Names = names
    End Sub

  End Class

  <AttributeUsage(AttributeTargets.Property Or AttributeTargets.Field, [AllowMultiple]:=False)>
  Public NotInheritable Class IdentityKeyRelatedPropertyAttribute
    Inherits Attribute
    Implements IBooleanAttribute


    '--------------------------------
    Private m_IdentityKeyRelated As Boolean

    Public ReadOnly Property IdentityKeyRelated() As Boolean
      Get
        Return Me.m_IdentityKeyRelated
      End Get
    End Property

    Public Sub New(ByVal identityKeyRelated As Boolean)
      Me.m_IdentityKeyRelated = identityKeyRelated
    End Sub

    ''' <summary>
    ''' Exposes IdentityKeyRelated as IsTrue, so code that only knows IBooleanAttribute can test the
    ''' flag.
    ''' </summary>
    Private ReadOnly Property IBooleanAttribute_IsTrue() As Boolean Implements IBooleanAttribute.IsTrue
      Get
        Return Me.IdentityKeyRelated
      End Get
    End Property

  End Class


  '- JSON Attributes -----------------------------------------
  '-----------------------------------------------------------
  <AttributeUsage(AttributeTargets.Property Or AttributeTargets.Field, [AllowMultiple]:=False)>
  Public NotInheritable Class JsonEnumMemberRepresentationMapAttribute
    Inherits Attribute
    Implements IJsonAttribute


    ' Properties
    '--------------------------------
    Private _Map As RepresentationMap

    ''' <summary>
    ''' Implementing IJsonAttribute lets this attribute pass the filter of any resolver or provider
    ''' built on IJsonAttribute.
    ''' </summary>
    Public ReadOnly Property Map() As RepresentationMap
      Get
        Return Me._Map
      End Get
    End Property


    ' Methods
    '--------------------------------
    Public Sub New(ByVal map As RepresentationMap)
      Me._Map = map
    End Sub

  End Class


  <AttributeUsage(AttributeTargets.Property Or AttributeTargets.Field, [AllowMultiple]:=False)>
  Public NotInheritable Class PropertyFlagsAttribute
    Inherits Attribute


    '--------------------------------
    Private m_GroupItemsBy As Integer
    ''' <summary>
    ''' Stores the integer as given; this class sets no range on it. It implements neither
    ''' IJsonAttribute nor IXmlAttribute.
    ''' </summary>
    Public ReadOnly Property GroupItemsBy() As Integer
      Get
        Return Me.m_GroupItemsBy
      End Get
    End Property

    Public Sub New(ByVal groupItemsBy As Integer)
      Me.m_GroupItemsBy = groupItemsBy
    End Sub

  End Class

  '- XML Attributes -----------------------------------------
  '-----------------------------------------------------------
  <AttributeUsage(AttributeTargets.Property Or AttributeTargets.Field, [AllowMultiple]:=False)>
  Public NotInheritable Class XmlBrowsableAttribute
    Inherits Attribute
    Implements IBooleanAttribute, IXmlAttribute


    '--- Attribute's properties -------------------
    Private _Browsable As Boolean
    ''' <summary>
    ''' Implements IXmlAttribute, so a resolver built on IXmlAttribute accepts it. IsTrue reports
    ''' Browsable.
    ''' </summary>
    Public ReadOnly Property Browsable() As Boolean
      Get
        Return Me._Browsable
      End Get
    End Property

    Private ReadOnly Property IBooleanAttribute_IsTrue() As Boolean Implements IBooleanAttribute.IsTrue
      Get
        Return Me.Browsable
      End Get
    End Property

    Public Sub New(ByVal browsable As Boolean)
      Me._Browsable = browsable
    End Sub

  End Class


  '- JSON Attributes -----------------------------------------
  '-----------------------------------------------------------
  <AttributeUsage(AttributeTargets.Class, [AllowMultiple]:=False)>
  Public NotInheritable Class DefaultJsonPropertyPathAttribute
    Inherits Attribute
    Implements IJsonAttribute


    '--- Attribute's properties -------------------
    Private _Path As String
    ''' <summary>
    ''' Applies only to classes. JsonPropertyPathAttribute carries the same kind of path for
    ''' properties and fields.
    ''' </summary>
    Public ReadOnly Property Path() As String
      Get
        Return Me._Path
      End Get
    End Property

    Public Sub New(ByVal path As String)
      Me._Path = path
    End Sub

  End Class

  <AttributeUsage(AttributeTargets.Class Or AttributeTargets.Property Or AttributeTargets.Field, [AllowMultiple]:=False)>
  Public NotInheritable Class JsonPropertyNameAttribute
    Inherits Attribute
    Implements IJsonAttribute


    '--- Attribute's properties -------------------
    Private _Name As String
    ''' <summary>
    ''' The only JSON attribute here that may be placed on classes as well as on properties and
    ''' fields.
    ''' </summary>
    Public ReadOnly Property Name() As String
      Get
        Return Me._Name
      End Get
    End Property

    Public Sub New(ByVal name As String)
      Me._Name = name
    End Sub

  End Class

  <AttributeUsage(AttributeTargets.Property Or AttributeTargets.Field, [AllowMultiple]:=False)>
  Public NotInheritable Class JsonPropertyPathAttribute
    Inherits Attribute
    Implements IJsonAttribute


    '--- Attribute's properties -------------------
    Private _Path As String
    Public ReadOnly Property Path() As String
      Get
        Return Me._Path
      End Get
    End Property

    Public Sub New(ByVal path As String)
      Me._Path = path
    End Sub

  End Class

  <AttributeUsage(AttributeTargets.Property Or AttributeTargets.Field, [AllowMultiple]:=False)>
  Public NotInheritable Class JsonCollectionRepresentationAttribute
    Inherits Attribute
    Implements IJsonAttribute


    '--------------------------------
    Private m_Representation As JsonCollectionRepresentation
    ''' <summary>
    ''' The enum value is stored as passed, without any check.
    ''' </summary>
    Public ReadOnly Property Representation() As JsonCollectionRepresentation
      Get
        Return Me.m_Representation
      End Get
    End Property

    Public Sub New(ByVal representation As JsonCollectionRepresentation)
      Me.m_Representation = representation
    End Sub

  End Class

  <AttributeUsage(AttributeTargets.Property Or AttributeTargets.Field, [AllowMultiple]:=False)>
  Public NotInheritable Class JsonBrowsableAttribute
    Inherits Attribute
    Implements IBooleanAttribute, IJsonAttribute


    '--- Attribute's properties -------------------
    Private _Browsable As Boolean
    ''' <summary>
    ''' IsTrue reports Browsable, so generic boolean-attribute code can read it.
    ''' </summary>
    Public ReadOnly Property Browsable() As Boolean
      Get
        Return Me._Browsable
      End Get
    End Property

    Private ReadOnly Property IBooleanAttribute_IsTrue() As Boolean Implements IBooleanAttribute.IsTrue
      Get
        Return Me.Browsable
      End Get
    End Property

    Public Sub New(ByVal browsable As Boolean)
      Me._Browsable = browsable
    End Sub

  End Class

  <AttributeUsage(AttributeTargets.Property Or AttributeTargets.Field, [AllowMultiple]:=False)>
  Public NotInheritable Class JsonVisibleAttribute
    Inherits Attribute
    Implements IBooleanAttribute, IJsonAttribute


    '--- Attribute's properties -------------------
    Private _Visible As Boolean
    ''' <summary>
    ''' A flag kept separate from JsonBrowsableAttribute; IsTrue reports Visible.
    ''' </summary>
    Public ReadOnly Property Visible() As Boolean
      Get
        Return Me._Visible
      End Get
    End Property

    Private ReadOnly Property IBooleanAttribute_IsTrue() As Boolean Implements IBooleanAttribute.IsTrue
      Get
        Return Me.Visible
      End Get
    End Property

    Public Sub New(ByVal visible As Boolean)
      Me._Visible = visible
    End Sub

  End Class


End Namespace
