Imports Braretix.Gpl.Model.Logging
Imports Braretix.Gpl.Model.Platforms.IP2
Imports NLog

Namespace Configuration.IP2.Synchronization

	''' <summary>
	''' A helper class providing utilities to send configuration requests to a DMS.
	''' </summary>
	Public Class IP2ConfigurationRequestHandler

#Region "Constructor"

		''' <summary>
		''' The sender's SendingRequests and RequestsSent events are handled below, so every send
		''' through this handler is packed before it goes out and unpacked when results come back.
		''' </summary>
		Public Sub New(ByVal platform As IP2Platform)

			m_Sender = New IP2ConfigurationRequestSender(platform)
			_Packer = New IP2ConfigurationRequestPacker(platform)

		End Sub

#End Region

#Region "Public Properties"

		''' <summary>
		''' Gets the target <see cref="IP2Platform"></see> for the request.
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		Public ReadOnly Property Platform As IP2Platform
			Get
				Return Sender.Platform
			End Get
		End Property

		''' <summary>
		''' Gets the <see cref="IP2ConfigurationRequestSender"></see> component used to communicate with the device.
		''' </summary>
		Private WithEvents m_Sender As IP2ConfigurationRequestSender
		Private ReadOnly Property Sender As IP2ConfigurationRequestSender
			Get
				Return m_Sender
			End Get
		End Property

#End Region

#Region "Public Methods"

		''' <summary>
		''' Sends a new configuration request to the device.
		''' </summary>
		''' <param name="request">The <see cref="IP2ConfigurationRequest"></see> to send.</param>
		''' <returns>The <see cref="IP2ConfigurationResult"></see> for the request. This may be the result for a batch request encapsulating the original request.</returns>
		Public Function SendRequest(ByVal request As IP2ConfigurationRequest) As IP2ConfigurationResult

			' Wraps the single request in a list. Results are unpacked to one per request, so the
			' first result belongs to this request. FirstOrDefault returns Nothing if no result
			' comes back.
			Return SendRequests(New IP2ConfigurationRequest() {request}.ToList).FirstOrDefault()

		End Function

		''' <summary>
		''' Sends a list of requests to the device.
		''' </summary>
		''' <param name="requests">The list of <see cref="IP2ConfigurationRequest"></see> to send to the device.</param>
		''' <returns>The list of <see cref="IP2ConfigurationResult"></see> for the specified requests.</returns>
		''' <remarks>A corresponding <see cref="IP2ConfigurationResult"></see> item exists for every <see cref="IP2ConfigurationRequest"></see> entry provided.</remarks>
		Public Function SendRequests(ByVal requests As List(Of IP2ConfigurationRequest)) As List(Of IP2ConfigurationResult)

			' With NeverThrow, failures come back inside the results instead of being raised. They
			' are raised below as one exception, after the timing has been logged.
			Dim start = DateTime.Now

			' Send the requests.
			Dim results = Sender.SendRequests(requests, IP2ConfigurationRequestErrorHandlingMode.NeverThrow)


			Dim stop_ = DateTime.Now
			m_Logger.Trace("Configuration took {0} sec.", stop_.Subtract(start).TotalSeconds)

			' Handle errors if any.
			ManageRequestErrors(results)

			Return results

		End Function

#End Region

#Region "Private Methods: Request Packing"

		Private ReadOnly Property Packer As IP2ConfigurationRequestPacker

		''' <summary>
		''' Replaces the contents of e.Requests rather than the list itself, so the sender sees the
		''' packed requests through the list it raised the event with. PackRequests returns a new
		''' list, so clearing first loses nothing.
		''' </summary>
		Private Sub OnSendingRequests(ByVal source As Object, ByVal e As IP2ConfigurationRequestsEventArgs) Handles m_Sender.SendingRequests

			Dim start = DateTime.Now

			' Pack the requests.
			Dim packedRequests = Packer.PackRequests(e.Requests)

			' Update the original requests with the packed ones.
			e.Requests.Clear()
			e.Requests.AddRange(packedRequests)

			Dim stop_ = DateTime.Now
			m_Logger.Trace("Configuration request packing took {0} sec.", stop_.Subtract(start).TotalSeconds)

		End Sub

		''' <summary>
		''' Batch results are expanded back into their per-request results in the same list. Callers
		''' get results matching the requests they passed, not the batches.
		''' </summary>
		Private Sub OnRequestsSent(ByVal source As Object, ByVal e As IP2ConfigurationResultsEventArgs) Handles m_Sender.RequestsSent

			Dim start = DateTime.Now

			' Unpack the requests.
			Dim unpackedResults = Packer.UnpackResults(e.Results)

			' Update the original results with the unpacked ones.
			e.Results.Clear()
			e.Results.AddRange(unpackedResults)

			Dim stop_ = DateTime.Now
			m_Logger.Trace("Configuration results unpacking took {0} sec.", stop_.Subtract(start).TotalSeconds)

		End Sub

