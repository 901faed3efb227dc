Imports System.IO
Imports System.Runtime.Serialization
Imports System.Xml

Namespace Serialization.Xml

    ''' <summary>
    ''' Writer for Byte() values: base64 text inline, or raw bytes as an outer entry. Value must be
    ''' a Byte().
    ''' </summary>
    Public Class StreamObjectWriteInfo
        Inherits ObjectWriteInfoOuterable

        Public Sub New(entry As SerializationEntry)
            MyBase.New(entry)
        End Sub

        Public Sub New(name As String, type As Type, value As Object)
            MyBase.New(name, type, value)
        End Sub

        ''' <summary>
        ''' Gets data raw to save in an outer entry.
        ''' </summary>
        ''' <returns> Array of bytes to save to outer stream. </returns>
        Protected Overrides Function GetOuterData() As Byte()
            Return DirectCast(Value, Byte())
        End Function

        ''' <summary>
        ''' Writes data in inner section.
        ''' </summary>
        ''' <param name="writer"> Xml writer. </param>
        ''' <param name="newNode"> Created xml node that must be filled with the data . </param>
        ''' <param name="context"> Context information about the current element. </param>
        Protected Overrides Sub WriteInnerData(writer As ObjectWriter, newNode As XmlNode, context As ArrayContext)
            newNode.InnerText = Convert.ToBase64String(DirectCast(Value, Byte()))
        End Sub

        ''' <summary>
        ''' Called when a new node is appended to the document.
        ''' </summary>
        ''' <param name="writer"> Xml writer. </param>
        ''' <param name="newNode"> New node created and already added to the document. </param>
        Protected Overrides Sub OnNewNodeAppended(writer As ObjectWriter, newNode As XmlElement)
            ' This condition must match the branch in the base Write. "as" tells the reader
            ' whether to decode base64 text or load the included binary entry.
            newNode.SetAttribute("as", CStr(IIf(writer.SupportOuterEntries AndAlso IsOuterable, "bin", "base64")))
        End Sub
    End Class
End Namespace
