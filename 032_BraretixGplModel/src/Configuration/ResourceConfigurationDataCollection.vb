' Holds a list of IResourceConfigurationData items together with a Context object. Shared helpers
' search a given collection by each item's Context, by runtime type, or by both. The single-result
' helpers return the first match in list order, or Nothing when none matches. The list helpers
' always build a new list, which may be empty. Every helper dereferences the collection argument,
' so passing Nothing throws.
Namespace Configuration
  Public Class ResourceConfigurationDataCollection
    Implements IResourceConfigurationDataCollection

    Private _Context As Object
    Private _Data As List(Of IResourceConfigurationData)

    Public Property Context As Object Implements IResourceConfigurationDataCollection.Context
      Get
        Return _Context
      End Get
      Set(value As Object)
        _Context = value
      End Set
    End Property

    Public ReadOnly Property Data As List(Of IResourceConfigurationData) Implements IResourceConfigurationDataCollection.Data
      Get
        Return _Data
      End Get
    End Property

    Public ReadOnly Property IsEmpty As Boolean Implements IResourceConfigurationDataCollection.IsEmpty
      Get
        Return Data.Count = 0
      End Get
    End Property

    Public Sub New()
      _Data = New List(Of IResourceConfigurationData)
    End Sub

    ''' <summary>
    ''' The items are copied into a new list, so later changes to the source sequence do not affect
    ''' this collection. A Nothing argument makes AddRange throw.
    ''' </summary>
    Public Sub New(data As IEnumerable(Of IResourceConfigurationData))
      _Data = New List(Of IResourceConfigurationData)
      Me.Data.AddRange(data)
    End Sub

    Public Shared Function GetData(collection As ResourceConfigurationDataCollection, context As Object) As IResourceConfigurationData
      ' Object.Equals treats two Nothing values as equal, so a Nothing context matches items whose
      ' Context is Nothing.
      Return collection.Data.FirstOrDefault(Function(d) Object.Equals(d.Context, context))
    End Function

    Public Shared Function GetData(Of T As IResourceConfigurationData)(collection As ResourceConfigurationDataCollection) As T
      ' IsInstanceOfType also accepts subclasses and implementers of T. When nothing matches,
      ' DirectCast passes Nothing through.
      Return DirectCast(collection.Data.FirstOrDefault(Function(d) GetType(T).IsInstanceOfType(d)), T)
    End Function

    Public Shared Function GetData(Of T As IResourceConfigurationData)(collection As ResourceConfigurationDataCollection, context As Object) As T
      Return DirectCast(collection.Data.FirstOrDefault(Function(d) GetType(T).IsInstanceOfType(d) AndAlso Object.Equals(d.Context, context)), T)
    End Function

    Public Shared Function GetAllData(collection As ResourceConfigurationDataCollection, context As Object) As List(Of IResourceConfigurationData)
      Return collection.Data.Where(Function(d) Object.Equals(d.Context, context)).ToList()
    End Function

    Public Shared Function GetAllData(Of T As IResourceConfigurationData)(collection As ResourceConfigurationDataCollection) As List(Of T)
      ' Cast cannot fail here because the Where step has already kept only instances of T.
      Return collection.Data.Where(Function(d) GetType(T).IsInstanceOfType(d)).Cast(Of T)().ToList()
    End Function

    Public Shared Function GetAllData(Of T As IResourceConfigurationData)(collection As ResourceConfigurationDataCollection, context As Object) As List(Of T)
      Return collection.Data.Where(Function(d) GetType(T).IsInstanceOfType(d) AndAlso Object.Equals(d.Context, context)).Cast(Of T)().ToList()
    End Function
  End Class
End Namespace
