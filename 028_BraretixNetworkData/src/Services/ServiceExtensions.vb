Namespace Services
	Public Module ServiceExtensions

		''' <summary>
		''' Calls without forceRefresh do nothing once the service has been refreshed.
		''' </summary>
		<System.Runtime.CompilerServices.Extension()>
		Public Sub Refresh(ByVal service As ISupportCaching)
			Refresh(service, False)
		End Sub

		''' <summary>
		''' If refresh is forced, always refresh, else refresh only if the service has not been refreshed yet
		''' </summary>
		<System.Runtime.CompilerServices.Extension()>
		Public Sub Refresh(ByVal service As ISupportCaching, forceRefresh As Boolean)
			If forceRefresh OrElse Not service.IsRefreshed Then
				service.RefreshInformation()
				' The service is marked only after RefreshInformation returns, so a refresh that
				' throws is retried on the next call.
				service.SetRefreshed()
			End If
		End Sub

	End Module
End Namespace
