' Writes an IObjectPropertyContainer into a Json.NET container by writing each browsable and
' visible property into it. As in the reader, OnBeginWrite first loads type and property
' attributes from the provider named on the writer's own class into a JsonAttributeResolver shared
' through the Tree. Each property is then written through ObjectPropertyJsonHelper. Subclasses can
' wrap the write, replace single property writes and add virtual properties.
Imports System.Reflection
Imports Braretix.Shared.ObjectWrite
Imports Newtonsoft.Json.Linq
Imports Braretix.Shared.ObjectWrite.Json

Namespace Properties
   Public Class ObjectPropertyContainerJsonWriter
      Inherits GenericJsonWriter(Of IObjectPropertyContainer)

      Private m_AttributeResolver As JsonAttributeResolver
      Public ReadOnly Property AttributeResolver As JsonAttributeResolver
         Get
            ' Same lazy lookup as the reader: the resolver is shared through the Tree's services
            ' when a Tree exists, and is otherwise private to this writer.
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
         MyBase.New()
      End Sub

      Public Overloads Property ObjectToWrite As IObjectPropertyContainer
         Get
            Return MyBase.ObjectToWrite
         End Get
         Set(ByVal value As IObjectPropertyContainer)
            MyBase.ObjectToWrite = value
         End Set
      End Property

      ''' <summary>
      ''' The attribute is found on the writer class, inheritance included; a provider context
      ''' requires a public constructor taking that single string.
      ''' </summary>
      Private Function GetAttributeProvider() As IObjectPropertyContainerAttributeProvider
         'Default behavior is to go look for ObjectAttributeProvider attribute implementation
         Dim providerAttribute = CType(Me.GetType().GetCustomAttributes(GetType(ObjectAttributeProviderAttribute), True).FirstOrDefault(), ObjectAttributeProviderAttribute)
         If providerAttribute IsNot Nothing AndAlso providerAttribute.HasProvider Then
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
      ''' ObjectToWrite must be set first. Unlike the reader, every provided attribute is
      ''' registered, JsonVisibleAttribute included, with no per-property override.
      ''' </summary>
      Private Sub SetupAttributes()
         Dim attributeProvider = GetAttributeProvider()
         If attributeProvider IsNot Nothing Then
            ' Apply attributes to the object type
            Dim objectType As Type = ObjectToWrite.GetType()
            ' A provider that refuses the object's type stops the write with an exception.
            If Not attributeProvider.CanProvide(objectType) Then
               Throw New InvalidOperationException(String.Format("{0} cannot provide attributes for objects of type {1}.", attributeProvider.GetType().FullName, objectType.FullName))
            End If

            'Setup json type attributes.
            Dim typeAttributes = attributeProvider.ProvideTypeAttributes(objectType)
            AttributeResolver.TypeExternalAttributes.AddAttributes(objectType, typeAttributes, False)

            'Apply attributes to the object properties
            Dim propsAttributes = attributeProvider.ProvidePropertiesAttributes(ObjectToWrite)
            For Each propAttributes In propsAttributes
               'Setup json property attributes.
               AttributeResolver.PropertyExternalAttributes.AddAttributes(propAttributes.Key, propAttributes.Value, False)
            Next
         End If
      End Sub

#Region "Writes object in Javascript Object Notation"
      Public Overloads Overrides Function CanWrite(objectType As Type) As Boolean
         Return GetType(IObjectPropertyContainer).IsAssignableFrom(objectType)
      End Function

      ''' <summary>
      ''' Attributes are registered right after base setup, so ShouldWriteProperty sees them for
      ''' every property.
      ''' </summary>
      Protected Overrides Sub OnBeginWrite()
         MyBase.OnBeginWrite()
         SetupAttributes()
      End Sub

      ''' <summary>
      ''' Casting node to JContainer fails with InvalidCastException for a value token. The Finally
      ''' runs EndWriteToJToken even if a property write throws, and returning the same container
      ''' gives the caller back the node it passed in, now holding the properties.
      ''' </summary>
      Protected Overrides Function InternalWriteToJToken(ByVal node As JToken, ByVal createContainerNode As Boolean) As JToken
         '
         ' As an object property container, this object property writer
         ' actually writes its properties in the given node instead of
         ' writing a token node containing its properties subnodes.
         '
         Dim container = CType(node, JContainer)
         BeginWriteToJToken(container)
         Try
            WritePropertiesToJObject(container)
            WriteVirtualPropertiesToJObject(container)
         Finally
            EndWriteToJToken(container)
         End Try

         Return container
      End Function
      Protected Overridable Sub BeginWriteToJToken(ByVal rootNode As JToken)
      End Sub
      Protected Overridable Sub EndWriteToJToken(ByVal rootNode As JToken)
      End Sub
      Protected Overridable Sub WritePropertiesToJObject(ByVal node As JContainer)
         For Each prop In ObjectToWrite.Properties
            TryWritePropertyToJObject(prop, node)
         Next
      End Sub
      Protected Overridable Function ShouldWriteProperty(ByVal prop As ObjectProperty) As Boolean
         ' Defaults to True for a property with neither attribute, so only properties marked not
         ' browsable or not visible are left out.
         Return AttributeResolver.IsPropertyBrowsable(prop) AndAlso AttributeResolver.IsPropertyVisible(prop)
      End Function
      Protected Overridable Function TryWritePropertyToJObject(ByVal prop As ObjectProperty, ByVal node As JContainer) As Boolean
         If Not ShouldWriteProperty(prop) Then
            Return False
         End If

         WritePropertyToJObject(prop, node)
         Return True
      End Function
      Protected Overridable Sub WritePropertyToJObject(ByVal prop As ObjectProperty, ByVal node As JContainer)
         ' Uses the three-argument helper, which goes through the property's
         ' ObjectPropertyJsonWriter so each property adds its own token under node.
         ObjectPropertyJsonHelper.WriteToJToken(prop, node, WriterResolver)
      End Sub

      ''' <summary>
      ''' Empty hook, run after the regular properties and inside the Begin/End pair, for values not
      ''' backed by a property.
      ''' </summary>
      Protected Overridable Sub WriteVirtualPropertiesToJObject(ByVal rootNode As JContainer)
      End Sub
#End Region

   End Class

End Namespace
