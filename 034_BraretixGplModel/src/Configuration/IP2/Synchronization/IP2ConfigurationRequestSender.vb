' Sends configuration requests for an IP2 platform through the device's REST communication
' service, either one at a time or as an ordered batch, on the calling thread or inside Task.Run.
' Every public overload funnels into InternalSendRequest or InternalSendRequests and uses
' AlwaysThrow when no error mode is given. A single send raises SendingRequest, then RequestError
' on failure, and always RequestSent. A batch also raises SendingRequests, whose handlers may swap
' the request list, and RequestsSent, whose handlers may swap the returned results. In a batch,
' the first failure that throws stops further sends, and every request after it is marked
' canceled.
Option Strict On

Imports Braretix.Network.Data.Rest
Imports Braretix.Network.Data.Rest.Requests
Imports Braretix.Network.Data.Rest.Services

Namespace Configuration.IP2.Synchronization

    Public Class IP2ConfigurationRequestSender

        Private m_Platform As Braretix.Gpl.Model.Platforms.IP2.IP2Platform

        Public ReadOnly Property Platform As Platforms.IP2.IP2Platform
            Get
                Return m_Platform
            End Get
        End Property

        Public Delegate Sub SendingRequestEventHandler(sender As Object, e As IP2ConfigurationRequestEventArgs)

        Public Event SendingRequest As SendingRequestEventHandler

        Public Delegate Sub RequestSentEventHandler(sender As Object, e As IP2ConfigurationResultEventArgs)

        Public Event RequestSent As RequestSentEventHandler

        ''' <summary>
        ''' A handler that sets IsHandled keeps the error off the result and prevents any throw for
        ''' that request.
        ''' </summary>
        Public Delegate Sub RequestErrorEventHandler(sender As Object, e As IP2ConfigurationRequestErrorEventArgs)

        Public Event RequestError As RequestErrorEventHandler

        ''' <summary>
        ''' Handlers may replace the list through e.Requests; the batch sends whatever list is read
        ''' back afterwards.
        ''' </summary>
        Public Delegate Sub SendingRequestsEventHandler(sender As Object, e As IP2ConfigurationRequestsEventArgs)

        Public Event SendingRequests As SendingRequestsEventHandler

        ''' <summary>
        ''' Handlers may replace e.Results, and that collection becomes the batch's return value.
        ''' </summary>
        Public Delegate Sub RequestsSentEventHandler(sender As Object, e As IP2ConfigurationResultsEventArgs)

        Public Event RequestsSent As RequestsSentEventHandler

        Public Sub New(platform As Platforms.IP2.IP2Platform)
            Me.m_Platform = platform
        End Sub

        Public Function SendRequest(request As IP2ConfigurationRequest) As IP2ConfigurationResult
            Return Me.SendRequest(request, IP2ConfigurationRequestErrorHandlingMode.AlwaysThrow)
        End Function

        Public Function SendRequest(request As IP2ConfigurationRequest, errorMode As IP2ConfigurationRequestErrorHandlingMode) As IP2ConfigurationResult
            ' Nothing here yields an empty nullable token, so the cancellation check is skipped.
            Return Me.InternalSendRequest(request, Nothing, errorMode)
        End Function

        Public Function SendRequestAsync(request As IP2ConfigurationRequest) As Task(Of IP2ConfigurationResult)
            Return Me.SendRequestAsync(request, IP2ConfigurationRequestErrorHandlingMode.AlwaysThrow)
        End Function

        Public Function SendRequestAsync(request As IP2ConfigurationRequest, errorMode As IP2ConfigurationRequestErrorHandlingMode) As Task(Of IP2ConfigurationResult)
            ' In this three-argument call Nothing converts to a default CancellationToken, which
            ' can never be canceled.
            Return Me.SendRequestAsync(request, Nothing, errorMode)
        End Function

        Public Function SendRequestAsync(request As IP2ConfigurationRequest, cancellationToken As Threading.CancellationToken) As Task(Of IP2ConfigurationResult)
            Return Me.SendRequestAsync(request, cancellationToken, IP2ConfigurationRequestErrorHandlingMode.AlwaysThrow)
        End Function

        Public Function SendRequestAsync(request As IP2ConfigurationRequest, cancellationToken As Threading.CancellationToken, errorMode As IP2ConfigurationRequestErrorHandlingMode) As Task(Of IP2ConfigurationResult)
            ' Cancellation is observed only by the check at the start of each send; the token is
            ' not handed to Task.Run or to the REST service.
            Return System.Threading.Tasks.Task.Run(Function() Me.InternalSendRequest(request, cancellationToken, errorMode))
        End Function

        Public Function SendRequests(requests As List(Of IP2ConfigurationRequest)) As List(Of IP2ConfigurationResult)
            Return Me.SendRequests(requests, IP2ConfigurationRequestErrorHandlingMode.AlwaysThrow)
        End Function

        Public Function SendRequests(requests As List(Of IP2ConfigurationRequest), errorMode As IP2ConfigurationRequestErrorHandlingMode) As List(Of IP2ConfigurationResult)
            Return Me.InternalSendRequests(requests, Nothing, errorMode)
        End Function

        Public Function SendRequestsAsync(requests As List(Of IP2ConfigurationRequest)) As Task(Of List(Of IP2ConfigurationResult))
            Return Me.SendRequestsAsync(requests, IP2ConfigurationRequestErrorHandlingMode.AlwaysThrow)
        End Function

        Public Function SendRequestsAsync(requests As List(Of IP2ConfigurationRequest), errorMode As IP2ConfigurationRequestErrorHandlingMode) As Task(Of List(Of IP2ConfigurationResult))
            Return Me.SendRequestsAsync(requests, Nothing, errorMode)
        End Function

        Public Function SendRequestsAsync(requests As List(Of IP2ConfigurationRequest), cancellationToken As Threading.CancellationToken) As Task(Of List(Of IP2ConfigurationResult))
            Return Me.SendRequestsAsync(requests, cancellationToken, IP2ConfigurationRequestErrorHandlingMode.AlwaysThrow)
        End Function

        Public Function SendRequestsAsync(requests As List(Of IP2ConfigurationRequest), cancellationToken As Threading.CancellationToken, errorMode As IP2ConfigurationRequestErrorHandlingMode) As Task(Of List(Of IP2ConfigurationResult))
            Return System.Threading.Tasks.Task.Run(Function() Me.InternalSendRequests(requests, cancellationToken, errorMode))
        End Function

        ''' <summary>
        ''' The result object is created before the Try, so RequestSent receives it on every path:
        ''' success, handled error, recorded error, or thrown wrapper.
        ''' </summary>
        Private Function InternalSendRequest(request As IP2ConfigurationRequest, cancellationToken As Threading.CancellationToken?, errorMode As IP2ConfigurationRequestErrorHandlingMode) As IP2ConfigurationResult
            If cancellationToken IsNot Nothing Then
                ' Cancellation throws here, before the Try, so no events are raised for a canceled
                ' request.
                cancellationToken.Value.ThrowIfCancellationRequested()
            End If

            Dim restService = Me.Platform.Device.GetService(Of IRestCommunicationService)()

            Dim rv = New IP2ConfigurationResult(request)

            Try
                ' Raised inside the Try, so an exception from a SendingRequest handler goes
                ' through the same error path as a failed send.
                Me.OnSendingRequest(New IP2ConfigurationRequestEventArgs(request))
                Dim response = restService.SendRequest(request.CreateRequestObject())
                rv.SetResponse(response)
            Catch ex As Exception
                Dim requestException = TryCast(ex, RestRequestException)
                If requestException IsNot Nothing Then
                    ' A RestRequestException carries the HTTP response, which is kept so callers
                    ' can inspect status and content even on failure.
                    rv.SetResponse(requestException.Response)
                End If
                Dim e = New IP2ConfigurationRequestErrorEventArgs(request, ex)
                Me.OnRequestError(e)
                ' When a handler marks the error handled, the result has no Error and nothing is
                ' thrown, so it looks like a success apart from any kept response.
                If Not e.IsHandled Then
                    rv.SetError(ex)
                    If Me.ShouldThrowOnError(errorMode, ex) Then
                        ' The wrapper records which request failed; ShouldThrowOnError unwraps it
                        ' to judge the inner exception.
                        Throw New IP2ConfigurationRequestException(request, ex.Message, ex)
                    End If
                End If
            Finally
                ' This runs before any thrown exception leaves the method.
                Me.OnRequestSent(New IP2ConfigurationResultEventArgs(rv))
            End Try

            Return rv
        End Function

        Private Function InternalSendRequests(requests As List(Of IP2ConfigurationRequest), cancellationToken As Threading.CancellationToken?, errorMode As IP2ConfigurationRequestErrorHandlingMode) As List(Of IP2ConfigurationResult)
            If cancellationToken IsNot Nothing Then
                cancellationToken.Value.ThrowIfCancellationRequested()
            End If

            ' Filled with one result per request, in request order, before anything is sent.
            Dim rv = New IP2ConfigurationResultCollection

            Try
                Dim e = New IP2ConfigurationRequestsEventArgs(requests)
                Me.OnSendingRequests(e)
                requests = e.Requests

                ' Prefilling means skipped or unsent requests still have an entry when
                ' RequestsSent fires, even if the loop throws.
                rv.AddRange(requests.Select(Function(r) New IP2ConfigurationResult(r)))
                Dim requestException As Exception = Nothing
                For Each request In requests
                    ' Lookup is by reference, so a request object listed twice maps to its first
                    ' result both times.
                    Dim requestResult = rv.GetRequestResult(request)

                    If requestException IsNot Nothing Then
                        ' Once a send has thrown, later requests are not sent; each records an
                        ' OperationCanceledException that wraps the first failure.
                        requestResult.SetError(New OperationCanceledException("The operation was canceled as the result of a previous error", requestException))
                        Continue For
                    End If

                    Dim internalResult As IP2ConfigurationResult

                    Try
                        ' Adding ThrowOnCommunicationErrors to the caller's mode lets a
                        ' communication failure in the single send throw and be caught below,
                        ' which halts the batch. A request error that does not throw is copied
                        ' from internalResult, and the batch continues.
                        Dim internalErrorMode = errorMode Or IP2ConfigurationRequestErrorHandlingMode.ThrowOnCommunicationErrors
                        internalResult = Me.InternalSendRequest(request, cancellationToken, internalErrorMode)
                        ' InternalSendRequest builds its own result, so its response and error are
                        ' copied into the prefilled entry.
                        requestResult.SetResponse(internalResult.Response)
                        requestResult.SetError(internalResult.Error)
                    Catch ex As Exception
                        ' The caught exception is usually the IP2ConfigurationRequestException
                        ' wrapper, whose InnerException holds the RestRequestException and its
                        ' response. A cancellation exception from the token check also lands here
                        ' and stops the batch.
                        Dim requestEx = TryCast(ex.InnerException, RestRequestException)
                        If requestEx IsNot Nothing Then
                            requestResult.SetResponse(requestEx.Response)
                        End If
                        requestResult.SetError(ex)
                        requestException = ex
                    End Try
                Next

                ' Judged against the caller's original mode, not the widened internal one; with no
                ' failure, requestException is Nothing and nothing is thrown.
                If Me.ShouldThrowOnError(errorMode, requestException) Then
                    Throw requestException
                End If
            Finally
                ' The event args copy the collection, and rv becomes that copy or a handler's
                ' replacement; the Finally runs before any rethrow propagates.
                Dim e = New IP2ConfigurationResultsEventArgs(rv)
                Me.OnRequestsSent(e)
                rv = e.Results
            End Try

            Return rv
        End Function

        ''' <summary>
        ''' Unwraps IP2ConfigurationRequestException to its inner error. Nothing never throws,
        ''' NeverThrow and AlwaysThrow match exactly, and other modes are checked flag by flag
        ''' against the REST status code. For example, with mode ThrowOnCommunicationErrors alone, a
        ''' RestRequestException with status 404 returns False, while status 0 returns True.
        ''' </summary>
        Private Function ShouldThrowOnError(errorMode As IP2ConfigurationRequestErrorHandlingMode, [error] As Exception) As Boolean
            Dim requestException = TryCast([error], IP2ConfigurationRequestException)
            If requestException IsNot Nothing Then
                [error] = [error].InnerException
            End If

            If [error] Is Nothing Then
                Return False
            ElseIf errorMode = IP2ConfigurationRequestErrorHandlingMode.NeverThrow Then
                Return False
            ElseIf errorMode = IP2ConfigurationRequestErrorHandlingMode.AlwaysThrow Then
                Return True
            End If

            Dim restException = TryCast([error], RestRequestException)
            Dim statusCode = restException?.Response?.StatusCode
            ' A status of 0, which RestSharp reports when no HTTP response arrived, counts as a
            ' communication error; any other status counts as a request error.
            If CBool(statusCode = 0) Then
                Return (errorMode And IP2ConfigurationRequestErrorHandlingMode.ThrowOnCommunicationErrors) = IP2ConfigurationRequestErrorHandlingMode.ThrowOnCommunicationErrors
            Else
                Return (errorMode And IP2ConfigurationRequestErrorHandlingMode.ThrowOnRequestErrors) = IP2ConfigurationRequestErrorHandlingMode.ThrowOnRequestErrors
            End If
        End Function

        ''' <summary>
        ''' The On helpers raise their events synchronously, so handlers run on the sending thread,
        ''' which is a thread-pool thread for the Async overloads.
        ''' </summary>
        Private Sub OnSendingRequest(e As IP2ConfigurationRequestEventArgs)
            RaiseEvent SendingRequest(Me, e)
        End Sub

        Private Sub OnRequestSent(e As IP2ConfigurationResultEventArgs)
            RaiseEvent RequestSent(Me, e)
        End Sub

        Private Sub OnRequestError(e As IP2ConfigurationRequestErrorEventArgs)
            RaiseEvent RequestError(Me, e)
        End Sub

        Private Sub OnSendingRequests(e As IP2ConfigurationRequestsEventArgs)
            RaiseEvent SendingRequests(Me, e)
        End Sub

        Private Sub OnRequestsSent(e As IP2ConfigurationResultsEventArgs)
            RaiseEvent RequestsSent(Me, e)
        End Sub

    End Class

End Namespace
