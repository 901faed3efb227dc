' Writes bound objects to XML on top of ObjectWriter. ObjectXmlWriter produces an XmlDocument or
' an indented XML string. GenericXmlWriter(Of T) gives the bound object a type and accepts any
' type assignable to T. GenericCollectionXmlWriter(Of T) writes every element of a sequence under
' a container element. Every public write path reaches WriteToXmlNode, which requires a bound
' object and then runs the subclass's InternalWriteToXmlNode inside InvokeWrite.
' ObjectXmlWriterAttribute rejects, when it is constructed, any writer type that does not derive
' from ObjectXmlWriter.
Imports System.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Xml
Imports System.Linq

Namespace ObjectWrite.Xml

  Public Class GenericCollectionXmlWriter(Of T)
    Inherits GenericXmlWriter(Of IEnumerable(Of T))

    ''' <summary>
    ''' Nothing here means elements are written in enumeration order. A subclass can supply an order
    ''' by overriding ComparisonPredicate.
    ''' </summary>
    Private _ComparisonPredicate As Comparison(Of T) = Nothing
    Private _RootNodeName As String
    Public ReadOnly Property RootNodeName As String
      Get
        Return _RootNodeName
      End Get
    End Property

    Protected Overrides ReadOnly Property DefaultXmlTypeNameResolver() As XmlTypeNameResolver
      Get
        ' Starts from the base resolver if there is one, otherwise from a resolver for this
        ' assembly. It then also reads the assembly of the first element's runtime type. An empty
        ' collection skips that step, so only the starting resolver is used.
        Dim resolver = If(MyBase.DefaultXmlTypeNameResolver, New XmlTypeNameResolver(System.Reflection.Assembly.GetExecutingAssembly))
        If (Me.ObjectToWrite.Count <> 0) Then
          resolver.ReadFromAssembly(Me.ObjectToWrite.First.GetType.Assembly)
        End If
        Return resolver
      End Get
    End Property

    Protected Overridable ReadOnly Property ComparisonPredicate As Comparison(Of T)
      Get
        Return _ComparisonPredicate
      End Get
    End Property

    Public Sub New()
      Me.New(Nothing)
    End Sub

    Public Sub New(rootNodeName As String)
      MyBase.New()
      Me._RootNodeName = rootNodeName
    End Sub

    Protected Overrides Function InternalWriteToXmlNode(ByVal node As System.Xml.XmlNode, ByVal createContainerNode As Boolean) As XmlNode
      ' When createContainerNode is False, elements are appended straight to the given node and
      ' that node is returned. Otherwise a new element named by GetRootNodeName becomes their
      ' parent.
      Dim rslt = If(createContainerNode, node.AppendElement(Me.GetRootNodeName), node)
      Me.WriteElementsToXmlNode(rslt)
      Return rslt
    End Function

    Private Function GetRootNodeName() As String
      ' Name order: constructor value, then XmlElementNameAttribute on the runtime collection
      ' type, then the runtime type name, encoded as an XML name. For a List(Of Integer) the last
      ' one gives "List_x0060_1".
      If (Not String.IsNullOrEmpty(Me.RootNodeName)) Then
        Return Me.RootNodeName
      ElseIf (Me.ObjectToWrite.GetType.IsDefined(GetType(XmlElementNameAttribute), True)) Then
        Return DirectCast(Me.ObjectToWrite.GetType.GetCustomAttributes(GetType(XmlElementNameAttribute), True)(0), XmlElementNameAttribute).Name
      Else
        Return XmlConvert.EncodeLocalName(Me.ObjectToWrite.GetType().Name)
      End If
    End Function

    Public Function WriteElementsToXmlNode(node As XmlNode) As List(Of XmlNode)
      Dim result As List(Of XmlNode) = New List(Of XmlNode)

      ' Returns one written node per element, in the order GetElements yields them; for example,
      ' three elements give a list of three nodes.
      For Each obj As T In Me.GetElements
        result.Add(Me.WriteElementToXmlNode(node, obj))
      Next

      Return result
    End Function

    Private Function GetElements() As IEnumerable(Of T)
      If (Me.ComparisonPredicate IsNot Nothing) Then
        ' Only a copy is sorted, so the bound collection keeps its own order. List.Sort is not
        ' stable, so elements that compare equal may swap places.
        Dim lst = Me.ObjectToWrite.ToList
        lst.Sort(Me.ComparisonPredicate)
        Return lst
      Else
        Return Me.ObjectToWrite
      End If
    End Function

    ''' <summary>
    ''' Overridable hook for writing one element. The default hands the element and its parent node
    ''' to ObjectXmlHelper.
    ''' </summary>
    Public Overridable Function WriteElementToXmlNode(node As XmlNode, ByVal element As T) As XmlNode
      Return ObjectXmlHelper.WriteToXmlNode(element, node)
    End Function

  End Class


  Public MustInherit Class GenericXmlWriter(Of T)
    Inherits ObjectXmlWriter

    ''' <summary>
    ''' Shadows the untyped base property. The getter uses CType, so the stored object must convert
    ''' to T.
    ''' </summary>
    Public Shadows Property ObjectToWrite() As T
      Get
        Return CType(MyBase.ObjectToWrite, T)
      End Get
      Set(value As T)
        MyBase.ObjectToWrite = value
      End Set
    End Property

    Public Overrides Function CanWrite(objectType As Type) As Boolean
      ' True for T itself and for every type that derives from or implements T.
      Return GetType(T).IsAssignableFrom(objectType)
    End Function


  End Class

  Public MustInherit Class ObjectXmlWriter
    Inherits ObjectWriter

    Protected Overridable ReadOnly Property DefaultXmlTypeNameResolver() As XmlTypeNameResolver
      Get
        Return Nothing
      End Get
    End Property

    Public Overloads Function WriteToXml() As String
      ' Uses the resolver the subclass supplies. The base class returns Nothing here.
      Return Me.WriteToXml(Me.DefaultXmlTypeNameResolver)
    End Function

    Public Overloads Function WriteToXml(nameResolver As XmlTypeNameResolver) As String
      ' The resolver is attached to the new document before anything is written into it.
      Dim doc As New NameResolutionXmlDocument() With {
      .NameResolver = nameResolver
      }
      Me.WriteToXmlDocument(doc)
      Return XmlTools.WriteIndentedXml(doc)
    End Function

    Public Sub WriteToXmlDocument(document As XmlDocument)
      ' The document itself is the parent node, with container creation on.
      Me.WriteToXmlNode(document, True)
    End Sub

    Public Function WriteToXmlNode(node As XmlNode) As XmlNode
      Return Me.WriteToXmlNode(node, True)
    End Function

    Public Function WriteToXmlNode(node As XmlNode, ByVal createContainerNode As Boolean) As XmlNode
      ' Precondition: an object must be bound before any write starts.
      If (Me.ObjectToWrite Is Nothing) Then
        Throw New InvalidOperationException("Missing object to write from.")
      End If

      Dim newNode As XmlNode = Nothing

      ' InternalWriteToXmlNode runs inside InvokeWrite. The lambda stores its result in newNode so
      ' it can be returned afterwards.
      Me.InvokeWrite(Sub()
                       newNode = Me.InternalWriteToXmlNode(node, createContainerNode)
                     End Sub)

      Return newNode
    End Function

    Protected MustOverride Function InternalWriteToXmlNode(ByVal node As System.Xml.XmlNode, ByVal createContainerNode As Boolean) As XmlNode

  End Class

  <AttributeUsage(AttributeTargets.Class, [AllowMultiple]:=False)>
  Public Class ObjectXmlWriterAttribute
    Inherits ObjectWriterAttribute

    Public Sub New(readerType As Type)
      MyBase.New(readerType)

      ' A Nothing type is passed to the base and is not checked here. Any other type is checked
      ' when the attribute instance is created, which happens when reflection reads it.
      If (readerType IsNot Nothing) Then
        If (Not GetType(ObjectXmlWriter).IsAssignableFrom(readerType)) Then
          Throw New ArgumentException(String.Format("{0} does not inherit from {1}", readerType.FullName, GetType(ObjectXmlWriter).Name), NameOf(readerType))
        End If
      End If
    End Sub

  End Class

End Namespace
