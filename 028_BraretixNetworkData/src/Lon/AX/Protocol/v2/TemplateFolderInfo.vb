' Describes a template folder, decoded as a short that gives the name's length, followed by the
' name itself.
Namespace Lon.AX.Protocol.v2
Public Class TemplateFolderInfo

  <Decodable(0, Nothing, TransactionDataType.Short)>
  Private m_NameSize As Integer

  <Decodable(1, "m_NameSize", TransactionDataType.String)>
  Public FolderName As String

End Class
End Namespace
