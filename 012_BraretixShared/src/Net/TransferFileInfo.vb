' Base for upload and download descriptions. The protected constructor fixes the local path,
' remote URI, credentials and overwrite flag. Size and SkipFile can be changed only by code in
' this assembly, while Tag carries any caller data.
Imports System.Net

Namespace Net

	''' <summary>
	''' A file to transfer
	''' </summary>
	Public MustInherit Class TransferFileInfo

		Private m_LocalFileName As String
		Private m_RemoteFileUri As Uri
		''' <summary>
		''' Stays 0 until SetFileSize is called. Only -1 makes IsValid false, so a file that was
		''' never sized counts as valid.
		''' </summary>
		Private m_FileSize As Long
		Private m_Credentials As NetworkCredential
		Private m_Tag As Object
		Private m_OverwriteExistingFile As Boolean
		Private m_SkipFile As Boolean
		''' <summary>
		''' Backs the public CreateFolder property and starts as False.
		''' </summary>
		Private m_CreateDirectory As Boolean

		Public ReadOnly Property LocalFileName() As String
			Get
				Return m_LocalFileName
			End Get
		End Property

		Public ReadOnly Property RemoteFileUri() As Uri
			Get
				Return m_RemoteFileUri
			End Get
		End Property

		Public ReadOnly Property FileSize() As Long
			Get
				Return m_FileSize
			End Get
		End Property

		Public ReadOnly Property IsValid() As Boolean
			Get
				Return Not (m_FileSize = -1)
			End Get
		End Property

		Public ReadOnly Property Credentials() As NetworkCredential
			Get
				Return m_Credentials
			End Get
		End Property

		Public Property OverwriteExistingFile() As Boolean
			Get
				Return m_OverwriteExistingFile
			End Get
			Set(ByVal value As Boolean)
				m_OverwriteExistingFile = value
			End Set
		End Property

		Public Property Tag() As Object
			Get
				Return m_Tag
			End Get
			Set(ByVal value As Object)
				m_Tag = value
			End Set
		End Property

		Friend Property SkipFile() As Boolean
			Get
				Return m_SkipFile
			End Get
			Set(ByVal value As Boolean)
				m_SkipFile = value
			End Set
		End Property

		Public Property CreateFolder() As Boolean
			Get
				Return m_CreateDirectory
			End Get
			Set(ByVal value As Boolean)
				m_CreateDirectory = value
			End Set
		End Property

		Protected Sub New(ByVal localFileName As String, ByVal remoteFileUri As Uri, ByVal credentials As NetworkCredential, ByVal overwriteExistingFile As Boolean)
			m_LocalFileName = localFileName
			m_RemoteFileUri = remoteFileUri
			m_Credentials = credentials
			m_OverwriteExistingFile = overwriteExistingFile
		End Sub

		''' <summary>
		''' Friend scope limits who records the size to this assembly; passing -1 marks the file
		''' invalid.
		''' </summary>
		Friend Sub SetFileSize(ByVal size As Long)
			m_FileSize = size
		End Sub

	End Class

End Namespace
