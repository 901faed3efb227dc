' Maps a lookup table to JSON and back by entry position. The attribute provider hides the table's
' Name from JSON. Both the reader and the matching writer point to this provider through
' ObjectAttributeProvider. The reader sends the Entries property to its own array routine and
' every other property to the component base reader.
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP2.Synchronization
  Public Class IP2LookupTableJsonAttributeProvider
    Inherits ComponentJsonAttributeProvider

    Public Overrides Function CanProvide(objectType As Type) As Boolean
      Return GetType(BacnetIPLookupTable).IsAssignableFrom(objectType)
    End Function

    Public Overrides Sub GetPropertiesAttributes(container As IObjectPropertyContainer, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
      MyBase.GetPropertiesAttributes(container, propertyAttributes)
      Dim lookupTable = TryCast(container, BacnetIPLookupTable)
      If lookupTable IsNot Nothing Then
        ' JsonVisibleAttribute(False) keeps the table's Name out of the JSON this provider
        ' describes.
        propertyAttributes.AddAttribute(lookupTable.Name, New JsonVisibleAttribute(False))
      End If
    End Sub
  End Class

  <ObjectAttributeProvider(GetType(IP2LookupTableJsonAttributeProvider))>
  Public Class IP2LookupTableJsonReader
    Inherits ComponentJsonReader

    Public Shadows Property ObjectToRead As BacnetIPLookupTable
      Get
        Return DirectCast(MyBase.ObjectToRead, BacnetIPLookupTable)
      End Get
      Set(value As BacnetIPLookupTable)
        MyBase.ObjectToRead = value
      End Set
    End Property

    Public Overrides Function CanRead(objectType As Type) As Boolean
      Return GetType(BacnetIPLookupTable).IsAssignableFrom(objectType)
    End Function

    Protected Overrides Sub ReadPropertyFromJObject(prop As ObjectProperty, node As JContainer)
      ' This is a reference comparison against the table's own Entries property object, not a name
      ' match.
      If prop Is ObjectToRead.Entries Then
        ReadEntriesFromJObject(node)
      Else
        MyBase.ReadPropertyFromJObject(prop, node)
      End If
    End Sub

    ''' <summary>
    ''' JSON elements overwrite the existing entries in order, and no entry is ever created. If the
    ''' node is not a JArray, nothing changes. Example: a table of 8 entries and an array of 3 fills
    ''' entries 0 to 2, then calls ResetValuesFromIndex(3).
    ''' </summary>
    Private Sub ReadEntriesFromJObject(node As JContainer)
      Dim array = TryCast(node, JArray)
      If array IsNot Nothing Then
        For i As Integer = 0 To array.Count - 1
          ' DirectCast throws if an element is a plain value rather than an object or array.
          Dim subNode = DirectCast(array(i), JContainer)

          Dim entry As BacnetIPLookupTableEntry = Nothing
          If i < ObjectToRead.Entries.Value.Count Then
            entry = ObjectToRead.Entries.Value(i)
          Else
            ' Elements beyond the table's current entry count are ignored.
            Exit For
          End If

          ObjectJsonHelper.ReadFromJToken(entry, subNode, ReaderResolver)
        Next
        ObjectToRead.ResetValuesFromIndex(array.Count)
      End If
    End Sub
  End Class
End Namespace
