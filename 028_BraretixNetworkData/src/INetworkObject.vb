Imports Braretix.Network.Data.Services

''' <summary> Represents a network object which provides basic functionalities
''' for services and hierarchical search. </summary>
Public Interface INetworkObject

  Property Name() As String

  ReadOnly Property Owner() As INetworkObject

  ReadOnly Property Path() As String

  ''' <summary> Allows to get owner of a given type, possibly itself, by searching up in the hierarchy
  ''' of objects. </summary>
  ''' <typeparam name="T"> Specifies the type of object to get. </typeparam>
  Function GetOwnerOfType(Of T As INetworkObject)() As T

  ''' <summary> Allows to get owner of given type, possibly itself, by searching up in the hierarchy
  ''' of objects. </summary>
  Function GetOwnerOfType(ByVal type As Type) As INetworkObject

  ''' <summary> Gets collections of child objects, which can be used to search in. </summary>
  Function GetChildLists() As IEnumerable(Of IEnumerable(Of INetworkObject))

  ''' <summary> Returns the root of the hierarchy of objects. </summary>
  Function GetRoot() As INetworkObject

  ''' <summary> Adds the given service object. </summary>
  Sub AddService(ByVal service As IService)

  ''' <summary> Gets the service of given type. </summary>
  Function GetService(Of T As IService)() As T

  ''' <summary> Gets the service of given type. </summary>
  Function GetService(ByVal serviceType As Type) As IService

  ''' <summary> Removes the service of given type. </summary>
  Function RemoveService(Of T As IService)() As T

  ''' <summary> Removes the service of given type. </summary>
  Function RemoveService(ByVal serviceType As Type) As IService

  ''' <summary> Searches amongst child objects for the first that matches
  ''' the given type and predicate. </summary>
  ''' <typeparam name="T"> The type of object to search for. </typeparam>
  ''' <param name="predicate"> Filter criteria. </param>
  Function FindFirstObject(Of T As INetworkObject)(ByVal predicate As Predicate(Of T)) As T

  ''' <summary> Searches child items that are of given type T. Filters
  ''' found items with given predicate. </summary>
  ''' <typeparam name="T"> The type of object to search for. </typeparam>
  ''' <param name="predicate"> Filter criteria. </param>
  ''' <param name="result"> Specifies the list to which add found items. </param>
  ''' <param name="maximum"> Specifies the maximum number of records to find. </param>
  Function FindObjects(Of T As INetworkObject)(ByVal predicate As Predicate(Of T), ByVal result As IList(Of T), ByVal maximum As Integer) As IEnumerable(Of T)

  ''' <summary> Returns the relative path from this object to the given one. </summary>
  ''' <param name="relativeToObject"> Specifies the object to end the path to. </param>
  Function GetRelativePath(ByVal relativeToObject As INetworkObject) As String

End Interface
