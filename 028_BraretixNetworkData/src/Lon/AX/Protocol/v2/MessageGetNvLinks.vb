' Network variable link list: a count short and a list of MessageNvLink entries tied to it.
' ToNetworkVariableLinkCollection turns the decoded list into a NetworkVariableLinkCollection for
' a given network.
Namespace Lon.AX.Protocol.v2
Public Class MessageGetNvLinks

  <Decodable(0, Nothing, TransactionDataType.Short)>
  Public NumberOfLinks As Integer


  <DecodableCollection(1, "NumberOfLinks", GetType(MessageNvLink))>
  Public NvLinks As List(Of MessageNvLink)


  Public Sub New()
    Me.NvLinks = New List(Of MessageNvLink)
  End Sub


  Public Shared Function ToNetworkVariableLinkCollection(network As LonNetwork, messageList As MessageGetNvLinks, allowDuplicateSubnetNodeId As Boolean) As NetworkVariableLinkCollection
    Dim myCollection As New NetworkVariableLinkCollection

    ' Set before any Add, so this setting is already in place for every link added below.
    myCollection.AllowDuplicateSubnetNodeId = allowDuplicateSubnetNodeId

    Dim myMessage As MessageNvLink
    Dim myLink As NetworkVariableLink
    ' A Nothing list gives an empty collection. Otherwise each entry becomes a link built from its
    ' source subnet, node, variable name and index, added in list order.
    If messageList.NvLinks IsNot Nothing Then
      For Each myMessage In messageList.NvLinks
        myLink = New NetworkVariableLink(network, myMessage.SourceSubnetId, myMessage.SourceNodeId, myMessage.SourceNetworkVariable, myMessage.SourceNetworkVariableIndex)
        myCollection.Add(myLink)
      Next
    End If
    Return myCollection
  End Function


End Class
End Namespace
