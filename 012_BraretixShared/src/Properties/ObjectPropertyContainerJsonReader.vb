' Reads an IObjectPropertyContainer from a Json.NET container by walking its Properties and
' reading each one that is browsable and visible. Before a read starts, OnBeginRead asks the
' provider named by an ObjectAttributeProviderAttribute on the reader's own class for type and
' property attributes. It stores them in a JsonAttributeResolver, which ShouldReadProperty then
' consults; when a Tree exists, the resolver is shared through it. Subclasses can hook in around
' the read, replace single property reads, and add virtual properties after the regular ones.
Imports System.Reflection
Imports Braretix.Shared.ObjectRead
Imports Newtonsoft.Json.Linq
Imports Braretix.Shared.ObjectRead.Json

Namespace Properties
   Public Class ObjectPropertyContainerJsonReader
      Inherits GenericJsonReader(Of IObjectPropertyContainer)

      Private m_AttributeResolver As JsonAttributeResolver
      Public ReadOnly Property AttributeResolver As JsonAttributeResolver
         Get
            ' Resolved once and cached. With a Tree, the first reader registers its resolver as a
            ' service, so later readers and writers on the same Tree get the same instance and its
            ' external attributes; without a Tree each reader keeps a private resolver.
            If m_AttributeResolver Is Nothing Then
               Dim resolver As JsonAttributeResolver
               If Me.Tree IsNot Nothing Then
                  resolver = Me.Tree.GetService(Of JsonAttributeResolver)()
                  If resolver Is Nothing Then
                     resolver = New JsonAttributeResolver()
                     Me.Tree.RegisterService(resolver)
                  End If
               Else
                  resolver = New JsonAttributeResolver()
               End If
               m_AttributeResolver = resolver
            End If
            Return m_AttributeResolver
         End Get
      End Property

      Public Sub New()
      End Sub

      ''' <summary>
      ''' Re-exposes the base property typed as IObjectPropertyContainer; storage stays in the base
      ''' class.
      ''' </summary>
      Public Overloads Property ObjectToRead As IObjectPropertyContainer
         Get
            Return MyBase.ObjectToRead
         End Get
         Set(ByVal value As IObjectPropertyContainer)
            MyBase.ObjectToRead = value
         End Set
      End Property

      ''' <summary>
      ''' The attribute is looked up on the reader class, not on the object being read, and
      ''' inherited declarations count. When a context is set, the provider type needs a public
      ''' constructor taking that single string; otherwise its parameterless constructor is used.
      ''' </summary>
      Private Function GetAttributeProvider() As IObjectPropertyContainerAttributeProvider
         'Default behavior is to go look for ObjectAttributeProvider attribute implementation
         Dim providerAttribute = CType(Me.GetType().GetCustomAttributes(GetType(ObjectAttributeProviderAttribute), True).FirstOrDefault(), ObjectAttributeProviderAttribute)
         If providerAttribute?.HasProvider = True Then
            If providerAttribute.HasProviderContext Then
               Return CType(Activator.CreateInstance(providerAttribute.ProviderType, New Object() {providerAttribute.ProviderContext}), IObjectPropertyContainerAttributeProvider)
            Else
               Return CType(Activator.CreateInstance(providerAttribute.ProviderType), IObjectPropertyContainerAttributeProvider)
            End If
         End If

         'No provider, attribute are defined statically, through attribute defs (like when using attribute injection, for example).
         Return Nothing
      End Function

      ''' <summary>
      ''' ObjectToRead must already be set, since its runtime type is checked against the provider
      ''' and passed to ProvideTypeAttributes.
      ''' </summary>
      Private Sub SetupAttributes()
         Dim attributeProvider = GetAttributeProvider()
         If attributeProvider IsNot Nothing Then
            ' Apply attributes to the object type
            Dim objectType As Type = ObjectToRead.GetType()
            ' A provider that refuses the object's type aborts the read instead of letting it go
            ' on without attributes.
            If Not attributeProvider.CanProvide(objectType) Then
               Throw New InvalidOperationException(String.Format("{0} cannot provide attributes for objects of type {1}.", attributeProvider.GetType().FullName, objectType.FullName))
            End If

            'Setup json type attributes.
            Dim typeAttributes = attributeProvider.ProvideTypeAttributes(objectType)
            AttributeResolver.TypeExternalAttributes.AddAttributes(objectType, typeAttributes, False)

            'Apply attributes to the object properties
            Dim propsAttributes = attributeProvider.ProvidePropertiesAttributes(ObjectToRead)
            For Each propAttributes In propsAttributes
               'Strip json visible attributes if needs to be.
               Dim targetProp As ObjectProperty = propAttributes.Key
               Dim attributes As IEnumerable(Of Attribute) = propAttributes.Value
               ' When a subclass opts out for a property, the provider's JsonVisibleAttribute
               ' instances are dropped for it, so the provider cannot hide that property from
               ' ShouldReadProperty.
               If Not ShouldPropertyConsiderJsonVisibleAttribute(targetProp) Then
                  attributes = propAttributes.Value.Where(Function(a) Not TypeOf a Is JsonVisibleAttribute)
               End If

               'Setup json property attributes.
               AttributeResolver.PropertyExternalAttributes.AddAttributes(targetProp, attributes, False)
            Next
         End If
      End Sub

      ''' <summary>
      ''' Overridable function that allows inheriting classes to force the reader to ignore any <see cref="JsonVisibleAttribute"/> by returning 'False'.
      ''' </summary>
      ''' <param name="prop"></param>
      ''' <returns></returns>
      Protected Overridable Function ShouldPropertyConsiderJsonVisibleAttribute(ByVal prop As ObjectProperty) As Boolean
         Return True
      End Function

