Imports System.Xml

Namespace Serialization.Xml
    ''' <summary>
    ''' Writes a class instance once, as a top-level element under Root carrying its id, and as a
    ''' reference (ref attribute, or the id in the text of a typed array) everywhere it is used.
    ''' </summary>
    Public Class ClassObjectWriteInfo
        Inherits ComplexObjectWriteInfo

        Private m_Id As Long

        Public ReadOnly Property Id As Long
            Get
                Return m_Id
            End Get
        End Property

        ''' <summary>
        ''' The number of references the factory handed out, the first one included.
        ''' </summary>
        Public Property ReferencedCount As Integer

        Public Sub New(name As String, type As Type, value As Object, id As Long)
            MyBase.New(name, type, value)
            m_Id = id
        End Sub

        Public Overrides Sub Write(writer As ObjectWriter, currentNode As XmlNode, context As ArrayContext)
            If currentNode Is writer.RootNode Then
                ' The definition: <c id="1" t="Class" ns="0" et="Project">fields</c>
                Dim newNode As XmlElement = writer.Document.CreateElement("c")
                newNode.SetAttribute("id", CStr(Id))
                WriteType(writer, newNode, "Class")
                WriteElementType(writer, newNode, Me.ObjectType)
                currentNode.AppendChild(newNode)
                WriteChildren(writer, newNode)
            ElseIf context IsNot Nothing AndAlso context.IsArrayTyped Then
                ' Typed arrays hold their references as comma-separated ids.
                currentNode.InnerText &= If(currentNode.HasChildNodes, ArrayContext.ArrayReferenceSeparator, String.Empty) & CStr(Id)
            Else
                Dim newNode As XmlElement = writer.Document.CreateElement(If(context IsNot Nothing, ArrayContext.ArrayElementReference, Name))
                newNode.SetAttribute("ref", CStr(Id))
                currentNode.AppendChild(newNode)
            End If
        End Sub

    End Class
End Namespace
