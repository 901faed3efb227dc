' Writes an array value for the XML ObjectWriter in two steps. Build turns each item into its own
' write info through the factory, and Write emits the array element with its type, element type
' and dim attribute. Write then writes the items inside that element under an ArrayContext of the
' element type. Build must run before Write, since Write only walks the items Build collected.
Imports System.Xml

Namespace Serialization.Xml
    ''' <summary>
    ''' Writes an array as <name t="Array" ns=".." et="element type" dim="2x3">, its items in
    ''' row-major order.
    ''' </summary>
    Public Class ArrayObjectWriteInfo
        Inherits ObjectWriteInfo
        Implements IObjectWriteInfoBuilder

        Private m_ElementType As Type
        Private m_Elements As New List(Of ObjectWriteInfo)

        Public Sub New(name As String, type As Type, value As Object, elementType As Type)
            MyBase.New(name, type, value)
            m_ElementType = elementType
        End Sub

        Public Sub Build(writer As ObjectWriter) Implements IObjectWriteInfoBuilder.Build
            For Each item As Object In DirectCast(Value, Array)
                ' A null item has no runtime type, so the declared element type takes its place;
                ' every other item keeps its own, possibly derived, type.
                m_Elements.Add(ObjectWriteInfoFactory.CreateObjectWriteInfo(ArrayContext.ArrayElementValue, If(item Is Nothing, m_ElementType, item.GetType()), item, writer))
            Next
        End Sub

        Public Overrides Sub Write(writer As ObjectWriter, currentNode As XmlNode, context As ArrayContext)
            Dim arrayValue As Array = DirectCast(Value, Array)
            ' An array nested in another array is named as an array item instead of by its member
            ' name.
            Dim newNode As XmlElement = writer.Document.CreateElement(If(context IsNot Nothing, ArrayContext.ArrayElementValue, Name))
            currentNode.AppendChild(newNode)
            WriteType(writer, newNode, "Array")
            WriteElementType(writer, newNode, m_ElementType)

            Dim lengths As New List(Of String)
            For dimension As Integer = 0 To arrayValue.Rank - 1
                lengths.Add(CStr(arrayValue.GetLength(dimension)))
            Next
            ' For a 2x3 array the lengths 2 and 3 are joined here; For Each over an Array visits
            ' the items in row-major order, which matches this shape.
            newNode.SetAttribute("dim", String.Join(ArrayContext.ArrayDimensionSeparator, lengths))

            Dim elementContext As New ArrayContext(m_ElementType)
            For Each element In m_Elements
                element.Write(writer, newNode, elementContext)
            Next
        End Sub

    End Class
End Namespace
