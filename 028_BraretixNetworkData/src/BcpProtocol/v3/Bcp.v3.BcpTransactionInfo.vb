Namespace BcpProtocol.v3

    Public Class BcpTransactionInfo

        ' Members
        Private Const HeaderSize As Integer = 24

        Private m_SequenceNumber As Integer
        Private m_TransactionType As TransactionType
        Private m_Data() As Byte = New Byte(-1) {}

        ''' <summary>
        ''' Initializes a new instance of the BcpTransactionInfo class.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Gets or sets the sequence number of the message.
        ''' </summary>
        ''' <value>The sequence number of the message.</value>
        ''' <returns>The sequence number of the message.</returns>        
        Public Property SequenceNumber As Integer
            Get
                Return m_SequenceNumber
            End Get
            Set(value As Integer)
                m_SequenceNumber = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the binary data contained in the message.
        ''' </summary>
        ''' <value>An array of bytes containing the binary data of the message.</value>
        ''' <returns>An array of bytes containing the binary data of the message.</returns>        
        Public Property Payload As Byte()
            Get
                Return m_Data
            End Get
            Set(value As Byte())
                m_Data = value
            End Set
        End Property

        ''' <summary>
        ''' Gets the current number of bytes of the data content of the message.
        ''' </summary>
        ''' <value>The number of bytes of the data content of the message.</value>
        ''' <returns>The number of bytes of the data content of the message.</returns>        
        Public ReadOnly Property DataLength As Integer
            Get
                If m_Data Is Nothing Then
                    Return 0
                End If

                Return m_Data.Length
            End Get
        End Property

        ''' <summary>
        ''' Gets the message type.
        ''' </summary>
        ''' <value>The type of the message.</value>
        ''' <returns>The type of the message.</returns>        
        Public ReadOnly Property TransactionType As TransactionType
            Get
                Return m_TransactionType
            End Get

        End Property


        ''' <summary>
        ''' Sets the size of the message to be stored within the buffer.
        ''' </summary>
        ''' <param name="length">A positive integer that indicates the length of bytes of the message.</param>
        ''' <remarks>This method replaces any existing data with a new empty buffer of the
        ''' specified number of bytes.</remarks>
        Public Sub SetDataLength(ByVal length As Integer)
            m_Data = Nothing
            ReDim m_Data(length - 1)
        End Sub

        Public Sub ReadHeader(ByVal header() As Byte)
            Dim transactionValue As Integer

            m_SequenceNumber = [Shared].Tools.BinaryConverter.ToInt32(header, 0, [Shared].Tools.Endianness.BigEndian)

            Dim messageLength As Integer = [Shared].Tools.BinaryConverter.ToInt32(header, 4, [Shared].Tools.Endianness.BigEndian)

            transactionValue = [Shared].Tools.BinaryConverter.ToInt32(header, 8, [Shared].Tools.Endianness.BigEndian)

            If transactionValue <> 0 Then
                m_TransactionType = TransactionType.Request
            Else
                m_TransactionType = TransactionType.Response
            End If

            If messageLength < HeaderSize Then
                Throw New BcpTransactionException(String.Format("Invalid message length received from server (SequenceNumber: {0}, Length: {1}).", m_SequenceNumber, messageLength))
            End If

            SetDataLength(messageLength - HeaderSize)
        End Sub

        Public Sub ReadData(payload() As Byte)
        End Sub


        ''' <summary>
        ''' Gets the buffer containing the header and data of the message.
        ''' </summary>
        ''' <returns>An array of bytes containing the header and data of the message.</returns>
        Public Function GetBuffer() As Byte()
            Dim chunkLength As New Integer
            Dim result As Byte()
            Dim length As Integer = HeaderSize

            If m_Data IsNot Nothing Then
                chunkLength = m_Data.Length
                length += chunkLength
            End If

            ReDim result(length - 1)

            [Shared].Tools.BinaryConverter.PutBytes(m_SequenceNumber, result, 0, [Shared].Tools.Endianness.BigEndian)
            [Shared].Tools.BinaryConverter.PutBytes(length, result, 4, [Shared].Tools.Endianness.BigEndian)
            [Shared].Tools.BinaryConverter.PutBytes(1, result, 8, [Shared].Tools.Endianness.BigEndian)

            If m_Data IsNot Nothing Then
                Array.Copy(m_Data, 0, result, HeaderSize, chunkLength)
            End If

            Return result
        End Function

    End Class

End Namespace
