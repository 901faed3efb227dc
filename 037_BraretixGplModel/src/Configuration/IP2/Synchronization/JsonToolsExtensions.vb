' Each function passes its arguments straight through and returns the JsonTools result unchanged.
' What happens on a missing path or a Nothing node is therefore whatever JsonTools does.
Imports System.Runtime.CompilerServices
Imports Braretix.Shared.Json
Imports Newtonsoft.Json.Linq

''' <summary>
''' The JsonTools helpers in the extension form the SmartSense IP2 readers and writers call them in
''' (node.ReadIfAvailable(...), node.WriteElementValueFromPath(...)): each forwards to JsonTools.
''' </summary>
Public Module JsonToolsExtensions

  ''' <summary>
  ''' ByRef carries the value that was read back to the caller, and the Boolean is the JsonTools
  ''' result.
  ''' </summary>
  <Extension>
  Public Function ReadIfAvailable(Of T)(node As JToken, path As String, ByRef returnedValue As T) As Boolean
    Return JsonTools.ReadIfAvailable(Of T)(node, path, returnedValue)
  End Function

  <Extension>
  Public Function WriteElementValueFromPath(parentNode As JContainer, path As String, value As Object) As JProperty
    Return JsonTools.WriteElementValueFromPath(parentNode, path, value)
  End Function

  <Extension>
  Public Function CreatePropertyFromPath(parentNode As JContainer, path As String) As JContainer
    Return JsonTools.CreatePropertyFromPath(parentNode, path)
  End Function

  <Extension>
  Public Function AppendProperty(parentNode As JToken, propertyName As String) As JProperty
    Return JsonTools.AppendProperty(parentNode, propertyName)
  End Function

  ''' <summary>
  ''' The type argument is limited to JToken subclasses, so callers can ask for a JObject or a
  ''' JArray directly.
  ''' </summary>
  <Extension>
  Public Function SelectToken(Of T As JToken)(node As JToken, path As String) As T
    Return JsonTools.SelectToken(Of T)(node, path)
  End Function

End Module
