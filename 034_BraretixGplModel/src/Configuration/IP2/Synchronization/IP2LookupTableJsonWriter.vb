' Writes the lookup table's entries as a JSON array of objects and hands every other property to
' the component base writer. The array ends just before the second entry whose X and Y are both
' zero.
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP2.Synchronization
  <ObjectAttributeProvider(GetType(IP2LookupTableJsonAttributeProvider))>
  Public Class IP2LookupTableJsonWriter
    Inherits ComponentJsonWriter

    Public Shadows Property ObjectToWrite As BacnetIPLookupTable
      Get
        Return DirectCast(MyBase.ObjectToWrite, BacnetIPLookupTable)
      End Get
      Set(value As BacnetIPLookupTable)
        MyBase.ObjectToWrite = value
      End Set
    End Property

    Public Overrides Function CanWrite(objectType As Type) As Boolean
      Return GetType(BacnetIPLookupTable).IsAssignableFrom(objectType)
    End Function

    Protected Overrides Sub WritePropertyToJObject(prop As ObjectProperty, node As JContainer)
      If prop Is ObjectToWrite.Entries Then
        WriteEntriesToJObject(node)
      Else
        MyBase.WritePropertyToJObject(prop, node)
      End If
    End Sub

    Private Sub WriteEntriesToJObject(node As JToken)
      Dim array = New JArray()
      ' This flag counts all-zero entries, so the first (0,0) entry is still written. Example:
      ' (1,5), (0,0), (2,3), (0,0), (0,0) writes three objects and stops at the fourth entry.
      Dim allZeroFound As Boolean = False
      For Each entry In ObjectToWrite.Entries.Value
        Dim sub_node = New JObject()
        If entry.XValue.Value = 0 AndAlso entry.YValue.Value = 0 Then
          If allZeroFound Then Exit For
          allZeroFound = True
        End If
        ObjectJsonHelper.WriteToJToken(entry, sub_node, WriterResolver)
        array.Add(sub_node)
      Next

      ' A JProperty gets the array as its value, and any other container gets it appended. Other
      ' token kinds receive nothing.
      If TypeOf node Is JProperty Then
        DirectCast(node, JProperty).Value = array
      ElseIf TypeOf node Is JContainer Then
        DirectCast(node, JContainer).Add(array)
      End If
    End Sub
  End Class
End Namespace
