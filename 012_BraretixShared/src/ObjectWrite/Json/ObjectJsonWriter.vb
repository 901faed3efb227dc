Imports Newtonsoft.Json.Linq

Namespace ObjectWrite.Json
''' <summary>
''' Abstract writer for Object to JSON format
''' </summary>
Public MustInherit Class ObjectJsonWriter : Inherits ObjectWriter

  ''' <summary>
  ''' Write the current object to the specified JSON format
  ''' </summary>
  Public Function WriteToJson() As String

    Dim rootNode = New JObject()

    ' With createContainerNode True the writer appends its own node under this root; the return
    ' value is not needed.
    WriteToJToken(rootNode)

    ' JToken.ToString writes indented JSON.
    Return rootNode.ToString

  End Function

  ''' <summary>
  ''' Write the current object to the specified JSON format
  ''' </summary>
  Public Function WriteToJToken(node As JToken) As JToken
    Return WriteToJToken(node, True)
  End Function

  ''' <summary>
  ''' Write the current object to the specified JSON format
  ''' </summary>
  Public Function WriteToJToken(node As JToken, createContainerNode As Boolean) As JToken

    If ObjectToWrite Is Nothing Then
      Throw New InvalidOperationException("Missing object to write from.")
    End If

    ' The result is converted to JContainer, so an override returning a non-container token fails
    ' here.
    Dim createdNode As JContainer = Nothing

    ' createdNode stays Nothing unless InvokeWrite runs the delegate.
    InvokeWrite(Sub() createdNode = InternalWriteToJToken(node, createContainerNode))

    Return createdNode

  End Function

  ''' <summary>
  ''' Internaly write current object to JSON node
  ''' </summary>
  ''' <param name="createContainerNode">Indicate if the composite node should be created</param>
  ''' <remarks>This method regroup composite typed value</remarks>
  Protected MustOverride Function InternalWriteToJToken(node As JToken, createContainerNode As Boolean) As JToken

End Class

<AttributeUsage(AttributeTargets.Class, allowMultiple:=False)>
Public Class ObjectJsonWriterAttribute : Inherits ObjectWriterAttribute
  Public Sub New(readerType As Type)
    MyBase.New(readerType)

    ' A Nothing type is accepted; any other must derive from ObjectJsonWriter, checked when the
    ' attribute is read through reflection.
    If readerType IsNot Nothing AndAlso Not GetType(ObjectJsonWriter).IsAssignableFrom(readerType) Then
      Throw New ArgumentException(String.Format("{0} does not inherit from {1}", readerType.FullName, GetType(ObjectJsonWriter).Name), NameOf(readerType))
    End If
  End Sub

End Class

End Namespace
