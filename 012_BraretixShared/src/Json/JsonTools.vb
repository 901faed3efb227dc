' Helpers over Newtonsoft JToken trees that read values by path, convert them to typed values, and
' create nested properties along slash-separated paths. Read fetches the raw token and gives
' Nothing when the path has no match. Read(Of T) turns both a missing token and a failed
' conversion into JSonReadException, and the Try, CanRead and default-value forms turn any failure
' into False or a fallback. The writing side runs WriteElementValueFromPath, then
' CreatePropertyFromPath, which calls AppendProperty for each missing segment.
Imports Newtonsoft.Json.Linq

Namespace Json

  Public Class JsonTools
#Region "Constructor - hidden"

    Private Sub New()

    End Sub

#End Region

#Region "Reading"

    ''' <summary>
    ''' Returns True whenever TryRead succeeds, and that includes a path that matches nothing,
    ''' because Read returns Nothing in that case; it returns False only when the node is Nothing or
    ''' the path can't be evaluated.
    ''' </summary>
    Public Shared Function CanRead(node As JToken, path As String) As Boolean
      Dim result As JToken = Nothing

      If Not TryRead(node, path, result) Then
        Return False
      Else
        Return True
      End If

    End Function

    ''' <summary>
    ''' Unlike the untyped form, the token must exist and must convert to T.
    ''' </summary>
    Public Shared Function CanRead(Of T)(node As JToken, path As String) As Boolean
      Dim result As T

      If Not TryRead(Of T)(node, path, result) Then
        Return False
      Else
        Return True
      End If

    End Function

    Public Shared Function Read(node As JToken, path As String) As JToken
      If node Is Nothing Then
        Throw New ArgumentNullException("node", String.Format("{0} argument cannot be null", "node"))
      End If

      ' SelectToken returns Nothing for an unmatched path rather than throwing, so callers must
      ' check the result.
      Return node.SelectToken(path)

    End Function

    Public Shared Function Read(Of T)(node As JToken, path As String) As T
      Dim token As JToken = JsonTools.Read(node, path)

      If token Is Nothing Then
        Throw New JSonReadException(node, path, String.Format("'{0}'' cannot be found under JSON node at '{1}'", path, node.Path))
      End If

      Try
        Return JsonTools.GetTokenAs(Of T)(token)
      Catch ex As Exception
        Throw New JSonReadException(node, path, ex.Message, ex)
      End Try

    End Function

    ''' <summary>
    ''' Any failure gives defaultValue, including a Nothing node or a malformed path; e.g. Read(Of
    ''' Integer)(node, "a", 5) returns 5 when "a" is absent or holds "x".
    ''' </summary>
    Public Shared Function Read(Of T)(node As JToken, path As String, defaultValue As T) As T

      Try
        Return Read(Of T)(node, path)
      Catch ex As Exception
        Return defaultValue
      End Try

    End Function

    Public Shared Function TryRead(node As JToken, path As String, ByRef returnedValue As JToken) As Boolean
      Try
        ' returnedValue can be set to Nothing while the method still returns True.
        returnedValue = JsonTools.Read(node, path)
        Return True
      Catch ex As Exception
        Return False
      End Try

    End Function

    Public Shared Function TryRead(Of T)(node As JToken, path As String, ByRef returnedValue As T) As Boolean
      Try
        returnedValue = JsonTools.Read(Of T)(node, path)
        Return True
      Catch ex As Exception
        Return False
      End Try

    End Function

    ''' <summary>
    ''' A missing token leaves returnedValue unchanged, and a Nothing node still throws.
    ''' </summary>
    Public Shared Function ReadIfAvailable(node As JToken, path As String, ByRef returnedValue As JToken) As Boolean
      Dim result As JToken = Read(node, path)

      If result Is Nothing Then
        Return False
      Else
        returnedValue = result
        Return True
      End If

    End Function

    ''' <summary>
    ''' Absence gives False, but a token that is present and can't be converted throws
    ''' JSonReadException.
    ''' </summary>
    Public Shared Function ReadIfAvailable(Of T)(node As JToken, path As String, ByRef returnedValue As T) As Boolean
      Dim result As JToken = Read(node, path)

      If result Is Nothing Then
        Return False
      Else
        Try
          returnedValue = JsonTools.GetTokenAs(Of T)(result)
        Catch ex As Exception
          Throw New JSonReadException(node, path, ex.Message, ex)
        End Try

        Return True
      End If

    End Function

    ''' <summary>
    ''' Conversion uses ToObject, and a failure is rethrown with the token's path and the target
    ''' type's name.
    ''' </summary>
    Public Shared Function GetTokenAs(Of T)(token As JToken) As T
      Try
        Return token.ToObject(Of T)()
      Catch ex As Exception
        Throw New InvalidOperationException(String.Format("{0} cannot be converted to {1}", token.Path, GetType(T).Name), ex)
      End Try

    End Function

#End Region

#Region "Writing"

    ''' <summary>
    ''' Creates any missing segments first, then overwrites the value of the resolved property; a
    ''' value that isn't a JToken is wrapped in a JValue.
    ''' </summary>
    Public Shared Function WriteElementValueFromPath(parentNode As JContainer, path As String, value As Object) As JProperty
      Dim propertyToSet As JProperty

      propertyToSet = JsonTools.CreatePropertyFromPath(parentNode, path)

      If TypeOf (value) Is JToken Then
        propertyToSet.Value = value
      Else
        propertyToSet.Value = New JValue(value)
      End If

      Return propertyToSet

    End Function

    Public Shared Function CreatePropertyFromPath(parentNode As JContainer, path As String) As JContainer
      Dim splitPath() As String
      Dim currentNode As JToken
      Dim nextNode As JToken

      ' Both slash kinds split segments and empty entries are dropped, so "a//b/" and "a\b" both
      ' give a, b; each segment then goes to SelectToken as a path expression.
      splitPath = path.Split(New Char() {"\"c, "/"c}, StringSplitOptions.RemoveEmptyEntries)
      currentNode = parentNode

      For i As Integer = 0 To splitPath.Length - 1
        nextNode = Nothing

        If TypeOf (currentNode) Is JObject Then
          nextNode = CType(currentNode, JObject).SelectToken(splitPath(i), False)
        ElseIf TypeOf (currentNode) Is JProperty Then
          nextNode = CType(currentNode, JProperty).Value.SelectToken(splitPath(i), False)
        End If

        ' e.g. "a/b" on {}: "a" is appended to the object, then "b" is added under a by replacing
        ' a's value with a new object, giving {"a":{"b":...}}.
        If nextNode Is Nothing Then
          nextNode = AppendProperty(currentNode, splitPath(i))
        End If

        currentNode = nextNode
      Next

      ' A token found by SelectToken is a value rather than a property, so an object that ends the
      ' path is reported as its parent; with an empty path the loop is skipped and parentNode
      ' itself is judged here.
      If TypeOf (currentNode) Is JObject And currentNode.Parent IsNot Nothing Then
        Return currentNode.Parent
      ElseIf (TypeOf (currentNode) Is JValue OrElse TypeOf (currentNode) Is JArray) AndAlso TypeOf (currentNode.Parent) Is JProperty Then
        ' A scalar or array value that ends the path is reported as the property holding it.
        Return currentNode.Parent
      Else
        Return currentNode
      End If

    End Function

    ''' <summary>
    ''' Adds the property to an object parent, or to a new object that replaces a property's value
    ''' or a JValue; for any other parent it comes back unattached.
    ''' </summary>
    Public Shared Function AppendProperty(parentNode As JToken, propertyName As String) As JProperty
      Dim currentProperty As JProperty
      Dim valueObject As JObject
      Dim valueProperty As JProperty

      valueProperty = New JProperty(propertyName)

      If TypeOf (parentNode) Is JProperty Then
        currentProperty = CType(parentNode, JProperty)

        If TypeOf (currentProperty.Value) Is JObject Then
          CType(currentProperty.Value, JObject).Add(valueProperty)
        Else
          valueObject = New JObject
          valueObject.Add(valueProperty)

          currentProperty.Value = valueObject
        End If
      ElseIf TypeOf (parentNode) Is JObject Then
        CType(parentNode, JObject).Add(valueProperty)
      ElseIf TypeOf (parentNode) Is JValue Then

        valueObject = New JObject
        valueObject.Add(valueProperty)

        ' A JValue is replaced through its owning property, so here the value must sit directly
        ' under a JProperty.
        CType(parentNode.Parent, JProperty).Value = valueObject
      End If

      Return valueProperty

    End Function

#End Region

#Region "Select"

    Public Shared Function SelectToken(node As JToken, path As String) As JToken
      Return node.SelectToken(path)
    End Function

    Public Shared Function SelectToken(Of T As JToken)(node As JToken, path As String) As T
      Return CType(node.SelectToken(path), T)
    End Function

    ''' <summary>
    ''' Gives False both for an unmatched path and for a token of another type, which fails the
    ''' cast.
    ''' </summary>
    Public Shared Function TrySelectToken(Of T As JToken)(node As JToken, path As String, ByRef returnedToken As T) As Boolean
      Try

        returnedToken = CType(node.SelectToken(path), T)

        If returnedToken Is Nothing Then
          Return False
        End If
      Catch ex As Exception
        Return False
      End Try
      Return True
    End Function

    Public Shared Function SelectTokens(node As JToken, path As String) As IEnumerable(Of JToken)
      Return node.SelectTokens(path)
    End Function

    Public Shared Function SelectProperty(node As JToken, path As String) As JProperty
      If node Is Nothing Then
        Throw New ArgumentException("'node' argument cannot be null")
      ElseIf path Is Nothing Then
        Throw New ArgumentException("'path' argument cannot be null")
      End If

      ' Returns the property that owns the matched token, or Nothing when nothing matches or the
      ' token is the root or an array element.
      Return TryCast(node.SelectToken(path)?.Parent, JProperty)
    End Function


#End Region

  End Class

End Namespace
