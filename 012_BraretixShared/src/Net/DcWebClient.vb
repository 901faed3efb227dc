Imports System.Net

Namespace Net

	''' <summary>
	''' Web client that doesn't keep FTP connections alive
	''' </summary>
	Public Class DcWebClient
		Inherits WebClient

		Protected Overrides Function GetWebRequest(ByVal address As Uri) As WebRequest
			Dim request As WebRequest = MyBase.GetWebRequest(address)

			' Only FTP requests are changed; the connection is closed after each request instead
			' of being reused.
			If TypeOf request Is FtpWebRequest Then
				DirectCast(request, FtpWebRequest).KeepAlive = False
			End If

			Return request
		End Function

	End Class

End Namespace
