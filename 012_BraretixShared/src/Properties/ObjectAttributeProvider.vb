Namespace Properties

#Region "--- Component Json ---------------------------------------------------------------------"
  ''' <summary>
  ''' Keep in step with ComponentJsonWriter, which names the same provider type.
  ''' </summary>
  <ObjectAttributeProvider(GetType(Braretix.Shared.Properties.ComponentJsonAttributeProvider))>
  Public Class ComponentJsonReader
    Inherits ObjectPropertyContainerJsonReader


    ''' <summary>
    ''' DirectCast throws InvalidCastException if the base holds an object that is not a Component.
    ''' </summary>
    Public Shadows Property ObjectToRead() As Component
      Get
        Return DirectCast(MyBase.ObjectToRead, Component)
      End Get
      Set(ByVal value As Component)
        MyBase.ObjectToRead = value
      End Set
    End Property

    ''' <summary>
    ''' Accepts Component and every type derived from it.
    ''' </summary>
    Public Overrides Function CanRead(ByVal objectType As Type) As Boolean
      Return GetType(Component).IsAssignableFrom(objectType)
    End Function

  End Class

  <ObjectAttributeProvider(GetType(Braretix.Shared.Properties.ComponentJsonAttributeProvider))>
  Public Class ComponentJsonWriter
    Inherits ObjectPropertyContainerJsonWriter


    ''' <summary>
    ''' DirectCast throws InvalidCastException if the base holds an object that is not a Component.
    ''' </summary>
    Public Shadows Property ObjectToWrite() As Component
      Get
        Return DirectCast(MyBase.ObjectToWrite, Component)
      End Get
      Set(value As Component)
        MyBase.ObjectToWrite = value
      End Set
    End Property

    Public Overrides Function CanWrite(ByVal objectType As Type) As Boolean
      Return GetType(Component).IsAssignableFrom(objectType)
    End Function

  End Class


#End Region

#Region "--- Attribute Providers ----------------------------------------------------------------"

  ''' <summary>
  ''' T sets which attribute types the returned collections accept. Subclasses fill them by
  ''' overriding GetTypeAttributes and GetPropertiesAttributes.
  ''' </summary>
  Public MustInherit Class ComponentAttributeProvider(Of T)
    Implements IObjectPropertyContainerAttributeProvider


    '--- Methods ----------------------
    ''' <summary>
    ''' Serves as it's own predicater for attribute having a type assignable to T (defined as T)
    ''' </summary>
    Private Shared Function AttributeTypeSupported(ByVal attributeType As Type) As Boolean
      ' With T = IJsonAttribute, JsonPropertyPathAttribute is accepted and LegacyNamesAttribute is
      ' rejected.
      Return GetType(T).IsAssignableFrom(attributeType)
    End Function

    ''' <summary>
    ''' Returns True if the provider is able to deliver attributes for the actual object's type.
    ''' </summary>
    Public Overridable Function CanProvide(ByVal objectType As Type) As Boolean Implements IObjectPropertyContainerAttributeProvider.CanProvide
      ' Overriding this changes which types both Provide methods reject.
      Return GetType(Component).IsAssignableFrom(objectType)
    End Function

    ''' <summary>
    ''' Returns Type Attributes for an object whose type is given as argument
    ''' </summary>
    ''' <param name="objectType">Contains the object's type from which Type Attributes are requested</param>
    ''' <returns>Returns a Type Attribute's DynamicAttributeCollection containing custom attributes already defined.</returns>
    Public Function ProvideTypeAttributes(ByVal objectType As Type) As DynamicAttributeCollection Implements IObjectPropertyContainerAttributeProvider.ProvideTypeAttributes
      ' Nothing is rejected before CanProvide, so overrides of CanProvide never receive Nothing.
      If (objectType Is Nothing) Then
        Throw New ArgumentNullException(String.Format("{0}", NameOf(objectType)), String.Format("{0} argument cannot be null.", NameOf(objectType)))
      ElseIf (Not Me.CanProvide(objectType)) Then
        Throw New InvalidOperationException(String.Format("{0} cannot be used to provide attributes for an object type of {1}", Me.GetType.FullName, objectType.FullName))
      End If

      ' A new collection is built on each call. Without an override of GetTypeAttributes it comes
      ' back empty.
      Dim rslt As DynamicAttributeCollection = New DynamicAttributeCollection(AddressOf AttributeTypeSupported)

      Me.GetTypeAttributes(objectType, rslt)

      Return rslt
    End Function

    ''' <summary>
    ''' Returns Properties Attributes (supporting T attributes) of the Containter passed as argument.
    ''' </summary>
    ''' <param name="container">Contains the Object whose Type's Properties Attributes are requested</param>
    ''' <returns>Returns a Properties Attributes DynamicAttributesDictionary containing custom attributes already defined.</returns>
    Public Function ProvidePropertiesAttributes(ByVal container As IObjectPropertyContainer) As DynamicAttributesDictionary(Of ObjectProperty) Implements IObjectPropertyContainerAttributeProvider.ProvidePropertiesAttributes
      If (container Is Nothing) Then
        Throw New ArgumentNullException(String.Format("{0}", NameOf(container)), String.Format("{0} argument cannot be null.", NameOf(container)))
      ElseIf (Not Me.CanProvide(container.GetType)) Then
        Throw New InvalidOperationException(String.Format("{0} cannot be used to provide attributes for an object of type {1}", Me.GetType.FullName, container.GetType.FullName))
      End If

      ' A new dictionary is built on each call. Without an override of GetPropertiesAttributes it
      ' comes back empty.
      Dim rslt As DynamicAttributesDictionary(Of ObjectProperty) = New DynamicAttributesDictionary(Of ObjectProperty)(AddressOf AttributeTypeSupported)

      Me.GetPropertiesAttributes(container, rslt)

      Return rslt
    End Function

    ''' <summary>
    ''' Returns Type attributes for object whose type is defined in argument that implements T.
    ''' </summary>
    ''' <param name="objectType">Contains the System.Type of object (implementing T) for which Type Attributes are requested</param>
    ''' <param name="typeAttributes"></param>
    Public Overridable Sub GetTypeAttributes(ByVal objectType As Type, ByVal typeAttributes As DynamicAttributeCollection)
    End Sub

    ''' <summary>
    ''' Returns Properties attributes of a container that implements T.
    ''' </summary>
    ''' <param name="container"></param>
    ''' <param name="propertyAttributes"></param>
    Public Overridable Sub GetPropertiesAttributes(ByVal container As IObjectPropertyContainer, ByVal propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
    End Sub

  End Class

  ''' <summary>
  ''' Has no overrides, so as it stands it returns empty collections for any Component.
  ''' </summary>
  Public Class ComponentJsonAttributeProvider
    Inherits ComponentAttributeProvider(Of IJsonAttribute)

  End Class

  ''' <summary>
  ''' MustInherit, unlike the Json provider, so it can be used only through a subclass.
  ''' </summary>
  Public MustInherit Class ComponentXmlAttributeProvider
    Inherits ComponentAttributeProvider(Of IXmlAttribute)

  End Class

#End Region

End Namespace
