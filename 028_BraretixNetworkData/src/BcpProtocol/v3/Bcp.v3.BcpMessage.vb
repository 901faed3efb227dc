Option Strict On
Option Explicit On

Imports System.Threading

Namespace BcpProtocol.v3

    ''' <summary>
    ''' The BcpMessage class serves as a base class for bcp message classes.Bcp protocol
    ''' supports two kinds of messages: a normal message and a response message. Response messages
    ''' are simply normal messages that are sent after handling a normal request.
    ''' </summary>
    ''' <remarks></remarks>
    Public MustInherit Class BcpMessage

        ' Members
        Private m_Data As BcpTransactionInfo
        Private m_Stream As System.Net.Sockets.NetworkStream


        ''' <summary>
        ''' Gets the data containing all information about the message.
        ''' </summary>
        ''' <value>A BcpTransactionInfo object.</value>
        ''' <returns>A BcpTransactionInfo object.</returns>
        Public ReadOnly Property Data As BcpTransactionInfo
            Get
                Return m_Data
            End Get
        End Property

        Public ReadOnly Property Stream As System.Net.Sockets.NetworkStream
            Get
                Return m_Stream
            End Get
        End Property

        ''' <summary>
        ''' Executes the action the message is designed to do.
        ''' </summary>        
        Friend MustOverride Sub Execute()


        ''' <summary>
        ''' Initializes a new instance of the BcpMessage class with a network stream to
        ''' send and receive data through a network.
        ''' </summary>
        ''' <param name="stream">A valid network stream.</param>
        Protected Sub New(ByVal stream As System.Net.Sockets.NetworkStream)
            m_Data = New BcpTransactionInfo
            m_Stream = stream
        End Sub

    End Class


    Friend Class BcpOutgoingMessage
        Inherits BcpMessage

        ' Members
        Private Const TransferChunkSize As Integer = 4096
        Private Const HeaderSize As Integer = 24

        ' Constructor

        ''' <summary>
        ''' Initializes a new instance of the BcpOutgoingMessage class with the specified
        ''' sequence number.
        ''' </summary>
        ''' <param name="sequenceNumber">The sequence number for the message.</param>
        ''' <param name="stream">The network stream used to communicate.</param>
        Public Sub New(ByVal sequenceNumber As Integer, stream As Net.Sockets.NetworkStream)
            MyBase.New(stream)

            Me.Data.SequenceNumber = sequenceNumber
        End Sub

        ' Methods

        ''' <summary>
        ''' Writes the message, header and data, to the network stream.
        ''' </summary>        
        Friend Overrides Sub Execute()
            Dim outData() As Byte

            Monitor.Enter(Me.Stream)

            outData = GetTransactionBuffer()

            Try
                Stream.Write(outData, 0, outData.Length)
            Catch ex As IO.IOException
                Throw New BcpConnectionLostException("The connection with the server has been lost.", ex)
            Finally
                Monitor.Exit(Me.Stream)
            End Try
        End Sub

        Private Function GetTransactionBuffer() As Byte()
            Return Data.GetBuffer
        End Function

    End Class


End Namespace
