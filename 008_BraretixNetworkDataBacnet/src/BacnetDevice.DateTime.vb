Imports Braretix.Network.Data.Bacnet.Services

Partial Public Class BacnetDevice
	Implements IBacnetDevice

	''' <summary>
	''' The service's date and time is the device's own (its Local_Date and Local_Time, read by GetDateTime).
	''' </summary>
	Private Function IBacnetService_GetDateTime() As Date Implements IBacnetService.GetDateTime
		Return GetDateTime()
	End Function

	''' <summary>
	''' The device's time is taken from the server (a UTC time synchronization; the device applies
	''' its own UTC offset), the current time in both cases.
	''' </summary>
	Private Sub IBacnetService_SynchronizeDateTime(useCurrentTime As Boolean) Implements IBacnetService.SynchronizeDateTime
		SynchronizeDateTimeWithServer()
	End Sub

End Class
