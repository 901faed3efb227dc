' Defines group definitions: components holding an Enabled flag and a Groups list of group
' components. The concrete group component types are found once by reflection over the executing
' assembly and kept in a shared list. The reader and writer feed the assemblies of those types
' into their type-name resolvers. The writer drops every property of a definition whose Enabled
' value is False. The collection of definitions only rejects null and ignores entries it already
' contains.
Imports System.Reflection
Imports Braretix.Shared.ObjectWrite
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.ObjectRead.Xml
Imports System.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools
Imports System.Runtime.Serialization

Namespace Configuration.IP.SmartSense.Compilation

  <XmlElementName("Groups")>
  <ObjectXmlReader(GetType(SmartSenseCompilationGroupDefinitionXmlReader))>
  <ObjectXmlWriter(GetType(SmartSenseCompilationGroupDefinitionXmlWriter))>
  Public MustInherit Class SmartSenseCompilationGroupDefinition
    Inherits Braretix.Shared.Properties.Component

    ''' <summary>
    ''' Shared by every definition instance and subclass, so the reflection scan runs at most once
    ''' per process unless an override replaces the property.
    ''' </summary>
    Private Shared _SupportedComponentTypes As SmartSenseCompilationGroupComponentTypeCollection

    Public Overridable ReadOnly Property SupportedComponentTypes As SmartSenseCompilationGroupComponentTypeCollection
      Get
        If _SupportedComponentTypes Is Nothing Then
          _SupportedComponentTypes = New SmartSenseCompilationGroupComponentTypeCollection
          ' Only types in the assembly holding this code are scanned, so component types defined
          ' elsewhere must be added to the list by other means.
          _SupportedComponentTypes.AddFromAssembly(Assembly.GetExecutingAssembly())
        End If
        Return _SupportedComponentTypes
      End Get
    End Property

    <XmlVisible(False)>
    <System.ComponentModel.DefaultValue(False)>
    Public ReadOnly Property Enabled As GenericProperty(Of Boolean)
      Get
        ' Both getters cast the entries that InitializeProperties registers, so the key strings
        ' here must stay identical to the ones used there.
        Return DirectCast(Properties("Enabled"), GenericProperty(Of Boolean))
      End Get
    End Property

    <XmlVisible(False)>
    <System.ComponentModel.DefaultValue("")>
    Public Overrides ReadOnly Property Name As GenericProperty(Of String)
      Get
        Return MyBase.Name
      End Get

    End Property

    <XmlElementName("")>
    Public ReadOnly Property Groups As GenericProperty(Of ObjectPropertyContainerCollection(Of SmartSenseCompilationGroupComponent))
      Get
        Return DirectCast(Properties("Groups"), GenericProperty(Of ObjectPropertyContainerCollection(Of SmartSenseCompilationGroupComponent)))
      End Get
    End Property

    Public Sub New()
      ' A parameterless build gets an empty name, matching the DefaultValue declared on Name.
      MyBase.New(String.Empty)
    End Sub

    Public Sub New(name As String)
      MyBase.New(name)
    End Sub

    Protected Sub New(info As SerializationInfo, context As StreamingContext)
      MyBase.New(info, context)
    End Sub

    Protected Overrides Sub InitializeProperties()
      MyBase.InitializeProperties()

      AddProperty(New GenericProperty(Of Boolean)(Me, "Enabled"))
      ' Each definition starts with its own empty component collection, so instances never share a
      ' Groups list.
      AddProperty(New GenericProperty(Of ObjectPropertyContainerCollection(Of SmartSenseCompilationGroupComponent))(Me, "Groups", New ObjectPropertyContainerCollection(Of SmartSenseCompilationGroupComponent)))

      ' Called only after Enabled and Groups are registered, so they are included in what is
      ' saved.
      Save()
    End Sub
  End Class

  <XmlElementName("Groups")>
  <ObjectXmlWriter(GetType(SmartSenseCompilationGroupDefinitionCollectionXmlWriter))>
  Public Class SmartSenseCompilationGroupDefinitionCollection
    Implements ICollection(Of SmartSenseCompilationGroupDefinition)
    Implements IWritableObject

