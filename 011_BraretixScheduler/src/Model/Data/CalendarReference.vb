Namespace Model.Data
''' <summary>
''' Lists the concrete reference classes, one for each platform.
''' </summary>
<Enums.Type(GetType(Bacnet.BacnetCalendarReference), GetType(Lon.LonCalendarReference), GetType(IP.BacnetIPCalendarReference))> _
Public MustInherit Class CalendarReference
    Inherits Network.Data.Bacnet.ObjectIdentifier
    Implements IBinaryData

#Region "Members"

    ''' <summary>
    ''' Defines array length.
    ''' </summary>
    Friend Const BinaryArrayLength As Integer = 4

    ''' <summary>
    ''' 4194303 is 2^22 - 1. Only the low 22 bits of the constructor value become the instance id;
    ''' for example, &amp;H400005 gives 5.
    ''' </summary>
    Private Const ReferenceMask As Integer = 4194303

    ''' <summary>
    ''' Gets or sets the logger
    ''' </summary>
    Protected Property Logger As NLog.Logger = NLog.LogManager.GetLogger(Scheduler.Utils.LoggerNameProvider.Model)

    Private m_Name As String

#End Region

#Region "Properties"

    ''' <summary>
    ''' Gets or sets name of this instance.
    ''' </summary>
    ''' <value>The Calendar name.</value>
    Public Property Name As String
        Get
            Return m_Name
        End Get
        Set(value As String)
            m_Name = value
        End Set
    End Property

    ''' <summary>
    ''' Gets the length of data array buffer.
    ''' </summary>
    ''' <value>The length of data array buffer.</value>
    Public ReadOnly Property Length As Integer Implements IBinaryData.Length
        Get
            ' WriteData fills all 4 bytes of the buffer.
            Return BinaryArrayLength
        End Get
    End Property

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Initializes a new instance of the <see cref="CalendarReference"/> class.
    ''' </summary>
    ''' <param name="value">Calendar identifier.</param>
    ''' <param name="name">Calendar name.</param>
    Protected Sub New(ByVal value As UInt32, ByVal name As String)
        ' The object type is always Calendar, whatever the upper bits of value held.
        MyBase.New(Network.Data.Bacnet.ObjectType.Calendar, CInt(value And ReferenceMask))

        Me.Name = name

    End Sub

#End Region

#Region "Methods"

    Public Function GetBuffer() As Byte() Implements IBinaryData.GetBuffer
        Dim buffer As Byte() = Tool.Array.GetArrayInitializedByValue(Of Byte)(Me.Length, 255)
        Me.WriteData(buffer, 0)
        Return buffer
    End Function

    ''' <summary>
    ''' Reads data from specific offset of specific byte array.
    ''' </summary>
    ''' <param name="value">The byte array.</param>
    ''' <param name="offset">The offset to start analysing.</param>
    Public Sub ReadData(ByVal value() As Byte, ByVal offset As Integer) Implements IBinaryData.ReadData

    End Sub

    ''' <summary>
    ''' Writes data into specific offset of specific byte array.
    ''' </summary>
    ''' <param name="value">The byte array.</param>
    ''' <param name="offset">The offset to start writing.</param>
    Public Sub WriteData(ByRef value As Byte(), ByVal offset As Integer) Implements IBinaryData.WriteData
        ' Writes the full identifier, object type and instance together, as 4 big-endian bytes.
        Array.Copy(Tool.Convert.ToArray(Me.ToUInt32, Braretix.Shared.Tools.Endianness.BigEndian, 4), 0, value, offset, 4)
    End Sub

    ''' <summary>
    ''' Determines whether this instance is valid.
    ''' </summary>
    ''' <returns>
    '''   <c>true</c> if the data is valid; otherwise, <c>false</c>.
    ''' </returns>
    Public Function IsValidData() As Boolean Implements IBinaryData.IsValidData
        Return True
    End Function

    ''' <summary>
    ''' Writes XML object.
    ''' </summary>
    ''' <param name="writer">The writer.</param>
    ''' <param name="name">Name of the XML node.</param>
    Public Sub WriteXml(ByVal writer As System.Xml.XmlWriter, ByVal name As String) Implements IBinaryData.WriteXml

    End Sub

    ''' <summary>
    ''' Reads XML node.
    ''' </summary>
    ''' <param name="root">The source xml node.</param>
    Public Sub ReadXml(ByVal root As System.Xml.XmlElement) Implements IBinaryData.ReadXml

    End Sub

    ''' <summary>
    ''' Returns a string that represents the current object.
    ''' </summary>
    ''' <returns>A string that represents the current object.</returns>
    Public Overrides Function ToString() As String
        ' The result has no separator, e.g. "Calendar5".
        Return "Calendar" & MyBase.InstanceId
    End Function

    ''' <summary>
    ''' Determines whether this instance is empty.
    ''' </summary>
    ''' <returns>
    '''   <c>true</c> if this instance is empty; otherwise, <c>false</c>.
    ''' </returns>
    Public Function IsEmpty() As Boolean Implements IBinaryData.IsEmpty
        ' A reference never counts as empty, so it is always written.
        Return False
    End Function

#End Region

End Class
End Namespace
