Imports System.Runtime.Serialization
Imports System.Xml


Namespace Serialization.Xml

    ''' <summary>
    '''     Defines <see cref="ObjectWriteInfo" /> object.
    ''' </summary>
    Public Class EnumObjectWriteInfo
        Inherits ObjectWriteInfo

        ''' <summary>
        '''     Creates a new instance of type <see cref="EnumObjectWriteInfo" />.
        ''' </summary>
        ''' <param name="entry"> Entry source. </param>
        Public Sub New(entry As SerializationEntry)
            MyBase.New(entry)
        End Sub

        ''' <summary>
        '''     Creates a new instance of type <see cref="EnumObjectWriteInfo" />.
        ''' </summary>
        ''' <param name="name"> Name of the entry. </param>
        ''' <param name="type"> Type of the value. </param>
        ''' <param name="value"> Value of the object. </param>
        Public Sub New(name As String, type As Type, value As Object)
            MyBase.New(name, type, value)
        End Sub

        ''' <summary>
        '''     Writes the object.
        ''' </summary>
        ''' <param name="writer"> Xml writer. </param>
        ''' <param name="currentNode"> Current parent node. </param>
        ''' <param name="context"> Context information about the current element. </param>
        Public Overrides Sub Write(writer As ObjectWriter, currentNode As XmlNode, context As ArrayContext)
            Dim nodeName As String = If(context IsNot Nothing, "v", Name)
            Dim newNode As XmlElement = writer.Document.CreateElement(nodeName)
            currentNode.AppendChild(newNode)
            If context Is Nothing OrElse Not context.IsArrayTyped Then
                WriteType(writer, newNode, "Enum")
                WriteElementType(writer, newNode, Me.ObjectType)
            End If
            newNode.InnerText = PrimitiveObjectWriteInfo.ConvertValueToString(Convert.ChangeType(Me.Value, [Enum].GetUnderlyingType(Me.Value.GetType())))
        End Sub

    End Class
End Namespace
