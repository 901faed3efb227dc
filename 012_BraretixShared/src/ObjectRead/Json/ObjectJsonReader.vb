Imports Braretix.Shared.Collections.Trees.Extensions
Imports Newtonsoft.Json.Linq

Namespace ObjectRead.Json
  ''' <summary>
  ''' Base class for json readers.
  ''' </summary>
  ''' <remarks></remarks>
  Public MustInherit Class ObjectJsonReader
    Inherits ObjectReader

#Region "Members"

    Private m_DefaultJsonReaderTypeResolver As JsonReaderTypeResolver

#End Region

#Region "Constructor"

    Protected Sub New()

    End Sub

#End Region

#Region "Tools"

    ''' <summary>
    ''' Indicates whether the type is readable based on the Value
    ''' of the property pointed by the JsonCanRead attribute path specified
    ''' for the type.
    ''' </summary>
    ''' <param name="type"></param>
    ''' <param name="token"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CanReadFromJObject(type As Type, token As JObject) As Boolean
      Dim isReadable As Boolean

      isReadable = False

      ' Walks the type and its base types; every JsonCanRead attribute found must accept the
      ' token, and with none found the result is False.
      While type IsNot Nothing
        Dim readerAttr As Serialization.Json.JsonCanReadAttribute

        ' inherit False makes each level contribute only its own attribute, so none is checked
        ' twice.
        readerAttr = CType(type.GetCustomAttributes(GetType(Serialization.Json.JsonCanReadAttribute), False).FirstOrDefault(), Serialization.Json.JsonCanReadAttribute)

        If readerAttr IsNot Nothing Then
          If readerAttr.CanRead(type, token) Then
            isReadable = True
          Else
            ' One rejecting attribute ends the walk, whatever the other levels say.
            Return False
          End If
        End If

        type = type.BaseType
      End While

      Return isReadable

    End Function

#End Region

#Region "Reading"

    Public Overridable ReadOnly Property DefaultJsonReaderTypeResolver As JsonReaderTypeResolver
      Get
        If Me.m_DefaultJsonReaderTypeResolver Is Nothing Then
          ' Taken from the first JSON reader among the ancestors and cached, so later changes to
          ' the tree are not seen.
          Me.m_DefaultJsonReaderTypeResolver = TryCast(Me.Ancestors.FirstOrDefault(Function(n) TypeOf (n) Is ObjectJsonReader), ObjectJsonReader)?.DefaultJsonReaderTypeResolver

          'Fallback resolver
          If Me.m_DefaultJsonReaderTypeResolver Is Nothing Then
            ' Fallback scans the assembly holding this library.
            Me.m_DefaultJsonReaderTypeResolver = New JsonReaderTypeResolver(System.Reflection.Assembly.GetExecutingAssembly())
          End If
        End If

        Return Me.m_DefaultJsonReaderTypeResolver
      End Get
    End Property

    ''' <summary>
    ''' Prepare JOject for reading with this specific object Json reader.
    ''' </summary>
    ''' <param name="json"></param>
    ''' <remarks></remarks>
    Public Sub ReadFromJson(json As String)
      Dim node As JObject

      ' Throws when the text is not valid JSON or its top level is not an object.
      node = JObject.Parse(json)

      Me.ReadFromJToken(node)
    End Sub


    ''' <summary>
    ''' Prepare JOject for reading with this specific object Json reader.
    ''' </summary>
    ''' <param name="node"></param>
    ''' <remarks></remarks>
    Public Sub ReadFromJToken(node As JToken)
      Me.ReadFromJToken(node, False)
    End Sub

    ''' <summary>
    ''' Prepare JOject for reading with this specific object Json reader.
    ''' </summary>
    ''' <param name="node"></param>
    ''' <remarks></remarks>
    Public Sub ReadFromJToken(node As JToken, inContainerNode As Boolean)
      ' Checked before InvokeRead so no chaining, context or notification happens without a
      ' target.
      If Me.ObjectToRead Is Nothing Then
        Throw New InvalidOperationException("Missing object to read into.")
      End If

      Me.InvokeRead(Sub()
                      Me.InternalReadFromJToken(node, inContainerNode)
                    End Sub)
    End Sub

#End Region

#Region "Abstract"

    ''' <summary>
    ''' Prepare JOject for reading with this specific object Json reader.
    ''' </summary>
    ''' <param name="node"></param>
    ''' <param name="inContainerNode">True if this node is decorated in the Json document representation ok the ObjectToRead.</param>
    ''' <remarks></remarks>
    Protected MustOverride Sub InternalReadFromJToken(node As JToken, inContainerNode As Boolean)

#End Region

  End Class

End Namespace