#Region "Collection management"

    Private m_Elements As List(Of SmartSenseCompilationGroupDefinition) = New List(Of SmartSenseCompilationGroupDefinition)


    Public ReadOnly Property Count As Integer Implements ICollection(Of SmartSenseCompilationGroupDefinition).Count
      Get
        Return m_Elements.Count
      End Get
    End Property

    Public ReadOnly Property IsReadOnly As Boolean Implements ICollection(Of SmartSenseCompilationGroupDefinition).IsReadOnly
      Get
        Return False
      End Get
    End Property

    ''' <summary>
    ''' Unlike the enumeration collection, no key uniqueness is checked. Only a null element throws,
    ''' and an element already contained is skipped.
    ''' </summary>
    Public Sub Add(element As SmartSenseCompilationGroupDefinition) Implements ICollection(Of SmartSenseCompilationGroupDefinition).Add

      ' asserts the element to add is not null
      If element Is Nothing Then
        Throw New ArgumentNullException("element", "Collection element cannot be null")
      End If

      ' checks if the element already exists in the collection ?
      If Contains(element) Then
        Return
      End If

      m_Elements.Add(element)
    End Sub


    Public Sub Clear() Implements ICollection(Of SmartSenseCompilationGroupDefinition).Clear
      m_Elements.Clear()
    End Sub

    Public Function Remove(element As SmartSenseCompilationGroupDefinition) As Boolean Implements ICollection(Of SmartSenseCompilationGroupDefinition).Remove
      Return m_Elements.Remove(element)
    End Function

    Public Function Contains(element As SmartSenseCompilationGroupDefinition) As Boolean Implements ICollection(Of SmartSenseCompilationGroupDefinition).Contains
      Return m_Elements.Contains(element)
    End Function

    Public Sub CopyTo(array() As SmartSenseCompilationGroupDefinition, arrayIndex As Integer) Implements ICollection(Of SmartSenseCompilationGroupDefinition).CopyTo
      m_Elements.CopyTo(array, arrayIndex)
    End Sub

    Public Function GetEnumerator() As IEnumerator(Of SmartSenseCompilationGroupDefinition) Implements IEnumerable(Of SmartSenseCompilationGroupDefinition).GetEnumerator
      Return m_Elements.GetEnumerator
    End Function

    Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
      Return m_Elements.GetEnumerator

    End Function

