Imports System.Globalization
Imports System.IO
Imports System.Xml
Imports System.Runtime.Serialization
Imports System.Text


Namespace Serialization.Xml

    Public Class PrimitiveObjectWriteInfo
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


            Using outer As New MemoryStream()
                ' Encoding.UTF8 writes a byte-order mark at the start of the entry. Disposing the
                ' StreamWriter flushes it and closes the MemoryStream; ToArray still works on a
                ' closed MemoryStream.
                Using sw As New StreamWriter(outer, Encoding.UTF8)
                    sw.Write(ConvertValueToString(Value))
                End Using

                Return outer.ToArray()
            End Using
        End Function


        ''' <summary>
        ''' Writes data in inner section.
        ''' </summary>
        ''' <param name="writer"> Xml writer. </param>
        ''' <param name="newNode"> Created xml node that must be filled with the data . </param>
        ''' <param name="context"> Context information about the current element. </param>
        Protected Overrides Sub WriteInnerData(writer As ObjectWriter, newNode As XmlNode, context As ArrayContext)
            newNode.InnerText = ConvertValueToString(Value)
        End Sub

        ''' <summary>
        ''' Converts the raw value to string to save it.
        ''' </summary>
        ''' <param name="value"> Value to convert. </param>
        ''' <returns> Corresponding value string. </returns>
        Public Shared Function ConvertValueToString(value As Object) As String
            ' Dates use the round-trip "O" format so ticks and Kind survive.
            If TypeOf value Is Date Then
                Return CDate(value).ToString("O")
            End If
            ' Invariant culture keeps the text independent of the machine locale. For example, 1.5
            ' is always "1.5", never "1,5".
            Return CStr(Convert.ChangeType(value, GetType(String), CultureInfo.InvariantCulture))
        End Function
    End Class
End Namespace