#Region "Read object from Javascript Object Notation"
      Public Overloads Overrides Function CanRead(ByVal objectType As Type) As Boolean
         Return GetType(IObjectPropertyContainer).IsAssignableFrom(objectType)
      End Function

      ''' <summary>
      ''' Base processing runs first, then attribute setup, so the resolver holds the provider's
      ''' attributes before any property is tested.
      ''' </summary>
      Protected Overrides Sub OnBeginRead()
         MyBase.OnBeginRead()
         SetupAttributes()
      End Sub

      ''' <summary>
      ''' node is cast to JContainer, so a value token fails with InvalidCastException. The Finally
      ''' makes EndReadFromJToken run even when a property read throws.
      ''' </summary>
      Protected Overrides Sub InternalReadFromJToken(ByVal node As JToken, ByVal inContainerNode As Boolean)
         Dim container = CType(node, JContainer)
         BeginReadFromJToken(container)
         Try
            ReadPropertiesFromJObject(container)
            ReadVirtualPropertiesFromJObject(container)
         Finally
            EndReadFromJToken(container)
         End Try
      End Sub
      Protected Overridable Sub BeginReadFromJToken(ByVal rootNode As JToken)
      End Sub
      Protected Overridable Sub EndReadFromJToken(ByVal rootNode As JToken)
      End Sub
      Protected Overridable Sub ReadPropertiesFromJObject(ByVal node As JContainer)
         For Each prop In ObjectToRead.Properties
            TryReadPropertyFromJObject(prop, node)
         Next
      End Sub
      Protected Overridable Function TryReadPropertyFromJObject(ByVal prop As ObjectProperty, ByVal node As JContainer) As Boolean
         If Not ShouldReadProperty(prop) Then
            Return False
         End If
         ReadPropertyFromJObject(prop, node)
         Return True
      End Function

      Protected Overridable Sub ReadPropertyFromJObject(ByVal prop As ObjectProperty, ByVal node As JContainer)
         ' Each property is read with inContainerNode False and this reader's ReaderResolver, so
         ' nested reads resolve readers the same way.
         ObjectPropertyJsonHelper.ReadFromJToken(prop, node, False, ReaderResolver)
      End Sub

      Protected Overridable Function ShouldReadProperty(ByVal prop As ObjectProperty) As Boolean
         ' Both checks default to True when no attribute is found, so a property is read unless an
         ' attribute marks it not browsable or not visible.
         Return AttributeResolver.IsPropertyBrowsable(prop) AndAlso AttributeResolver.IsPropertyVisible(prop)
      End Function

      ''' <summary>
      ''' Empty hook, run after the regular properties, for subclasses reading values not backed by
      ''' a property.
      ''' </summary>
      Protected Overridable Sub ReadVirtualPropertiesFromJObject(ByVal rootNode As JContainer)
      End Sub
#End Region

   End Class

End Namespace
