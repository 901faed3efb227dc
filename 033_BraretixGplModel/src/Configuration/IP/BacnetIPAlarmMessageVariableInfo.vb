' Describes one alarm message variable: its signature, its description and the object types it is
' limited to. FormatVariable wraps the signature in delimiters to produce the text that stands for
' the variable inside a message.
Imports Braretix.Network.Data.Bacnet

Namespace Configuration.IP
Public Class BacnetIPAlarmMessageVariableInfo
    Public ReadOnly Property Description As String
    Public ReadOnly Property Signature As String
    Public ReadOnly Property RestrictedObjectTypes As List(Of ObjectType)

    Public Sub New(signature As String)
        Me.New(signature, String.Empty, Nothing)
    End Sub
    Public Sub New(signature As String, description As String)
        Me.New(signature, description, Nothing)
    End Sub
    ''' <summary>
    ''' Always builds a new restriction list, even when the argument is Nothing, so
    ''' RestrictedObjectTypes is never Nothing. An empty list means the variable has no type
    ''' restriction.
    ''' </summary>
    Public Sub New(signature As String, description As String, restrictedObjectTypes As IEnumerable(Of ObjectType))
        Me.Signature = signature
        Me.Description = description
        Me.RestrictedObjectTypes = New List(Of ObjectType)
        If restrictedObjectTypes IsNot Nothing Then
            Me.RestrictedObjectTypes.AddRange(restrictedObjectTypes)
        End If
    End Sub
    Public Function FormatVariable(delimiter As String) As String
        Return FormatVariable(delimiter, delimiter)
    End Function
    ''' <summary>
    ''' Plain concatenation with no escaping. For example, the delimiters "{" and "}" with the
    ''' signature "X" give "{X}".
    ''' </summary>
    Public Function FormatVariable(leftDelimiter As String, rightDelimiter As String) As String
        Return leftDelimiter & Signature & rightDelimiter
    End Function
End Class
End Namespace
