' Writes a structure value as an element whose children are its serializable fields, which the
' inherited Build gathered. Outside a typed array it adds a "Struct" type attribute and the
' element-type attributes before the fields.
Imports System.Runtime.Serialization
Imports System.Xml

Namespace Serialization.Xml

    Friend Class StructObjectWriteInfo
        Inherits ComplexObjectWriteInfo

        Public Sub New(entry As SerializationEntry)
            MyBase.New(entry)
        End Sub
        Public Sub New(name As String, type As Type, value As Object)
            MyBase.New(name, type, value)
        End Sub

        Public Overrides Sub Write(writer As ObjectWriter, currentNode As XmlNode, context As ArrayContext)
            Dim nodeName As String = If(context IsNot Nothing, "v", Name)
            Dim newNode As XmlElement = writer.Document.CreateElement(Name)
            currentNode.AppendChild(newNode)
            ' Inside a typed array the array already names the element type, so the per-item type
            ' attributes are left out.
            If context Is Nothing OrElse Not context.IsArrayTyped Then
                WriteType(writer, newNode, "Struct")
                WriteElementType(writer, newNode, Me.ObjectType)
            End If
            MyBase.WriteChildren(writer, newNode)
        End Sub
    End Class
End Namespace
