' Describes a file to fetch from a remote URI into a local path. Each shorter constructor chains
' to the four-argument one, which passes everything to TransferFileInfo. When omitted, credentials
' default to Nothing and overwriting an existing file defaults to True.
Imports System.Net

Namespace Net

	''' <summary>
	''' A file to download
	''' </summary>
	Public Class DownloadFileInfo
		Inherits TransferFileInfo

		Public Sub New(ByVal localFileName As String, ByVal remoteFileUri As Uri)
			Me.New(localFileName, remoteFileUri, Nothing, True)
		End Sub

		Public Sub New(ByVal localFileName As String, ByVal remoteFileUri As Uri, ByVal credentials As NetworkCredential)
			Me.New(localFileName, remoteFileUri, credentials, True)
		End Sub

		Public Sub New(ByVal localFileName As String, ByVal remoteFileUri As Uri, ByVal overwriteExistingFile As Boolean)
			Me.New(localFileName, remoteFileUri, Nothing, overwriteExistingFile)
		End Sub

		Public Sub New(ByVal localFileName As String, ByVal remoteFileUri As Uri, ByVal credentials As NetworkCredential, ByVal overwriteExistingFile As Boolean)
			MyBase.New(localFileName, remoteFileUri, credentials, overwriteExistingFile)
		End Sub

	End Class

End Namespace
