Namespace Model.Data
''' <summary>
''' Calendars keyed by calendar index. In the binary image, each calendar takes a CalendarLength
''' block at offset + Index * CalendarLength.
''' </summary>
Public Class Calendars
    Inherits Dictionary(Of Integer, Calendar)
    Implements IBinaryData

#Region "Members"

    ''' <summary>
    ''' Gets or sets the logger
    ''' </summary>
    Protected Property Logger As NLog.Logger = NLog.LogManager.GetLogger(Scheduler.Utils.LoggerNameProvider.Model)

    Private m_DatabaseLoaded As Boolean = False

    Private m_FlashLoaded As Boolean = False

    Private m_BinaryCrc32 As Byte()

    ''' <summary>
    ''' Gets or sets crc value for xml.
    ''' </summary>
    Private m_XmlCrc32 As Byte()

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Initializes a new instance of the <see cref="Calendars"/> class.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

#End Region

#Region "Methods"
#Region "IBinaryData"

    ''' <summary>
    ''' Gets or sets crc value for xml.
    ''' </summary>
    Public Property XmlCrc32 As Byte()
        Get
            Return m_XmlCrc32
        End Get
        Protected Set(value As Byte())
            m_XmlCrc32 = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets crc value for binary.
    ''' </summary>
    Public Property BinaryCrc32 As Byte()
        Get
            Return m_BinaryCrc32
        End Get
        Protected Set(value As Byte())
            m_BinaryCrc32 = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets a value indicating whether this instance is database loaded.
    ''' </summary>
    ''' <value>
    ''' <c>true</c> if this instance is database loaded; otherwise, <c>false</c>.
    ''' </value>
    Public Property DatabaseLoaded As Boolean
        Get
            Return m_DatabaseLoaded
        End Get
        Set(value As Boolean)
            m_DatabaseLoaded = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets a value indicating whether this instance is xml loaded.
    ''' </summary>
    ''' <value>
    ''' <c>true</c> if this instance is xml loaded; otherwise, <c>false</c>.
    ''' </value>
    Public Property FlashLoaded As Boolean
        Get
            Return m_FlashLoaded
        End Get
        Set(value As Boolean)
            m_FlashLoaded = value
        End Set
    End Property

    ''' <summary>
    ''' Gets an array buffer initialized with default value instead of data value.
    ''' </summary>
    ''' <returns>An array buffer containing default value.</returns>
    Public Function GetBuffer() As Byte() Implements IBinaryData.GetBuffer
        ' The buffer is pre-filled with 255, so any byte that WriteData leaves untouched reads
        ' back as 255.
        Dim buffer As Byte() = Tool.Array.GetArrayInitializedByValue(Of Byte)(Me.Length, 255)
        Me.WriteData(buffer, 0)
        Return buffer
    End Function

    ''' <summary>
    ''' Determines whether this instance is valid.
    ''' </summary>
    ''' <returns>
    '''   <c>true</c> if the data is valid; otherwise, <c>false</c>.
    ''' </returns>
    ''' <remarks>Not implemented.</remarks>
    Public Function IsValidData() As Boolean Implements IBinaryData.IsValidData
        Return True
    End Function

    ''' <summary>
    ''' Gets the length of data array buffer.
    ''' </summary>
    ''' <value>The length of data array buffer.</value>
    Public Overloads ReadOnly Property Length As Integer Implements IBinaryData.Length
        Get
            Return DataManager.Instance.SchedulerDimension.CalendarsLength
        End Get
    End Property

    ''' <summary>
    ''' Reads data from specific offset of specific byte array.
    ''' </summary>
    ''' <param name="value">The byte array.</param>
    ''' <param name="offset">The offset to start analysing.</param>
    Public Sub ReadData(ByVal value As Byte(), ByVal offset As Integer) Implements IBinaryData.ReadData
        ' Only calendars already in the dictionary are read, and none are created. Each one is
        ' placed by its own Index, not by enumeration order.
        For Each item As Calendar In Me.Values
            ' Entries are cleared first so the read does not add to stale entries.
            item.CalendarEntries.Clear()
            item.ReadData(value, offset + (item.Index * DataManager.Instance.SchedulerDimension.CalendarLength))
        Next
    End Sub

    ''' <summary>
    ''' Reads XML node.
    ''' </summary>
    ''' <param name="root">The source xml node.</param>
    Public Sub ReadXml(ByVal root As System.Xml.XmlElement) Implements IBinaryData.ReadXml
        For Each item As System.Xml.XmlElement In root.SelectNodes("Calendar")

            ' An Index with no matching key is ignored. A non-numeric Index makes Convert.ToInt32
            ' throw.
            If (Me.ContainsKey(Convert.ToInt32(Tool.Text.ReadXmlAttribute(item, "Index")))) Then
                Me(Convert.ToInt32(Tool.Text.ReadXmlAttribute(item, "Index"))).ReadXml(item)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Writes data into specific offset of specific byte array.
    ''' </summary>
    ''' <param name="value">The byte array.</param>
    ''' <param name="offset">The offset to start writing.</param>
    Public Sub WriteData(ByRef value As Byte(), ByVal offset As Integer) Implements IBinaryData.WriteData
        Dim currentOffset As Integer = offset
        ' Every key from 0 to MaxNumberOfCalendars - 1 must exist, or Me(index) throws
        ' KeyNotFoundException. With CalendarLength 100, calendar 2 lands at offset + 200.
        For index As Integer = 0 To DataManager.Instance.SchedulerDimension.MaxNumberOfCalendars - 1
            Me(index).WriteData(value, currentOffset)
            currentOffset += DataManager.Instance.SchedulerDimension.CalendarLength
        Next
    End Sub

    ''' <summary>
    ''' Writes XML object.
    ''' </summary>
    ''' <param name="writer">The writer.</param>
    ''' <param name="name">Name of the XML node.</param>
    Public Sub WriteXml(ByVal writer As System.Xml.XmlWriter, ByVal name As String) Implements IBinaryData.WriteXml
        writer.WriteStartElement(name)
        For Each item As Calendar In Me.Values
            item.WriteXml(writer, "Calendar")
        Next
        writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Calculates the crc32 of the calendars.
    ''' </summary>
    Public Sub CalculateCrc32(ByVal binaryValue As Byte(), ByVal xmlValue As Byte(), ByVal offset As Integer)
        Dim tempBufferBin As Byte()
        Dim tempBufferXml As Byte()
        'provide two array: for binary and xml crc32 buffer
        'compute each calendar crc.
        ReDim tempBufferBin(0 To (DataManager.Instance.SchedulerDimension.GetCalendarsRcr32Length) - 1)
        ReDim tempBufferXml(0 To (DataManager.Instance.SchedulerDimension.GetCalendarsRcr32Length) - 1)

        Dim offset_binary As Integer = 0

        ' Each calendar puts its 4-byte CRCs at 0, 4, 8, ... in the order of Values. The buffers
        ' must hold 4 bytes per calendar.
        For Each item As Calendar In Me.Values
            'fill array with calculated crc of calendars.
            item.CalculateCrc32(tempBufferBin, tempBufferXml, offset_binary)
            offset_binary += 4
        Next
        'the final calendars crc is calculated and stored at binary and xml offset
        BinaryCrc32 = Tool.Text.GetCrc32(tempBufferBin)
        XmlCrc32 = Tool.Text.GetCrc32(tempBufferXml)
        'provided buffers (data to transmit on flash) are updated
        Array.Copy(tempBufferBin, 0, binaryValue, offset, tempBufferBin.Length)
        Array.Copy(tempBufferXml, 0, xmlValue, offset, tempBufferXml.Length)

    End Sub

    ''' <summary>
    ''' Copies the crc32 byte array to a specific array.
    ''' </summary>
    ''' <param name="value">The source array.</param>
    ''' <param name="offset">The destination offset.</param>
    ''' <param name="binary">true if copy to binary array else is xml array.</param>
    Public Sub CopyCrc32(ByVal value As Byte(), ByVal offset As Integer, ByVal binary As Boolean)
        ' The layout matches CalculateCrc32: 4 bytes per calendar, in the order of Values.
        Dim tempOffset As Integer = offset
        'instances of calendar objects containing binary crc are read
        If (binary) Then
            For Each daily As Calendar In Me.Values
                ' Each calendar's CRC must already be computed, or Array.Copy gets Nothing and
                ' throws.
                Array.Copy(daily.BinaryCrc32, 0, value, tempOffset, 4)
                tempOffset += 4
            Next
        Else
            'instances of calendar objects containing xml crc are read 
            For Each daily As Calendar In Me.Values
                Array.Copy(daily.XmlCrc32, 0, value, tempOffset, 4)
                tempOffset += 4
            Next
        End If
    End Sub

    ''' <summary>
    ''' Determines whether this instance is empty.
    ''' </summary>
    ''' <returns>
    '''   <c>true</c> if this instance is empty; otherwise, <c>false</c>.
    ''' </returns>
    Public Function IsEmpty() As Boolean Implements IBinaryData.IsEmpty
        ' A dictionary with no calendars counts as empty.
        For Each item As Calendar In Me.Values
            If (Not item.IsEmpty()) Then
                Return False
            End If
        Next
        Return True
    End Function

#End Region
#End Region

End Class
End Namespace
