Imports Braretix.Gpl.Model.Platforms.IP2

Namespace Configuration.IP2.Synchronization

	''' <summary>
	''' A helper class providing utilities to pack configuration requests in a more efficient manner for DMS targets.
	''' </summary>
	Public Class IP2ConfigurationRequestPacker

#Region "Constants"

		''' <summary>
		''' 4194304 is 4 × 1024 × 1024, in the units returned by ComputeRequestEntrySize.
		''' </summary>
		Private Const MaxEntriesPerBatchRequest As Integer = 1000
		Private Const MaxBatchRequestPayloadSize As Integer = 4194304
		Private Const BatchRequestTimeout As Integer = 300000

#End Region

#Region "Constructor"

		Public Sub New(ByVal platform As IP2Platform)

			_BatchPackager = New IP2BatchConfigurationRequestPackager(platform)

		End Sub

#End Region

#Region "Public Properties"

		''' <summary>
		''' Gets the target <see cref="IP2Platform"></see> for the object.
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		Public ReadOnly Property Platform As IP2Platform
			Get
				Return BatchPackager.Platform
			End Get
		End Property

#End Region

#Region "Public Methods"

		''' <summary>
		''' Keeps the input order: a request that cannot be batched first closes the open batch,
		''' then goes out unchanged after it. An empty input gives an empty list.
		''' </summary>
		Public Function PackRequests(ByVal requests As List(Of IP2ConfigurationRequest)) As List(Of IP2ConfigurationRequest)

			Dim newRequests = New List(Of IP2ConfigurationRequest)
			Dim batchSize As Integer
			Dim batchRequests As List(Of IP2ConfigurationRequest) = Nothing
			For Each request In requests

				If Not IsRequestBatchable(request) Then
					' Not batchable.
					' Create the batch request and add it to the package list.
					If batchRequests IsNot Nothing Then
						newRequests.Add(CreateBatchRequest(batchRequests))
						batchRequests = Nothing
					End If

					' Add the original request to the package list.
					newRequests.Add(request)
					Continue For
				End If

				Dim requestSize = ComputeRequestBatchEntrySize(request)

				' The request can be batched.
				' Check if we need to generate a batch request.

				If batchRequests IsNot Nothing Then
					' A batch closes before it would exceed 1000 entries or its payload would
					' reach the limit. With entries of 3000000 and 2000000, the sum 5000000 is at
					' least 4194304, so the second entry opens a new batch. An entry larger than
					' the limit still gets a batch by itself.
					If batchRequests.Count >= MaxEntriesPerBatchRequest OrElse batchSize + requestSize >= MaxBatchRequestPayloadSize Then
						' We reached the max batch size for the request.
						' Generate a new batch request.
						newRequests.Add(CreateBatchRequest(batchRequests))
						batchRequests = Nothing
					End If
				End If

				If batchRequests Is Nothing Then
					' Initiate the batch request collection.
					batchRequests = New List(Of IP2ConfigurationRequest)
					batchSize = 0
				End If

				' Add the request to the current batch request.
				batchRequests.Add(request)
				batchSize += requestSize
			Next

			' Create the last batch request if any.
			If batchRequests IsNot Nothing Then
				newRequests.Add(CreateBatchRequest(batchRequests))
			End If

			Return newRequests

		End Function

#End Region

#Region "Private Methods"

		Public ReadOnly Property BatchPackager As IP2BatchConfigurationRequestPackager

		Private Function IsRequestBatchable(ByVal request As IP2ConfigurationRequest) As Boolean

			' Check if the requests can be batched.
			Return BatchPackager.CanPackageRequest(request)

		End Function

		Private Function CreateBatchRequest(ByVal requests As List(Of IP2ConfigurationRequest)) As IP2ConfigurationRequest

			Dim batchRequest = BatchPackager.PackageRequests(requests)
			' Only batch requests get this timeout. Requests passed through unbatched keep their
			' own.
			batchRequest.Data.Timeout = BatchRequestTimeout

			Return batchRequest

		End Function

		Private Function ComputeRequestBatchEntrySize(ByVal request As IP2ConfigurationRequest) As Integer

			Return BatchPackager.ComputeRequestEntrySize(request)

		End Function

#End Region

#Region "Unpacking methods"

		''' <summary>
		''' Non-batch results pass through as they are. Each batch result is replaced in place by
		''' its entries' results, keeping the overall order.
		''' </summary>
		Public Function UnpackResults(ByVal results As List(Of IP2ConfigurationResult)) As List(Of IP2ConfigurationResult)

			Dim newResults = New List(Of IP2ConfigurationResult)

			For Each result In results

				Dim request = result.Request
				If BatchPackager.IsBatchRequest(request) Then
					newResults.AddRange(BatchPackager.UnpackageResults(result))
				Else
					newResults.Add(result)
				End If
			Next

			Return newResults

		End Function

#End Region

	End Class

End Namespace