#End Region

#Region "Private Methods: Error Handling"

		''' <summary>
		''' Every result is checked and logged before anything is thrown, and all errors travel
		''' together in one IP2ConfigurationException. With no errors the method returns normally.
		''' One error or several only changes the message.
		''' </summary>
		Private Sub ManageRequestErrors(ByVal results As List(Of IP2ConfigurationResult))

			Dim errors = New List(Of Exception)
			For Each result In results
				If result.HasError Then
					' Add the error to the list.
					errors.Add(result.Error)

					' Log the error.
					LogResultError(result)
				End If
			Next

			Dim count = errors.Count
			If count = 0 Then
				Return
			End If

			Dim message = If(count = 1, "An error occurred while synchronizing the configuration.", "Multiple errors occurred while synchronizing the configuration.")
			Throw New IP2ConfigurationException(message, errors)

		End Sub

		''' <summary>
		''' A wrapped OperationCanceledException is logged with its own message. Any other error is
		''' logged with its innermost exception's message, so the text of outer wrappers never
		''' reaches the log.
		''' </summary>
		Private Sub LogResultError(ByVal result As IP2ConfigurationResult)

			Dim resultError = result.Error
			If resultError IsNot Nothing Then

				' Prepare the error message.
				Dim header = "Configuration error"
				Dim error_name = GetRootRequestContextName(result.Request.Context)
				If Not String.IsNullOrEmpty(error_name) Then
					header = String.Format("{0} configuration error", error_name)
				End If

				Dim exception_to_log As Exception
				' we hide in the logs the timeout exception because it's handled in ReadForce, and this is by default behaviour of the user
				If TypeOf resultError Is IP2ConfigurationRequestException AndAlso TypeOf resultError.InnerException Is OperationCanceledException Then
					exception_to_log = resultError.InnerException
				Else
					exception_to_log = resultError.GetBaseException()
				End If

				' Log the error.
				m_Logger.Error(String.Format("{0} : {1}", header, exception_to_log.Message))

			End If

		End Sub

#End Region

#Region "Private Methods : Error Context Handling"

		' Returns the most relevant name for the specified context.
		Private Function GetRootRequestContextName(ByVal context As IIP2ConfigurationContext) As String
			' A missing context yields an empty name, which leaves the log header as
			' "Configuration error".
			If context Is Nothing Then
				Return String.Empty
			End If

			'check if a sub context has a name
			Dim inner_context_names = String.Empty
			' Names found among the inner contexts win over this context's own name and are joined
			' in order. For inner contexts named A and B under a context named C, the result is
			' "A, B". A context with no named descendants falls back to its own Name.
			For Each inner_context In context.InnerContexts
				Dim inner_context_name = GetRootRequestContextName(inner_context)
				If Not String.IsNullOrEmpty(inner_context_name) Then
					If String.IsNullOrEmpty(inner_context_names) Then
						inner_context_names = inner_context_name
					Else
						inner_context_names = String.Format("{0}, {1}", inner_context_names, inner_context_name)
					End If
				End If
			Next

			If Not String.IsNullOrEmpty(inner_context_names) Then
				Return inner_context_names
			End If

			Return context.Name
		End Function

#End Region

#Region "Private Properties & Fields"

		''' <summary>
		''' Same logger name as IP2ConfigurationWriter, so request timings and writer progress land
		''' in one log.
		''' </summary>
		Private m_Logger As Logger = LogManager.GetLogger(LoggerNameProvider.Synchronization & ".IP2")

#End Region


	End Class

End Namespace
