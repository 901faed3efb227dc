Imports System.Xml

Namespace Model.Data

    ''' <summary>
    ''' Represents the base interface of binary data which acts as an adapter to dcl and binary representation of device.
    ''' </summary>
    Public Interface IBinaryData

        ''' <summary>
        ''' Gets the length of binary data.
        ''' </summary>
        ''' <value>The length.</value>
        ReadOnly Property Length() As Integer

        ''' <summary>
        ''' Gets the buffer.
        ''' </summary>
        ''' <returns>buffer</returns>
        Function GetBuffer() As Byte()

        ''' <summary>
        ''' Updates binary data with <paramref name="value"/> starting from <paramref name="offset"/>.
        ''' </summary>
        ''' <param name="value">data to read.</param>
        ''' <param name="offset">offset to read</param>
        Sub ReadData(ByVal value() As Byte, ByVal offset As Integer)


        ''' <summary>
        ''' Writes binary data to <paramref name="value"></paramref> from the specified <paramref name="offset"></paramref>.
        ''' </summary>
        ''' <param name="value">data to write</param>
        ''' <param name="offset">offset to write binary data</param>
        Sub WriteData(ByRef value() As Byte, ByVal offset As Integer)


        ''' <summary>
        ''' Checks if the binary data has valid value.
        ''' </summary>
        ''' <returns>true if data is valid; otherwise false</returns>
        Function IsValidData() As Boolean


        ''' <summary>
        ''' Writes the data to the xml stream in the specified <paramref name="name" />
        ''' </summary>
        ''' <param name="writer">reference to xml writer</param>
        ''' <param name="name">name of element to write</param>
        Sub WriteXml(ByVal writer As XmlWriter, ByVal name As String)


        ''' <summary>
        ''' Reads the binary data from the specified <paramref name="root" />
        ''' </summary>
        ''' <param name="root">root to read data from.</param>
        Sub ReadXml(ByVal root As XmlElement)

        ''' <summary>
        ''' Checks to detect if the object is empty
        ''' </summary>
        Function IsEmpty() As Boolean

    End Interface

End Namespace
