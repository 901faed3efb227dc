Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Namespace Serialization.Json

  Public Class JsonAmbiguousTypeReader
    Inherits JsonConverter

    Private Shared _AmbiguousJsonTypeResolvers As New Dictionary(Of Type, List(Of Tuple(Of Type, JsonCanReadAttribute)))
    Private m_AmbiguousType As Type

    Private ReadOnly Property JsonTypeResolvers As List(Of Tuple(Of Type, JsonCanReadAttribute))
      Get
        Dim value As List(Of Tuple(Of Type, JsonCanReadAttribute))

        SyncLock _AmbiguousJsonTypeResolvers
          If Not _AmbiguousJsonTypeResolvers.ContainsKey(m_AmbiguousType) Then
            _AmbiguousJsonTypeResolvers.Add(m_AmbiguousType, ListAmbiguousJsonTypeResolvers(m_AmbiguousType))
          End If

          value = _AmbiguousJsonTypeResolvers(m_AmbiguousType)
        End SyncLock

        Return value
      End Get
    End Property

    Public Overrides ReadOnly Property CanWrite As Boolean
      Get
        Return False
      End Get
    End Property

    Public Overrides Function CanConvert(objectType As Type) As Boolean
      Return objectType Is m_AmbiguousType
    End Function

    Sub New(ByVal ambiguousType As Type)
      m_AmbiguousType = ambiguousType
    End Sub

    Public Overrides Function ReadJson(reader As JsonReader, objectType As Type, existingValue As Object, serializer As JsonSerializer) As Object
      ' create implementation of JsonConverter to parse AmbiguousType. That is to say, uses the information available to determine which type is valid,
      ' uses this type as target and warp json deserialization with it
      Dim jo As JObject
      Dim genericObjectType As Type

      ' load jObject from stream to determine which Type to use as target of json serialization
      jo = JObject.Load(reader)

      genericObjectType = Nothing
      For Each jsonTypeResolver In Me.JsonTypeResolvers
        If jsonTypeResolver.Item2.CanRead(jsonTypeResolver.Item1, jo) Then
          genericObjectType = jsonTypeResolver.Item1
          Exit For
        End If
      Next

      ' generic type not found, an exception is raised
      If genericObjectType Is Nothing Then
        Throw New Exception(String.Format("Json deserialization of {0} failed due to unrecognized json content." & vbCrLf & vbCrLf & "{1}" _
                                          , Me.m_AmbiguousType.Name _
                                          , jo.ToString(Formatting.Indented)))
      End If

      ' returns the object of GenericType, thus converting it back to the requested type.
      Return jo.ToObject(genericObjectType, serializer)
    End Function

    Public Overrides Sub WriteJson(writer As JsonWriter, value As Object, serializer As JsonSerializer)
      Throw New NotImplementedException("LogicalResourceTreeNodeJsonReader.WriteJson should never be called")
    End Sub

    Private Shared Function ListAmbiguousJsonTypeResolvers(ByVal ambiguousType As Type) As List(Of Tuple(Of Type, JsonCanReadAttribute))
      ' scan types matching and parse them for all JSonCanReadAttributes
      Dim currentAttributes() As JsonCanReadAttribute
      Dim currentType As Type
      Dim allAttributes As New List(Of Tuple(Of Type, JsonCanReadAttribute))

      For Each currentType In ambiguousType.Assembly.GetTypes()
        If ambiguousType.IsAssignableFrom(currentType) Then
          currentAttributes = currentType.GetCustomAttributes(GetType(JsonCanReadAttribute), True).[OfType](Of JsonCanReadAttribute).ToArray()
          If currentAttributes.Count <> 0 Then
            allAttributes.Add(New Tuple(Of Type, JsonCanReadAttribute)(currentType, currentAttributes(0)))
          End If
        End If
      Next

      Return allAttributes
    End Function

  End Class


End Namespace
