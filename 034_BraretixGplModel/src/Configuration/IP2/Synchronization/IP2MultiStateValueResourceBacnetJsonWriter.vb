' Writes a multi-state value resource. After the base virtual properties, it adds a "state-text"
' array built from the resource format's state names. When the format yields no states, it falls
' back to the binary state names.
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP2.Synchronization
  <ObjectAttributeProvider(GetType(IP2MultiStateValueResourceJsonAttributeProvider))>
  Public Class IP2MultiStateValueResourceBacnetJsonWriter
    Inherits IP2ObjectValueResourceBacnetJsonWriter

    Public Shadows Property ObjectToWrite As IP2BacnetMultiStateValueResource
      Get
        Return DirectCast(MyBase.ObjectToWrite, IP2BacnetMultiStateValueResource)
      End Get
      Set(value As IP2BacnetMultiStateValueResource)
        MyBase.ObjectToWrite = value
      End Set
    End Property

    Public Overrides Function CanWrite(objectType As Type) As Boolean
      Return GetType(IP2BacnetMultiStateValueResource).IsAssignableFrom(objectType)
    End Function

    Protected Overrides Sub WriteVirtualPropertiesToJObject(rootNode As JContainer)
      MyBase.WriteVirtualPropertiesToJObject(rootNode)
      ' The state texts are written after the base properties, so they land in the same root node.
      WriteStateTexts(rootNode)
    End Sub

    Private Sub WriteStateTexts(rootNode As JContainer)
      Dim statesNames As List(Of String) = EnumStatesHelper.GetStatesFromFormat(ObjectToWrite.ResourceFormat, ObjectToWrite.Project)

      ' When the format produces an empty list, the binary state names for a Nothing format are
      ' used instead, so the array is not left empty by this step.
      If statesNames.Count = 0 Then
        statesNames = EnumStatesHelper.GetBinaryStatesFromFormat(Nothing, ObjectToWrite.Project)
      End If

      Dim stateNamesProperty = DirectCast(JsonTools.CreatePropertyFromPath(rootNode, "state-text"), JProperty)
      Dim jarray = New JArray()
      For Each name In statesNames
        jarray.Add(name)
      Next
      ' The property's value is replaced with a new array each time, so repeated writes do not
      ' accumulate names.
      stateNamesProperty.Value = jarray
    End Sub
  End Class
End Namespace
