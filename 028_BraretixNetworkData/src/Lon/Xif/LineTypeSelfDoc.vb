' Produces a documentation-style variant of an enum-driven line by reusing the parent's field
' setup and line text. It then strips every "[1]" marker, trims the text and drops one trailing
' semicolon. The result goes to Tools.ConvertToMultipleLinesBySixtyCharacters.
Imports System.Xml.Serialization

Namespace Lon.Xif
    Public Class LineTypeSelfDoc : Inherits LineType
        Public Shadows Property Attribute() As LinkTypeSelfDocAttribute
            Get
                Return DirectCast(MyBase.Attribute, LinkTypeSelfDocAttribute)
            End Get
            Set(value As LinkTypeSelfDocAttribute)
                MyBase.Attribute = value
            End Set
        End Property

        Public Sub New(value As LinkTypeSelfDocAttribute)
            MyBase.New(value)
        End Sub

        Protected Overrides Sub InitializeType()
            MyBase.InitializeType()
        End Sub

        Public Overrides Function GetLine() As String
            Dim result As String = MyBase.GetLine()
            Dim space As String = String.Empty
            Return Tools.ConvertToMultipleLinesBySixtyCharacters(Filter(result))
        End Function

        Private Function Filter(result As String) As String
            result = result.Replace("[1]", "").Trim()
            ' Only one semicolon is removed, after trimming; for example, "a b;;" becomes "a b;".
            If (result.EndsWith(";")) Then
                result = result.Substring(0, result.Length - 1)
            End If
            Return result
        End Function
    End Class
End Namespace
