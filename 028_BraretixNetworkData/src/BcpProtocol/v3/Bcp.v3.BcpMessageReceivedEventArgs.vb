Option Strict On
Option Explicit On

Namespace BcpProtocol.v3

    ''' <summary>
    ''' The MessageReceivedEventArgs class encapsulates the information to provide
    ''' as the parameter of the MessageReceived event.
    ''' </summary>
    Public Class MessageReceivedEventArgs
        Inherits EventArgs

        ' Members
        Private m_Message As BcpIncomingMessage

        ''' <summary>
        ''' Gets the BcpIncomingMessage that was sent from the client and received by the 
        ''' server and containing all the information of the message.
        ''' </summary>
        ''' <value>A BcpIncomingMessage that represents the message sent by the client.</value>
        ''' <returns>A BcpIncomingMessage that represents the message sent by the client.</returns>
        Public ReadOnly Property Message As BcpIncomingMessage
            Get
                Return m_Message
            End Get
        End Property

        ''' <summary>
        ''' Initializes a new instance of the MessageReceivedEventArgs class.
        ''' </summary>
        ''' <param name="message">The BcpIncomingMessage that was sent by the client.</param>
        Public Sub New(ByVal message As BcpIncomingMessage)
            m_Message = message
        End Sub

    End Class

End Namespace
