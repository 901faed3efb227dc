Namespace Lon.AX.Protocol.v2
''' <summary>
''' Folder list reply: a count short and a TemplateFolderInfo collection tied to it; the list starts
''' empty in the constructor.
''' </summary>
Public Class TemplateFoldersInfo

  <Decodable(0, Nothing, TransactionDataType.Short)>
  Private m_NumberOfFolders As Short

  <DecodableCollection(1, "m_NumberOfFolders", GetType(TemplateFolderInfo))>
  Public Folders As List(Of TemplateFolderInfo)

  Public Sub New()
    Me.Folders = New List(Of TemplateFolderInfo)
  End Sub

End Class
End Namespace
