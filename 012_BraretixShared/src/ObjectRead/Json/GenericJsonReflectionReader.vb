' Fills an object's properties from JSON through reflection. The reader walks the list of read
' infos that a subclass supplies. For each info, the public instance property of that name is set
' from the value at its JSON path, converted to the property's type.
Imports Braretix.Shared.Json
Imports Newtonsoft.Json.Linq

Namespace ObjectRead.Json
  ''' <summary>
  ''' Allows read contents of a generic type from Json nodes
  ''' </summary>
  ''' <typeparam name="T"></typeparam>
  ''' <remarks></remarks>
  Public MustInherit Class GenericJsonReflectionReader(Of T)
    Inherits GenericJsonReader(Of T)

#Region "Constructor"

    Protected Sub New()

    End Sub

#End Region

#Region "Reading"

    ''' <summary>
    ''' inContainerNode is ignored, and every property is read from the same node.
    ''' </summary>
    Protected Overrides Sub InternalReadFromJToken(node As JToken, inContainerNode As Boolean)
      ReadPropertiesByReflection(node)
    End Sub

#End Region

#Region "Reflection"

    Protected Overridable Sub ReadPropertiesByReflection(node As JToken)
      ' Infos apply in list order, so a later info for the same property overwrites an earlier
      ' one.
      For Each searchInfo In Me.PropertyReflectionReadInfos
        ReadPropertyByReflection(searchInfo, node)
      Next
    End Sub

    Protected Overridable Function ReadPropertyByReflection(propInfo As IJsonProperyReflectionReadInfo, node As JToken) As Boolean
      Return propInfo.ReadIfAvailable(Me.ObjectToRead, node)
    End Function

    Protected MustOverride ReadOnly Property PropertyReflectionReadInfos As List(Of IJsonProperyReflectionReadInfo)

#End Region

  End Class

  Public Class JsonProperyReflectionReadInfo(Of PropT)
    Implements IJsonProperyReflectionReadInfo

#Region "Members"

    Private _PropName As String
    Private _JsonPath As String

#End Region

#Region "Constructor"

    Public Sub New(propName As String, jsonPath As String)
      Me._PropName = propName
      Me._JsonPath = jsonPath
    End Sub

#End Region

#Region "Interface 'IJsonProperyReflectionReadInfo'"

    Public ReadOnly Property PropName As String Implements IJsonProperyReflectionReadInfo.PropName
      Get
        Return Me._PropName
      End Get
    End Property

    Public ReadOnly Property JsonPath As String Implements IJsonProperyReflectionReadInfo.JsonPath
      Get
        Return Me._JsonPath
      End Get
    End Property

    ''' <summary>
    ''' The property lookup uses the runtime type, and it throws before the JSON is looked at, even
    ''' when the path would match nothing.
    ''' </summary>
    Public Function ReadIfAvailable(obj As Object, node As Newtonsoft.Json.Linq.JToken) As Boolean Implements IJsonProperyReflectionReadInfo.ReadIfAvailable
      Dim thisType As System.Type
      Dim propInfo As System.Reflection.PropertyInfo
      Dim propValue As PropT = Nothing

      thisType = obj.GetType
      propInfo = thisType.GetProperty(Me.PropName, System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.Public)

      If propInfo Is Nothing Then
        Throw New ArgumentException(String.Format("Property '{0}' not found in type '{1}'",
                                                  Me.PropName,
                                                  thisType.FullName))
      End If

      ' A missing path leaves the property untouched and returns False; a value that can't be
      ' converted to PropT throws JSonReadException.
      If JsonTools.ReadIfAvailable(Of PropT)(node, Me.JsonPath, propValue) Then
        propInfo.SetValue(obj, propValue)

        Return True
      Else
        Return False
      End If
    End Function

#End Region

  End Class

End Namespace
