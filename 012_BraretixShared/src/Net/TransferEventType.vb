' Friend event kinds for batch, download and upload transfers: started, progress and completed,
' plus a transfer error.
Namespace Net

	Friend Enum TransferEventType
		BatchOperationStarted
		BatchOperationProgress
		BatchOperationCompleted

		FileDownloadStarted
		FileDownloadProgress
		FileDownloadCompleted

		FileUploadStarted
		FileUploadProgress
		FileUploadCompleted

		TransferError
	End Enum
End Namespace
