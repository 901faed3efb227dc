' Carries one progress snapshot of a transfer: the file, the total and transferred byte counts and
' the speed. From these the constructor derives the percentage, the time left and its text once.
' Every value is fixed at construction, so each report needs a new instance.
Imports Braretix.Shared.Tools

Namespace Net

	''' <summary>
	''' Progress information about a file transfer
	''' </summary>
	Public Class FileTransferInfoEventArgs
		Inherits EventArgs

		Private m_File As TransferFileInfo
		Private m_TotalBytes As Long
		Private m_BytesTransferred As Long
		Private m_CurrentSpeed As Integer
		Private m_Percentage As Integer
		Private m_TimeLeft As TimeSpan
		Private m_TimeLeftText As String

		Public ReadOnly Property File() As TransferFileInfo
			Get
				Return m_File
			End Get
		End Property

		Public ReadOnly Property TotalBytes() As Long
			Get
				Return m_TotalBytes
			End Get
		End Property

		Public ReadOnly Property BytesTransferred() As Long
			Get
				Return m_BytesTransferred
			End Get
		End Property

		''' <summary>
		''' BytesRemaining is computed on each read from the two counts rather than stored.
		''' </summary>
		Public ReadOnly Property BytesRemaining() As Long
			Get
				Return m_TotalBytes - m_BytesTransferred
			End Get
		End Property

		Public ReadOnly Property CurrentSpeed() As Integer
			Get
				Return m_CurrentSpeed
			End Get
		End Property

		Public ReadOnly Property TimeLeft() As TimeSpan
			Get
				Return m_TimeLeft
			End Get
		End Property

		Public ReadOnly Property Percentage() As Integer
			Get
				Return m_Percentage
			End Get
		End Property

		Public ReadOnly Property TimeLeftText() As String
			Get
				Return m_TimeLeftText
			End Get
		End Property

		Public Sub New(ByVal file As TransferFileInfo, ByVal totalBytes As Long, ByVal bytesTransferred As Long, ByVal currentSpeed As Integer)
			m_File = file
			m_TotalBytes = totalBytes
			m_BytesTransferred = bytesTransferred
			m_CurrentSpeed = currentSpeed

			' A zero total would make the division meaningless, so the percentage is reported as
			' 0.
			If m_TotalBytes = 0 Then
				m_Percentage = 0
			Else
				' CInt rounds the result: 250 of 1000 bytes gives 25, and 1 of 3 bytes gives 33.
				m_Percentage = CInt(m_BytesTransferred / m_TotalBytes * 100)
			End If

			' With no speed, the time left is reported as zero rather than dividing by zero.
			If currentSpeed = 0 Then
				m_TimeLeft = TimeSpan.FromSeconds(0)
			Else
				' The remaining bytes are divided by the speed and read as seconds: 750 remaining
				' at a speed of 250 gives 3 seconds.
				m_TimeLeft = TimeSpan.FromSeconds((totalBytes - bytesTransferred) / currentSpeed)
			End If

			m_TimeLeftText = DateTimeTools.ConvertTimeSpanToText(m_TimeLeft)
		End Sub

	End Class

End Namespace
