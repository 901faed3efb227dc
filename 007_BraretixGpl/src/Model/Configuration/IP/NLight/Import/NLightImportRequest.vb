' Runs an import of a fixed list of objects in batches while raising lifecycle and progress events
' to listeners. The constructor copies the objects into a list owned by the request and creates
' the result bound to it. Execute raises Executing, reports Initial progress, then repeatedly
' takes a batch from Result.RemainingObjectsToImport and hands it to the subclass's ImportObjects.
' Whatever happens, Final progress and Executed follow. The loop only stops once
' RemainingObjectsToImport is empty, so each ImportObjects call has to make the objects it handled
' leave that collection.
Imports System.ComponentModel
Imports System.Threading
Imports Braretix.Gpl.Model.Configuration.IP.NLight.Import
Imports Braretix.Network.Data.Rest.Services
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Rest
Imports Braretix.Network.Win

Namespace Model.Configuration.IP.NLight.Import

    Public MustInherit Class NLightImportRequest(Of T)
        Implements INLightImportRequest

        ''' <summary>
        ''' Batch size used unless a subclass overrides MaximumObjectPerBatch; with 25 objects the
        ''' batches are 10, 10 and 5.
        ''' </summary>
        Public Const DefaultMaximumObjectPerBatch As Integer = 10

        ''' <summary>
        ''' Exposed through SynchronizationObject only; the events of this class are raised directly
        ''' on whichever thread runs Execute.
        ''' </summary>
        Private ReadOnly m_SynchronizationObject As ISynchronizeInvoke

        Private ReadOnly m_Project As Project
        ''' <summary>
        ''' Filled once in the constructor by copying the caller's sequence, so later changes to
        ''' that sequence do not alter the request.
        ''' </summary>
        Private ReadOnly m_ObjectsToImport As New List(Of T)
        Private ReadOnly m_Result As NLightImportResult(Of T)

        Public ReadOnly Property SynchronizationObject As ISynchronizeInvoke
            Get
                Return m_SynchronizationObject
            End Get
        End Property

        Public ReadOnly Property Project As Project Implements INLightImportRequest.Project
            Get
                Return m_Project
            End Get
        End Property

        Public ReadOnly Property ObjectsToImport As List(Of T)
            Get
                Return m_ObjectsToImport
            End Get
        End Property

        ''' <summary>
        ''' Hands out the same list instance as ObjectsToImport, typed for callers that only know
        ''' the non-generic interface.
        ''' </summary>
        Private ReadOnly Property INLightImportRequest_ObjectsToImport As IEnumerable(Of Object) Implements INLightImportRequest.ObjectsToImport
            Get
                Return m_ObjectsToImport
            End Get
        End Property

        Public ReadOnly Property Result As NLightImportResult(Of T)
            Get
                Return m_Result
            End Get
        End Property

        Private ReadOnly Property INLightImportRequest_Result As INLightImportResult Implements INLightImportRequest.Result
            Get
                Return m_Result
            End Get
        End Property

        Protected Overridable ReadOnly Property MaximumObjectPerBatch As Integer
            Get
                Return DefaultMaximumObjectPerBatch
            End Get
        End Property

        Public Event Executing As INLightImportRequest.ExecutingEventHandler Implements INLightImportRequest.Executing
        Public Event ProgressChanged As INLightImportRequest.ProgressChangedEventHandler Implements INLightImportRequest.ProgressChanged
        Public Event [Error] As INLightImportRequest.ErrorEventHandler Implements INLightImportRequest.Error
        Public Event Executed As INLightImportRequest.ExecutedEventHandler Implements INLightImportRequest.Executed

        ''' <summary>
        ''' The result is created last and receives Me, so it is built only after the object list
        ''' has been filled.
        ''' </summary>
        Public Sub New(project As Project, objectsToImport As IEnumerable(Of T), synchronizationObject As ISynchronizeInvoke)
            m_Project = project
            m_SynchronizationObject = synchronizationObject
            m_ObjectsToImport.AddRange(objectsToImport)
            m_Result = New NLightImportResult(Of T)(Me)
        End Sub

        ''' <summary>
        ''' Cancellation is rethrown without calling OnError, so Result.Exception stays unset on
        ''' cancel. Any other failure, including one thrown by an Executing handler, is stored and
        ''' reported before being rethrown. The Finally block raises Final progress and Executed
        ''' even after failure or cancellation.
        ''' </summary>
        Public Sub Execute(cancellationToken As CancellationToken) Implements INLightImportRequest.Execute
            Try
                OnExecuting()
                ReportProgress(NLightImportProgressState.Initial)
                PerformImport(cancellationToken)
            Catch ex As OperationCanceledException
                Throw
            Catch ex As Exception
                OnError(ex)
                Throw
            Finally
                ReportProgress(NLightImportProgressState.Final)
                OnExecuted()
            End Try
        End Sub

        Protected Overridable Sub OnExecuting()
            RaiseEvent Executing(Me, New NLightImportRequestEventArgs(Me))
        End Sub

        Protected Overridable Sub OnExecuted()
            RaiseEvent Executed(Me, New NLightImportRequestEventArgs(Me))
        End Sub

        ''' <summary>
        ''' The exception is stored on Result before the event is raised, so Error handlers can
        ''' already read it.
        ''' </summary>
        Protected Overridable Sub OnError(ex As Exception)
            Result.Exception = ex
            RaiseEvent [Error](Me, New NLightImportRequestEventArgs(Me))
        End Sub

        Protected Sub ReportProgress(state As NLightImportProgressState)
            OnProgressChanged(state)
        End Sub

        Protected Overridable Sub OnProgressChanged(state As NLightImportProgressState)
            RaiseEvent ProgressChanged(Me, New NLightImportRequestProgressChangedEventArgs(Me, state))
        End Sub

        ''' <summary>
        ''' Timing is taken only when debug logging is enabled. The Finally block writes the log
        ''' entry even when a batch throws, counting imported plus not-imported objects at that
        ''' moment.
        ''' </summary>
        Private Sub PerformImport(cancellationToken As CancellationToken)
            Dim stopwatch As New Stopwatch
            Try
                If LoggingProvider.Default.IsDebugEnabled Then
                    stopwatch.Start()
                End If
                PerformImportBatches(MaximumObjectPerBatch, cancellationToken)
            Finally
                If LoggingProvider.Default.IsDebugEnabled Then
                    stopwatch.Stop()
                    LoggingProvider.Default.Debug("Import of {0} nLight objects took {1}ms", Result.ImportedObjects.Count + Result.NotImportedObjects.Count, stopwatch.ElapsedMilliseconds)
                End If

            End Try
        End Sub

        ''' <summary>
        ''' The token is checked here only once, before the first batch; between batches only
        ''' ImportObjects receives it. The first batch uses the parameter, later ones
        ''' MaximumObjectPerBatch, which is the same value when called from PerformImport.
        ''' </summary>
        Private Sub PerformImportBatches(numberOfObjectsPerBatch As Integer, cancellationToken As CancellationToken)
            cancellationToken.ThrowIfCancellationRequested()

            Dim objectsToImport As List(Of T) = GetNextBatchObjects(numberOfObjectsPerBatch)
            While objectsToImport.Count <> 0
                ImportObjects(objectsToImport, cancellationToken)
                objectsToImport = GetNextBatchObjects(MaximumObjectPerBatch)
            End While
        End Sub

        ''' <summary>
        ''' Returns a new list rather than a view, so ImportObjects can change the result's
        ''' collections while working on the batch. Nothing is removed here: with 15 remaining and a
        ''' maximum of 10, the first 10 are returned, and a repeat call returns the same 10 unless
        ''' they left the collection.
        ''' </summary>
        Private Function GetNextBatchObjects(objectMaxCount As Integer) As List(Of T)
            Dim objectsToImport As New List(Of T)
            If Result.RemainingObjectsToImport.Count = 0 Then
                Return objectsToImport
            End If

            If Result.RemainingObjectsToImport.Count > objectMaxCount Then
                objectsToImport.AddRange(Result.RemainingObjectsToImport.Take(objectMaxCount))
            Else
                objectsToImport.AddRange(Result.RemainingObjectsToImport)
            End If
            Return objectsToImport
        End Function

        ''' <summary>
        ''' Sends a GET for the given uri through the REST service of the project's device and
        ''' returns the response content, logging the round-trip time when import debug logging is
        ''' on.
        ''' </summary>
        Protected Function RequestConfigurationXml(uri As String) As String
            Dim stopwatch As New Stopwatch
            If LoggingProvider.Import.IsDebugEnabled Then
                stopwatch.Start()
            End If

            Dim response = Project.DevicePlatform.Device.GetService(Of IRestCommunicationService)().SendGetRequest(Of List(Of String))(uri, 1UI)

            If LoggingProvider.Import.IsDebugEnabled Then
                stopwatch.Stop()
                LoggingProvider.Import.Debug("Request {0} Took {1}ms", uri, stopwatch.ElapsedMilliseconds)
            End If

            Return response.Content
        End Function

        ''' <summary>
        ''' Called once per batch with at most MaximumObjectPerBatch objects, never with an empty
        ''' list.
        ''' </summary>
        Protected MustOverride Sub ImportObjects(objectsToImport As List(Of T), cancellationToken As CancellationToken)


    End Class
End Namespace
