Imports Newtonsoft.Json.Linq
Imports Braretix.Shared.Json
Imports Braretix.Shared.ObjectWrite.Json
Imports Braretix.Shared.Properties

Namespace ObjectWrite.Json
''' <summary>
''' Generic writer for Collection 
''' </summary>
Public Class GenericCollectionJsonWriter(Of T) : Inherits GenericJsonWriter(Of IEnumerable(Of T))

  Private _Representation As JsonCollectionRepresentation
  Public ReadOnly Property Representation As JsonCollectionRepresentation
    Get
      Return Me._Representation
    End Get
  End Property

  Private _RootNodeName As String
  Public ReadOnly Property RootNodeName As String
    Get
      Return Me._RootNodeName
    End Get
  End Property

  ''' <summary>
  ''' <inheritdoc/>
  ''' </summary>
  ''' <remarks>
  ''' Defaukt constructor with object name for node name
  ''' </remarks>
  Public Sub New()
    Me.New(Nothing)
  End Sub

  ''' <summary>
  ''' <inheritdoc/>
  ''' </summary>
  ''' <param name="rootNodeName">Explicit root node name</param>
  Public Sub New(rootNodeName As String)
    Me.New(rootNodeName, JsonCollectionRepresentation.AsArray)
  End Sub

  ''' <summary>
  ''' <inheritdoc/>
  ''' </summary>
  ''' <param name="rootNodeName">Explicit root node name</param>
  ''' <param name="representation">Collection representation</param>
  Public Sub New(rootNodeName As String, representation As JsonCollectionRepresentation)
    Me._RootNodeName = rootNodeName
    Me._Representation = representation
  End Sub

  Protected Overrides Function InternalWriteToJToken(node As JToken, createContainerNode As Boolean) As JToken

    ' When no container is created, the given node must already be a JProperty or the DirectCast
    ' throws.
    Dim collectionProperty = DirectCast(If(createContainerNode, JsonTools.AppendProperty(node, Me.GetRootNodeName()), node), JProperty)

    ' Any non-zero Representation writes an object, zero an array; an empty collection gives an
    ' empty one.
    Dim createdCollection = If(CInt(Me.Representation) <> 0, CType(New JObject(), JContainer), New JArray())

    For Each current In Me.ObjectToWrite
      ' The same flag tells the helper the container is an object rather than an array.
      ObjectJsonHelper.WriteToJToken(current, createdCollection, CInt(Me.Representation) <> 0, Me.WriterResolver)
    Next

    collectionProperty.Value = createdCollection

    ' Returns the property, not the collection.
    Return collectionProperty

  End Function

  ''' <summary>
  ''' Get the root node name for the current object
  ''' </summary>
  Private Function GetRootNodeName() As String

    ' An empty name counts as not set.
    If Not String.IsNullOrEmpty(Me.RootNodeName) Then
      Return Me.RootNodeName
    End If

    ' Looks on the runtime collection type, including base classes.
    If Me.ObjectToWrite.GetType().IsDefined(GetType(JsonPropertyNameAttribute), True) Then
      Return (DirectCast(Me.ObjectToWrite.GetType().GetCustomAttributes(GetType(JsonPropertyNameAttribute), True)(0), JsonPropertyNameAttribute)).Name
    End If

    ' For a List(Of Integer) this is "List`1".
    Return Me.ObjectToWrite.GetType().Name

  End Function

End Class
End Namespace