#End Region

  End Class

  <ObjectXmlWriter(GetType(SmartSenseCompilationGroupComponentXmlWriter))>
  Public MustInherit Class SmartSenseCompilationGroupComponent
    Inherits Braretix.Shared.Properties.Component

    ''' <summary>
    ''' Index and GroupId are written as element content, and GroupId appears under the element name
    ''' Id.
    ''' </summary>
    <XmlRepresentation(XmlRepresentation.Content)>
    <System.ComponentModel.DefaultValue(0)>
    Public Overridable ReadOnly Property Index As GenericProperty(Of Integer)
      Get
        Return DirectCast(Properties("Index"), GenericProperty(Of Integer))
      End Get
    End Property

    <XmlRepresentation(XmlRepresentation.Content)>
    <XmlElementName("Id")>
    <System.ComponentModel.DefaultValue(0)>
    Public ReadOnly Property GroupId As GenericProperty(Of Integer)
      Get
        Return DirectCast(Properties("GroupId"), GenericProperty(Of Integer))
      End Get
    End Property

    <XmlRepresentation(XmlRepresentation.Content)>
    Public Overrides ReadOnly Property Name As GenericProperty(Of String)
      Get
        Return MyBase.Name
      End Get

    End Property

    Public Sub New()


    End Sub

    Protected Sub New(info As SerializationInfo, context As StreamingContext)
      MyBase.New(info, context)
    End Sub

    Protected Overrides Sub InitializeProperties()
      MyBase.InitializeProperties()

      ' Inserting at positions 0 and 1 puts Index and GroupId ahead of every property the base
      ' class registered, such as Name.
      InsertProperty(0, New GenericProperty(Of Integer)(Me, "Index"))
      InsertProperty(1, New GenericProperty(Of Integer)(Me, "GroupId"))

      Save()
    End Sub
  End Class

  Public Class SmartSenseCompilationGroupComponentTypeCollection
    Inherits List(Of Type)

    Public Sub AddFromAssembly(asm As Assembly)
      ' The Like pattern "*" matches any full name, so every qualifying type in the assembly is
      ' taken.
      AddFromAssembly(asm, "*")
    End Sub

    ''' <summary>
    ''' namespaceFilter uses Visual Basic Like syntax, so "MyNs.*" keeps only types whose full name
    ''' starts with "MyNs.".
    ''' </summary>
    Public Sub AddFromAssembly(asm As Assembly, namespaceFilter As String)
      For Each t In ReflectionTools.GetAssemblyLoadableTypes(asm)
        ' Keeps only concrete classes assignable to SmartSenseCompilationGroupComponent and skips
        ' types already present, so repeated scans never add a type twice.
        If t.FullName Like namespaceFilter AndAlso t.IsClass AndAlso Not t.IsAbstract AndAlso Not Me.Contains(t) AndAlso GetType(SmartSenseCompilationGroupComponent).IsAssignableFrom(t) Then
          Me.Add(t)
        End If
      Next
    End Sub

  End Class

  Public Class SmartSenseCompilationGroupDefinitionCollectionXmlWriter
    Inherits GenericCollectionXmlWriter(Of SmartSenseCompilationGroupDefinition)

  End Class

  Public Class SmartSenseCompilationGroupDefinitionXmlReader
    Inherits ComponentXmlReader

    ''' <summary>
    ''' A typed view over the base property, so the cast fails if the base holds an object of
    ''' another type.
    ''' </summary>
    Public Shadows Property ObjectToRead As SmartSenseCompilationGroupDefinition
      Get
        Return DirectCast(MyBase.ObjectToRead, SmartSenseCompilationGroupDefinition)
      End Get
      Set(value As SmartSenseCompilationGroupDefinition)
        MyBase.ObjectToRead = value
      End Set
    End Property

    Protected Overrides ReadOnly Property DefaultXmlTypeNameResolver As XmlTypeNameResolver
      Get
        Return GetDefaultXmlTypeNameResolver()
      End Get
    End Property

    Public Overrides Function CanRead(objectType As Type) As Boolean
      Return GetType(SmartSenseCompilationGroupDefinition).IsAssignableFrom(objectType)
    End Function

    ''' <summary>
    ''' A new resolver is built on each call. ObjectToRead must be set first, because its
    ''' SupportedComponentTypes supply the assemblies.
    ''' </summary>
    Public Function GetDefaultXmlTypeNameResolver() As XmlTypeNameResolver
      Dim resolver = New XmlTypeNameResolver()

      ' Distinct keeps an assembly defining several component types from being read more than
      ' once.
      For Each ainterest In ObjectToRead.SupportedComponentTypes.Select(Function(t As Type) t.Assembly).Distinct()
        resolver.ReadFromAssembly(ainterest)
      Next

      Return resolver
    End Function

  End Class

  Public Class SmartSenseCompilationGroupDefinitionXmlWriter
    Inherits Braretix.Shared.Properties.ComponentXmlWriter

    Public Shadows Property ObjectToWrite As SmartSenseCompilationGroupDefinition
      Get
        Return DirectCast(MyBase.ObjectToWrite, SmartSenseCompilationGroupDefinition)
      End Get
      Set(value As SmartSenseCompilationGroupDefinition)
        MyBase.ObjectToWrite = value
      End Set
    End Property

    Protected Overrides ReadOnly Property DefaultXmlTypeNameResolver As XmlTypeNameResolver
      Get
        ' Unlike the reader, this starts from the base resolver when one exists and adds the
        ' component assemblies to it.
        Dim resolver As XmlTypeNameResolver = MyBase.DefaultXmlTypeNameResolver

        If resolver Is Nothing Then
          resolver = New XmlTypeNameResolver()
        End If

        For Each ainterest In ObjectToWrite.SupportedComponentTypes.Select(Function(t As Type) t.Assembly).Distinct()
          resolver.ReadFromAssembly(ainterest)
        Next

        Return resolver
      End Get
    End Property

    Public Overrides Function CanWrite(objectType As Type) As Boolean
      Return GetType(SmartSenseCompilationGroupDefinition).IsAssignableFrom(objectType)
    End Function

    ''' <summary>
    ''' The check is made per property, so a disabled definition gets no property written at all,
    ''' including Groups. Enabled itself is hidden from XML by its attribute.
    ''' </summary>
    Protected Overrides Sub WritePropertyToXmlNode(ByVal prop As ObjectProperty, ByVal node As System.Xml.XmlNode)

      ' DO NOT WRITE PROPERTY IF CORRESPONDING GROUP IS DISABLED

      If Me.ObjectToWrite.Enabled.Value = True Then
        MyBase.WritePropertyToXmlNode(prop, node)
      End If

    End Sub


  End Class
End Namespace
