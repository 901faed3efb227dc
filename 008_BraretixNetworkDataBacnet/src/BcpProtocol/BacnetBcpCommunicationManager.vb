#Region " Imports "

Imports Braretix.Network.Data.BcpProtocol.v3

#End Region

Namespace BcpProtocol

  Public Class BacnetBcpCommunicationManager
    Inherits BcpCommunicationManager

#Region " Methods "

    ''' <summary>
    ''' Creates a new communication transaction.
    ''' </summary>
    ''' <param name="requestObject">The object to send.</param>
    ''' <returns>The created transaction.</returns>
    Public Overrides Function CreateTransaction(ByVal requestObject As Object) As BcpTransaction

      ' Each call builds a new transaction over the manager's current stream. Nothing is carried
      ' over between requests.
      Return New BacnetBcpTransaction(Me, Me.Stream, requestObject)

    End Function

#End Region

  End Class

End Namespace
