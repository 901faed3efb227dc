' Carries the settings for one file transfer as plain get/set properties, which are handed to
' LonNetwork's WriteFtpDataToDevices and ReadFtpDataFromDevice; nothing here validates or
' interprets the values.
Namespace Lon
Public Class FileTransfer

	Private m_FileIndex As Integer
	Public Property FileIndex() As Integer
		Set(ByVal value As Integer)
			Me.m_FileIndex = value
		End Set
		Get
			Return Me.m_FileIndex
		End Get
	End Property

	''' <summary>
	''' Both timeouts here start at 30000 and RetryCount starts at 3 unless a caller overrides them,
	''' while FileIndex, StartPosition and ReadBufferLength start at 0.
	''' </summary>
	Private m_TxTimeOut As Integer = 30000
	Public Property TxTimeOut() As Integer
		Set(ByVal value As Integer)
			Me.m_TxTimeOut = value
		End Set
		Get
			Return Me.m_TxTimeOut
		End Get
	End Property

	Private m_RxTimeOut As Integer = 30000
	Public Property RxTimeOut() As Integer
		Set(ByVal value As Integer)
			Me.m_RxTimeOut = value
		End Set
		Get
			Return Me.m_RxTimeOut
		End Get
	End Property

	Private m_HostTimeOut As Integer = 30000
	Public Property HostTimeOut() As Integer
		Set(ByVal value As Integer)
			Me.m_HostTimeOut = value
		End Set
		Get
			Return Me.m_HostTimeOut
		End Get
	End Property

	Private m_RetryCount As Integer = 3
	Public Property RetryCount() As Integer
		Set(ByVal value As Integer)
			Me.m_RetryCount = value
		End Set
		Get
			Return Me.m_RetryCount
		End Get
	End Property

	Private m_StartPosition As Integer
	Public Property StartPosition() As Integer
		Set(ByVal value As Integer)
			Me.m_StartPosition = value
		End Set
		Get
			Return Me.m_StartPosition
		End Get
	End Property

	Private m_ReadBufferLength As Integer
	Public Property ReadBufferLength() As Integer
		Set(ByVal value As Integer)
			Me.m_ReadBufferLength = value
		End Set
		Get
			Return Me.m_ReadBufferLength
		End Get
	End Property

	''' <summary>
	''' Reports 0 instead of throwing when Data was never set or was set to Nothing, so callers can
	''' size buffers without a null check; a 512-byte array gives 512.
	''' </summary>
	Public ReadOnly Property DataLength() As Integer
		Get
			If Me.m_Data Is Nothing Then
				Return 0
			Else
				Return m_Data.Length
			End If
		End Get
	End Property

	Private m_Data() As Byte
	Public Property Data() As Byte()
		Set(ByVal Value() As Byte)
			Me.m_Data = Value
		End Set
		Get
			Return Me.m_Data
		End Get
	End Property

End Class
End Namespace
