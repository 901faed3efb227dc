Namespace ObjectRead.Json
  ''' <summary>
  ''' Reads one property of an object by reflection from the JSON node at JsonPath.
  ''' </summary>
  Public Interface IJsonProperyReflectionReadInfo

    ReadOnly Property PropName As String
    ReadOnly Property JsonPath As String

    Function ReadIfAvailable(obj As Object, node As Newtonsoft.Json.Linq.JToken) As Boolean

  End Interface
End Namespace
