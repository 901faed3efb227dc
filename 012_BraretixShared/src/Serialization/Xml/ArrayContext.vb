' Holds the type an array node is read with, plus the markers of the array text format. The
' markers are x between dimension sizes, a comma between element entries, and r or v to tell
' reference elements from inline values.
Namespace Serialization.Xml

  Public Class ArrayContext

    Public Const ArrayDimensionSeparator As String = "x"
    Public Const ArrayReferenceSeparator As String = ","
    Public Const ArrayElementReference As String = "r"
    Public Const ArrayElementValue As String = "v"

    Private m_Type As Type

    Public ReadOnly Property IsArrayTyped As Boolean
      Get
        Return ArrayType IsNot GetType(Object)
      End Get
    End Property

    Public ReadOnly Property ArrayType As Type
      Get
        Return m_Type
      End Get
    End Property

    Public Sub New(ByVal type As Type)
      m_Type = type
    End Sub

    ''' <summary>
    ''' Simple types, arrays, enums and structures give v; every other type gives r.
    ''' </summary>
    Public Shared Function GetArrayElementValue(ByVal type As Type) As String
      If Not XmlSerializationTools.IsTypeSimple(type) Then
        If type.IsArray OrElse type.IsEnum Then
          Return ArrayElementValue
        ElseIf XmlSerializationTools.IsStructure(type) Then
          Return ArrayElementValue
        Else
          Return ArrayElementReference
        End If
      Else
        Return ArrayElementValue
      End If
    End Function

  End Class

End Namespace
