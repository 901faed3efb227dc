Imports System.Runtime.Serialization
Imports System.Xml

Namespace Serialization.Xml

    ''' <summary>
    '''     Defines the <see cref="ObjectWriteInfo" /> of a null reference.
    ''' </summary>
    Public Class NullReferenceObjectWriteInfo
        Inherits ObjectWriteInfo

        Public Sub New(entry As SerializationEntry)
            MyBase.New(entry)
        End Sub

        Public Sub New(name As String, type As Type, value As Object)
            MyBase.New(name, type, value)
        End Sub

        ''' <summary>
        '''     Writes the null reference.
        ''' </summary>
        ''' <param name="writer"> Xml writer. </param>
        ''' <param name="currentNode"> Current parent node. </param>
        ''' <param name="context"> Context information about the current element. </param>
        Public Overrides Sub Write(writer As ObjectWriter, currentNode As XmlNode, context As ArrayContext)
            Dim separator As String
            Dim nodeName As String
            ' In a typed array of references the items are comma-joined text, so a null adds no
            ' element, only a separator after an earlier item, so a leading null keeps its slot.
            If context IsNot Nothing AndAlso context.IsArrayTyped AndAlso ArrayContext.GetArrayElementValue(context.ArrayType) = ArrayContext.ArrayElementReference Then
                separator = If(currentNode.HasChildNodes, ArrayContext.ArrayReferenceSeparator, String.Empty)
                currentNode.InnerText &= separator
            Else
                ' Elsewhere a null is an empty element, named "r" inside arrays.
                nodeName = If(context IsNot Nothing, "r", Name)
                currentNode.AppendChild(writer.Document.CreateElement(nodeName))
            End If
        End Sub

    End Class
End Namespace
