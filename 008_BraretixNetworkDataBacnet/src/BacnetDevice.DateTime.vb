Imports Braretix.Network.Data.Bacnet.Services

Partial Public Class BacnetDevice
	Implements IBacnetDevice

	''' <summary>
	''' The service's date and time is the device's own (its Local_Date and Local_Time, read by GetDateTime).
	''' </summary>
	Private Function IBacnetService_GetDateTime() As Date Implements IBacnetService.GetDateTime
		Return GetDateTime()
	End Function

End Class
