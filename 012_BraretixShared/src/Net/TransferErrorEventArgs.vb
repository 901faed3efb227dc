' Pairs an exception raised during a transfer with the TransferFileInfo it concerns. The exception
' is handed to the ErrorEventArgs base constructor.
Imports Braretix.Shared.Runtime

Namespace Net

	''' <summary>
	''' Error raised during a file transfer
	''' </summary>
	Public Class TransferErrorEventArgs
		Inherits ErrorEventArgs

		Private m_File As TransferFileInfo

		Public ReadOnly Property File() As TransferFileInfo
			Get
				Return m_File
			End Get
		End Property

		Public Sub New(ByVal [error] As Exception, ByVal file As TransferFileInfo)
			MyBase.New([error])
			m_File = file
		End Sub

	End Class

End Namespace
