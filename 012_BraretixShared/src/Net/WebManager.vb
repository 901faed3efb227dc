' Runs a batch of downloads and uploads through one client object, one file at a time, and reports
' start, progress, completion, speed and errors as events. StartTransfer runs the batch on a
' background thread using the client's async calls, and an AutoResetEvent holds the loop until a
' completion handler, skip path or error path releases it. StartTransferSync runs the same loop
' with blocking calls. Progress callbacks add to a running byte total, which a timer samples to
' get bytes per second. Shared helpers read file sizes, parse FTP LIST output with regular
' expressions and create missing FTP folders before an upload.
Imports System.Net
Imports System.IO
Imports System.Timers

Namespace Net

    Public Class WebManager

        ''' <summary>
        ''' Interval of the speed timer. Each Elapsed divides the bytes moved since the previous
        ''' sample by the seconds elapsed, so the reported speed is an average over about this
        ''' window.
        ''' </summary>
        Private Const SpeedRefreshMilliseconds As Integer = 2500

#Region " Fields "

        ''' <summary>
        ''' One client is reused for every file in the batch. Credentials and cache policy are set
        ''' on it before each transfer, and its progress and completion events are handled below
        ''' through WithEvents.
        ''' </summary>
        Private WithEvents m_Client As DcWebClient

        ''' <summary>
        ''' Filled by the caller. Each start copies it into the pending queue, so changes made to it
        ''' during a running batch do not reach the queue.
        ''' </summary>
        Private m_Files As List(Of TransferFileInfo)

        ''' <summary>
        ''' Bytes per second, written only by the speed timer handler. It keeps its last value
        ''' between files, and every event argument built afterwards carries that value.
        ''' </summary>
        Private m_CurrentTransferSpeed As Integer
        ''' <summary>
        ''' Work queue rebuilt at each start. CancelTransfer empties it so that the loop ends after
        ''' the current file.
        ''' </summary>
        Private m_PendingFiles As Queue(Of TransferFileInfo)
        ''' <summary>
        ''' Files that finished in the current batch. ManageFileTransfer checks it to skip a later
        ''' entry with the same remote URI. It is cleared at each start and filled only on success.
        ''' </summary>
        Private m_CompletedFiles As List(Of TransferFileInfo)
        Private m_ContinueTranferOnError As Boolean

        ''' <summary>
        ''' Sum of FileSize over the valid pending files, computed once before BatchOperationStarted
        ''' is raised.
        ''' </summary>
        Private m_TotalBytesToTransfer As Long
        ''' <summary>
        ''' Running batch total for both directions: upload callbacks add bytes sent here too.
        ''' Skipped files add their full size.
        ''' </summary>
        Private m_TotalBytesReceived As Long
        ''' <summary>
        ''' Cumulative count the client last reported for the current file. Progress callbacks
        ''' report per-file totals, so only the difference from this value is added to the batch
        ''' total.
        ''' </summary>
        Private m_LastBytesFileReceived As Long

        ''' <summary>
        ''' A System.Timers.Timer, so Elapsed runs on a thread-pool thread, not on the caller's
        ''' thread.
        ''' </summary>
        Private WithEvents m_SpeedTimer As Timer
        ''' <summary>
        ''' Start time and batch byte total of the current speed sample window. EnableSpeedUpdate
        ''' resets them and the Elapsed handler moves them forward.
        ''' </summary>
        Private m_LastSpeedUpdate As DateTime
        Private m_LastSpeedUpdateByteCount As Long

        ''' <summary>
        ''' When set, events are queued with BeginInvoke onto this target's thread. The worker does
        ''' not wait for the handlers, so they may run after the transfer has moved on.
        ''' </summary>
        Private m_SynchronizationObject As System.ComponentModel.ISynchronizeInvoke
        ''' <summary>
        ''' Minimum milliseconds between progress events, shared by downloads and uploads. Zero
        ''' forwards every client progress callback.
        ''' </summary>
        Private m_ProgressUpdateInterval As Integer
        Private m_LastProgressUpdate As DateTime

        ''' <summary>
        ''' On by default, so download target folders are created even when the file's own
        ''' CreateFolder flag is off.
        ''' </summary>
        Private m_CreateFolderIfNotExist As Boolean = True

        ''' <summary>
        ''' Decides whether the client's async or blocking calls are used and whether the loop waits
        ''' on m_WaitHandle.
        ''' </summary>
        Private m_IsAsynchronous As Boolean
        ''' <summary>
        ''' Created for each asynchronous batch. The loop waits on it after handing off each file.
        ''' Each Set releases exactly one WaitOne, then the event resets itself.
        ''' </summary>
        Private m_WaitHandle As System.Threading.AutoResetEvent
        ''' <summary>
        ''' On by default, so a URI that already completed in this batch is reported as done again
        ''' instead of being transferred twice.
        ''' </summary>
        Private m_PreventDuplicateTransfers As Boolean = True

#End Region

#Region " Properties "

        ''' <summary>
        ''' Returns the live list, so callers add transfers to it directly before starting.
        ''' </summary>
        Public ReadOnly Property Files() As List(Of TransferFileInfo)
            Get
                Return Me.m_Files
            End Get
        End Property

        Public Property ContinueTransferOnError() As Boolean
            Get
                Return Me.m_ContinueTranferOnError
            End Get
            Set(ByVal value As Boolean)
                Me.m_ContinueTranferOnError = value
            End Set
        End Property

        Public Property SynchronizeObject() As Global.System.ComponentModel.ISynchronizeInvoke
            Get
                Return Me.m_SynchronizationObject
            End Get
            Set(ByVal value As Global.System.ComponentModel.ISynchronizeInvoke)
                Me.m_SynchronizationObject = value
            End Set
        End Property

        Public Property ProgressUpdateInterval() As Integer
            Get
                Return Me.m_ProgressUpdateInterval
            End Get
            Set(ByVal value As Integer)
                Me.m_ProgressUpdateInterval = value
            End Set
        End Property

        Public Property CreateFolderIfNotExist() As Boolean
            Get
                Return Me.m_CreateFolderIfNotExist
            End Get
            Set(ByVal value As Boolean)
                Me.m_CreateFolderIfNotExist = value
            End Set
        End Property

        Public ReadOnly Property CurrentTransferSpeed() As Integer
            Get
                Return Me.m_CurrentTransferSpeed
            End Get
        End Property

        ''' <summary>
        ''' Reads and writes the shared client's proxy, so a new value applies to every later
        ''' transfer.
        ''' </summary>
        Public Property Proxy() As IWebProxy
            Get
                Return Me.m_Client.Proxy
            End Get
            Set
                Me.m_Client.Proxy = Value
            End Set
        End Property

        Public Property PreventDuplicateTransfers() As Boolean
            Get
                Return Me.m_PreventDuplicateTransfers
            End Get
            Set(ByVal value As Boolean)
                Me.m_PreventDuplicateTransfers = value
            End Set
        End Property

#End Region

#Region " Events "

        Public Event BatchOperationStarted(ByVal sender As Object, ByVal e As FileTransferInfoEventArgs)
        Public Event BatchOperationProgress(ByVal sender As Object, ByVal e As FileTransferInfoEventArgs)
        Public Event BatchOperationCompleted(ByVal sender As Object, ByVal e As FileTransferInfoEventArgs)

        Public Event FileDownloadStarted(ByVal sender As Object, ByVal e As FileTransferInfoEventArgs)
        Public Event FileDownloadProgress(ByVal sender As Object, ByVal e As FileTransferInfoEventArgs)
        Public Event FileDownloadCompleted(ByVal sender As Object, ByVal e As FileTransferInfoEventArgs)

        Public Event FileUploadStarted(ByVal sender As Object, ByVal e As FileTransferInfoEventArgs)
        Public Event FileUploadProgress(ByVal sender As Object, ByVal e As FileTransferInfoEventArgs)
        Public Event FileUploadCompleted(ByVal sender As Object, ByVal e As FileTransferInfoEventArgs)

        Public Event TransferError(ByVal sender As Object, ByVal e As TransferErrorEventArgs)

#End Region

        ''' <summary>
        ''' The timer starts disabled. InternalStartTransfer enables it, and EnableSpeedUpdate
        ''' restarts it on the first progress callback of each file.
        ''' </summary>
        Public Sub New()

            Me.m_Client = New DcWebClient
            Me.m_Files = New List(Of TransferFileInfo)
            Me.m_CompletedFiles = New List(Of TransferFileInfo)

            Me.m_SpeedTimer = New Timer
            Me.m_SpeedTimer.Interval = WebManager.SpeedRefreshMilliseconds
            Me.m_SpeedTimer.Enabled = False

        End Sub

        ''' <summary>
        ''' Returns at once. The batch runs on a background thread that does not keep the process
        ''' alive, and events arrive on worker or client callback threads unless SynchronizeObject
        ''' is set.
        ''' </summary>
        Public Overridable Sub StartTransfer()

            Me.m_IsAsynchronous = True

            Dim timerThread As New System.Threading.Thread(AddressOf InternalStartTransfer)

            timerThread.IsBackground = True
            timerThread.Start()

        End Sub

        ''' <summary>
        ''' Blocks until the batch ends. With ContinueTransferOnError off, a failing file's
        ''' exception propagates out of this call after the queue has been emptied.
        ''' </summary>
        Public Overridable Sub StartTransferSync()

            Me.m_IsAsynchronous = False

            InternalStartTransfer()

        End Sub

        ''' <summary>
        ''' FTP folder URIs already checked or created in the current batch. CreateFtpFolder uses
        ''' them so it does not repeat LIST and MKD requests for every upload into the same folder.
        ''' </summary>
        Private m_ValidRemoteFtpFolders As New List(Of Uri)

        Private Sub InternalStartTransfer()

            ' With an empty list nothing happens, and no events are raised, not even
            ' BatchOperationStarted.
            If Me.m_Files.Count = 0 Then Exit Sub

            Me.m_PendingFiles = New Queue(Of TransferFileInfo)
            Me.m_CompletedFiles.Clear()
            Me.m_ValidRemoteFtpFolders.Clear()
            Me.m_TotalBytesReceived = 0
            Me.m_LastSpeedUpdateByteCount = 0

            For Each file As TransferFileInfo In Me.m_Files
                ' Sizes are read up front, with one network request per remote file (SIZE for
                ' FTP). A size that cannot be read becomes -1.
                file.SetFileSize(GetSourceFileSize(file))
                file.SkipFile = False
                ' A file that may not overwrite an existing destination is still queued but
                ' flagged. It is then reported as completed and its size counts toward progress
                ' without any transfer.
                If Not file.OverwriteExistingFile AndAlso Me.IsDestinationFileExists(file) Then
                    file.SkipFile = True
                End If
                Me.m_PendingFiles.Enqueue(file)
            Next

            ' Notify the event consumer 
            Me.ReadTotalBytesToTransfer()
            ' The total is summed from the queue, skipped files included. For example, three valid
            ' files of 100, 200 and 300 bytes give 600, and the batch events report against that
            ' figure.
            Me.SignalEvent(TransferEventType.BatchOperationStarted, New FileTransferInfoEventArgs(Nothing, Me.m_TotalBytesToTransfer, 0, 0))

            Me.m_SpeedTimer.Enabled = True

            If Me.m_IsAsynchronous Then
                Me.m_WaitHandle = New System.Threading.AutoResetEvent(False)
            End If

            ' The count is checked on every pass, so when CancelTransfer clears the queue the loop
            ' stops after the file in progress.
            Do While Me.m_PendingFiles.Count > 0
                Dim fileInfo As TransferFileInfo = Me.m_PendingFiles.Dequeue
                Me.ManageFileTransfer(fileInfo)
                If Me.m_IsAsynchronous Then
                    ' Async calls return immediately. Without this wait, the next file would be
                    ' started on the same client before the previous one had finished.
                    Me.m_WaitHandle.WaitOne()
                End If
            Loop

            Me.m_SpeedTimer.Enabled = False
            ' Carries the last sampled speed. With SynchronizeObject set, this event may still be
            ' queued behind earlier ones.
            Me.SignalEvent(TransferEventType.BatchOperationCompleted, New FileTransferInfoEventArgs(Nothing, Me.m_TotalBytesToTransfer, Me.m_TotalBytesReceived, Me.m_CurrentTransferSpeed))

        End Sub

        Private Sub ProcessSynchronousTransfer()

            Do While Me.m_PendingFiles.Count > 0
                Dim fileInfo As TransferFileInfo = Me.m_PendingFiles.Dequeue
                Me.ManageFileTransfer(fileInfo)
            Loop

        End Sub

        ''' <summary>
        ''' In async mode this aborts the client's current operation and releases the waiting loop.
        ''' In both modes it empties the queue so that no further file starts.
        ''' </summary>
        Public Overridable Sub CancelTransfer()

            If Me.m_IsAsynchronous Then
                Me.m_Client.CancelAsync()
                If Me.m_WaitHandle IsNot Nothing Then
                    Me.m_WaitHandle.Set()
                End If
            End If

            If Me.m_PendingFiles IsNot Nothing Then
                Me.m_PendingFiles.Clear()
            End If

        End Sub

        Protected Overridable Sub ManageFileTransfer(ByVal fileToTransfer As TransferFileInfo)

            ' Reset per file, so the first progress callback for this file adds its full count to
            ' the batch total.
            Me.m_LastBytesFileReceived = 0

            If Me.m_PreventDuplicateTransfers Then
                For Each alreadyTransferredfile As TransferFileInfo In Me.m_CompletedFiles
                    ' Files are compared by remote URI only, so two entries for the same URI with
                    ' different local paths count as duplicates.
                    If alreadyTransferredfile.RemoteFileUri.Equals(fileToTransfer.RemoteFileUri) Then
                        fileToTransfer.SkipFile = True
                        Exit For
                    End If
                Next
            End If

            If fileToTransfer.SkipFile Then

                ' A skipped file is reported as finished, with both the total and the transferred
                ' value set to its FileSize.
                Dim e As New FileTransferInfoEventArgs(fileToTransfer, fileToTransfer.FileSize, fileToTransfer.FileSize, Me.m_CurrentTransferSpeed)

                If TypeOf fileToTransfer Is DownloadFileInfo Then
                    Me.SignalEvent(TransferEventType.FileDownloadCompleted, e)
                ElseIf TypeOf fileToTransfer Is UploadFileInfo Then
                    Me.SignalEvent(TransferEventType.FileUploadCompleted, e)
                End If

                ' For example, if 100 bytes have moved so far and a 200-byte file is skipped, the
                ' batch total becomes 300.
                Me.m_TotalBytesReceived += fileToTransfer.FileSize

                e = New FileTransferInfoEventArgs(fileToTransfer, Me.m_TotalBytesToTransfer, Me.m_TotalBytesReceived, Me.m_CurrentTransferSpeed)
                Me.SignalEvent(TransferEventType.BatchOperationProgress, e)

                If Me.m_IsAsynchronous Then
                    ' No client callback will arrive for a skipped file, so the waiting loop has
                    ' to be released here.
                    Me.m_WaitHandle.Set()
                End If

            Else
                If TypeOf fileToTransfer Is DownloadFileInfo Then
                    Me.DownloadFile(fileToTransfer)
                ElseIf TypeOf fileToTransfer Is UploadFileInfo Then
                    Me.UploadFile(fileToTransfer)
                End If
            End If

        End Sub

#Region " Client events "

        Private Sub m_Client_DownloadProgressChanged(ByVal sender As Object, ByVal e As System.Net.DownloadProgressChangedEventArgs) Handles m_Client.DownloadProgressChanged
            ' Evaluate progress 
            Me.m_TotalBytesReceived += e.BytesReceived - Me.m_LastBytesFileReceived
            ' For example, callbacks reporting 4000 and then 9000 bytes add 4000 and then 5000 to
            ' the batch total.
            Me.m_LastBytesFileReceived = e.BytesReceived
            ' Start the speed timer if not already running 
            Me.EnableSpeedUpdate()
            ' UserState is the TransferFileInfo that DownloadFile passed as the token to
            ' DownloadFileAsync.
            Dim info As TransferFileInfo = CType(e.UserState, TransferFileInfo)
            ' Notify the event consumer 
            If Me.m_ProgressUpdateInterval = 0 OrElse DateTime.Now.Subtract(Me.m_LastProgressUpdate).TotalMilliseconds >= Me.m_ProgressUpdateInterval Then
                ' Reached only when the interval is zero or has passed since the last progress
                ' event of either direction. For example, with 500 and callbacks 100 ms apart,
                ' about every fifth callback produces events.
                Dim fileArgs As New FileTransferInfoEventArgs(info, info.FileSize, e.BytesReceived, Me.m_CurrentTransferSpeed)
                Me.SignalEvent(TransferEventType.FileDownloadProgress, fileArgs)

                Dim batchArgs As New FileTransferInfoEventArgs(info, Me.m_TotalBytesToTransfer, Me.m_TotalBytesReceived, Me.m_CurrentTransferSpeed)
                Me.SignalEvent(TransferEventType.BatchOperationProgress, batchArgs)

                ' The timestamp is taken after both events, so the interval is measured from the
                ' last emission.
                Me.m_LastProgressUpdate = DateTime.Now
            End If

        End Sub

        Private Sub m_Client_DownloadFileCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs) Handles m_Client.DownloadFileCompleted
            Try

                ' Stop the speed measurement timer 
                Me.DisableSpeedUpdate()

                ' On failure, cancellation comes before the error event, so with
                ' ContinueTransferOnError off the queue is already empty when TransferError
                ' handlers run.
                If e.Error IsNot Nothing Then
                    If Not Me.m_ContinueTranferOnError Then
                        Me.CancelTransfer()
                    End If
                    Dim errorArgs As New TransferErrorEventArgs(e.Error, CType(e.UserState, TransferFileInfo))
                    Me.SignalEvent(TransferEventType.TransferError, errorArgs)
                Else
                    Dim fileInfo As TransferFileInfo = CType(e.UserState, TransferFileInfo)
                    ' The transferred value is the file's last reported progress count, not its
                    ' FileSize.
                    Dim args As New FileTransferInfoEventArgs(CType(e.UserState, TransferFileInfo), fileInfo.FileSize, Me.m_LastBytesFileReceived, Me.m_CurrentTransferSpeed)
                    ' Recorded only on success, so a failed URI is not treated as a duplicate when
                    ' it appears later in the batch.
                    Me.m_CompletedFiles.Add(fileInfo)
                    Me.SignalEvent(TransferEventType.FileDownloadCompleted, args)
                End If
            Finally
                ' The Finally block releases the batch loop even if building the event arguments
                ' or raising the events throws.
                Me.m_WaitHandle.Set()
            End Try

        End Sub

        ''' <summary>
        ''' Mirrors the download handler, using BytesSent and the same per-file difference to
        ''' advance the shared batch total.
        ''' </summary>
        Private Sub m_Client_UploadProgressChanged(ByVal sender As Object, ByVal e As System.Net.UploadProgressChangedEventArgs) Handles m_Client.UploadProgressChanged
            ' Evaluate progress 
            Me.m_TotalBytesReceived += e.BytesSent - Me.m_LastBytesFileReceived
            Me.m_LastBytesFileReceived = e.BytesSent
            ' Start the speed timer if not already running 
            Me.EnableSpeedUpdate()
            Dim info As TransferFileInfo = CType(e.UserState, TransferFileInfo)

            ' Notify the event consumer 
            If Me.m_ProgressUpdateInterval = 0 OrElse DateTime.Now.Subtract(Me.m_LastProgressUpdate).TotalMilliseconds >= Me.m_ProgressUpdateInterval Then
                Dim fileArgs As New FileTransferInfoEventArgs(info, info.FileSize, e.BytesSent, Me.m_CurrentTransferSpeed)
                Me.SignalEvent(TransferEventType.FileUploadProgress, fileArgs)

                Dim batchArgs As New FileTransferInfoEventArgs(info, Me.m_TotalBytesToTransfer, Me.m_TotalBytesReceived, Me.m_CurrentTransferSpeed)
                Me.SignalEvent(TransferEventType.BatchOperationProgress, batchArgs)

                Me.m_LastProgressUpdate = DateTime.Now
            End If

        End Sub

        Private Sub m_Client_UploadFileCompleted(ByVal sender As Object, ByVal e As System.Net.UploadFileCompletedEventArgs) Handles m_Client.UploadFileCompleted
            Try
                ' Stop the speed measurement timer 
                Me.DisableSpeedUpdate()
                If e.Error IsNot Nothing Then
                    If Not Me.m_ContinueTranferOnError Then
                        Me.CancelTransfer()
                    End If
                    Dim errorArgs As New TransferErrorEventArgs(e.Error, CType(e.UserState, TransferFileInfo))
                    Me.SignalEvent(TransferEventType.TransferError, errorArgs)
                Else
                    Dim fileInfo As TransferFileInfo = CType(e.UserState, TransferFileInfo)
                    ' As with downloads, the transferred value is the last progress count reported
                    ' for this file.
                    Dim args As New FileTransferInfoEventArgs(CType(e.UserState, TransferFileInfo), fileInfo.FileSize, Me.m_LastBytesFileReceived, Me.m_CurrentTransferSpeed)

                    ' We need to track the completed file to properly skip them 
                    ' if the transfer is stopped and resumed. 
                    Me.m_CompletedFiles.Add(fileInfo)
                    Me.SignalEvent(TransferEventType.FileUploadCompleted, args)
                End If
            Finally
                Me.m_WaitHandle.Set()
            End Try

        End Sub

#End Region

        ''' <summary>
        ''' The started event is raised before any setup, so consumers see it even when folder
        ''' creation or the transfer itself fails.
        ''' </summary>
        Private Sub DownloadFile(ByVal info As TransferFileInfo)

            ' Signal that a new file download is about to begin 
            Me.SignalEvent(TransferEventType.FileDownloadStarted, New FileTransferInfoEventArgs(info, info.FileSize, 0, Me.m_CurrentTransferSpeed))

            Try

                ' Either the manager-wide flag or the per-file flag enables creation of the local
                ' parent folder.
                If Me.m_CreateFolderIfNotExist OrElse info.CreateFolder Then
                    If Not Directory.Exists(Path.GetDirectoryName(info.LocalFileName)) Then
                        Directory.CreateDirectory(Path.GetDirectoryName(info.LocalFileName))
                    End If
                End If

                Me.m_Client.Credentials = info.Credentials
                ' Revalidate makes any cached copy be checked against the server before it is
                ' used.
                Me.m_Client.CachePolicy = New System.Net.Cache.RequestCachePolicy(System.Net.Cache.RequestCacheLevel.Revalidate)

                If Me.m_IsAsynchronous Then
                    ' The file info goes in as the user token, so the progress and completion
                    ' handlers can recover it from UserState.
                    Me.m_Client.DownloadFileAsync(info.RemoteFileUri, info.LocalFileName, info)
                Else
                    Me.m_Client.DownloadFile(info.RemoteFileUri, info.LocalFileName)
                    ' In blocking mode, the completion bookkeeping of the async handler is done
                    ' inline here.
                    Me.m_CompletedFiles.Add(info)
                    Me.SignalEvent(TransferEventType.FileDownloadCompleted, New FileTransferInfoEventArgs(info, info.FileSize, info.FileSize, Me.m_CurrentTransferSpeed))
                End If

            Catch ex As Exception
                ' Notify the event 
                If Not Me.m_ContinueTranferOnError Then
                    ' In blocking mode with ContinueTransferOnError off, the exception is rethrown
                    ' after cancelling and no TransferError event is raised. In async mode the
                    ' error is reported and the loop released, because a call that threw produces
                    ' no completion callback.
                    Me.CancelTransfer()
                    If Not Me.m_IsAsynchronous Then
                        Throw
                    End If
                End If
                Me.SignalEvent(TransferEventType.TransferError, New TransferErrorEventArgs(ex, info))
                If Me.m_IsAsynchronous Then Me.m_WaitHandle.Set()

            End Try

        End Sub

        ''' <summary>
        ''' Unlike downloads, the manager-wide folder flag is not consulted here. Only the file's
        ''' own CreateFolder triggers remote folder creation.
        ''' </summary>
        Private Sub UploadFile(ByVal info As TransferFileInfo)

            ' Signal that a new file upload is about to begin 
            Me.SignalEvent(TransferEventType.FileUploadStarted, New FileTransferInfoEventArgs(info, info.FileSize, 0, Me.m_CurrentTransferSpeed))

            Try
                ' Set before CreateRemoteDirectory, because CreateFtpFolder reuses the client's
                ' credentials for its LIST and MKD requests.
                Me.m_Client.Credentials = info.Credentials

                If info.CreateFolder Then
                    Me.CreateRemoteDirectory(info.RemoteFileUri)
                End If

                If Me.m_IsAsynchronous Then
                    Me.m_Client.UploadFileAsync(info.RemoteFileUri, Nothing, info.LocalFileName, info)
                Else
                    Me.m_Client.UploadFile(info.RemoteFileUri, Nothing, info.LocalFileName)
                    Me.m_CompletedFiles.Add(info)
                    Me.SignalEvent(TransferEventType.FileUploadCompleted, New FileTransferInfoEventArgs(info, info.FileSize, info.FileSize, Me.m_CurrentTransferSpeed))
                End If

            Catch ex As Exception
                ' Notify the event 
                If Not Me.m_ContinueTranferOnError Then
                    Me.CancelTransfer()
                End If

                ' The same rule as for downloads: rethrow only in blocking mode with
                ' ContinueTransferOnError off. Otherwise raise TransferError and release the loop.
                If Me.m_IsAsynchronous = False AndAlso Not Me.m_ContinueTranferOnError Then Throw

                Me.SignalEvent(TransferEventType.TransferError, New TransferErrorEventArgs(ex, info))
                If Me.m_IsAsynchronous Then Me.m_WaitHandle.Set()

            End Try

        End Sub

        ''' <summary>
        ''' Only ftp and file schemes are handled, compared in lower case. Any other scheme gets no
        ''' folder creation.
        ''' </summary>
        Private Sub CreateRemoteDirectory(ByVal fromUri As Uri)
            Select Case fromUri.Scheme.ToLower
                Case Uri.UriSchemeFtp
                    Me.CreateFtpFolder(fromUri)
                Case Uri.UriSchemeFile
                    ' For file URIs, the parent directory of the local path is created if it is
                    ' missing.
                    If Not Directory.Exists(Path.GetDirectoryName(fromUri.LocalPath)) Then
                        Directory.CreateDirectory(Path.GetDirectoryName(fromUri.LocalPath))
                    End If
            End Select
        End Sub

        Private Sub CreateFtpFolder(ByVal fromUri As Uri)

            Dim path As String = fromUri.AbsolutePath

            path = path.Trim("/"c)
            ' Drops the file name. When there is no slash, LastIndexOf returns -1 and Max turns
            ' that into 0, so "f.txt" yields an empty path and no folders.
            path = path.Substring(0, Math.Max(0, path.LastIndexOf("/")))

            Dim folders As String() = path.Split({"/"c}, StringSplitOptions.RemoveEmptyEntries)
            Dim root As String = String.Empty
            Dim fullpath As String = String.Empty

            Dim elements As WebElementInfo() = Nothing
            Dim isAvailable As Boolean = False

            ' Runs one pass more than there are folders. In the last pass fullpath stops growing,
            ' so that pass checks the deepest folder itself.
            For i As Integer = 0 To folders.Length
                root = fullpath
                If i < folders.Length Then
                    fullpath &= "/" & folders(i)
                End If
                Dim fullUri As New Uri(fromUri.GetLeftPart(UriPartial.Authority) & root)
                Dim newFolderUri As New Uri(fromUri.GetLeftPart(UriPartial.Authority) & fullpath)

                ' If the folder has already been checked, skip it
                If m_ValidRemoteFtpFolders.Contains(newFolderUri) Then
                    ' A pass is skipped when its child URI was recorded by an earlier call. A
                    ' second upload into the same folder therefore sends no requests.
                    Continue For
                End If

                isAvailable = False
                ' In the first pass no parent listing exists yet, so the root is taken as present.
                If elements Is Nothing Then
                    isAvailable = True
                Else
                    ' Check that the folder is not already present, otherwise don't try to create it
                    For Each element As WebElementInfo In elements
                        ' Only directory entries count, and the URI must equal exactly the one
                        ' ListFtpFolder builds from the parent's URI plus the entry name.
                        If TypeOf element Is WebDirectoryInfo AndAlso element.Uri.Equals(fullUri) Then
                            isAvailable = True
                            Exit For
                        End If
                    Next
                End If

                ' A folder missing from the listing is created with MKD. A failure throws into
                ' UploadFile's catch. An existing folder is listed for the next pass, except in
                ' the last pass.
                If Not isAvailable Then
                    Dim folderRequest As FtpWebRequest = CType(System.Net.WebRequest.Create(fullUri), FtpWebRequest)
                    folderRequest.Method = "MKD"
                    folderRequest.Credentials = Me.m_Client.Credentials
                    Dim folderResponse As FtpWebResponse = CType(folderRequest.GetResponse(), FtpWebResponse)
                    folderResponse.Close()
                ElseIf i < folders.Length Then
                    ' If the folder is already present, list it
                    elements = WebManager.ListFtpFolder(fullUri, CType(Me.m_Client.Credentials, NetworkCredential))
                End If

                ' Add the folder to the list of the ones which have been checked
                m_ValidRemoteFtpFolders.Add(fullUri)

            Next
        End Sub

#Region " Shared utilities "

        ''' <summary>
        ''' Sends LIST and reads the whole reply as UTF-8. The formats are tried in order, and the
        ''' first one with any match parses every entry while the rest are ignored. Each entry's URI
        ''' is the folder's AbsoluteUri without trailing slashes, plus "/" and the trimmed name. The
        ''' result is an empty array when no format matches.
        ''' </summary>
        Public Shared Function ListFtpFolder(ByVal folderUri As Uri, ByVal credentials As System.Net.NetworkCredential) As WebElementInfo()

            'Return a collection of elements.

            Dim request As System.Net.FtpWebRequest = CType(System.Net.WebRequest.Create(folderUri), System.Net.FtpWebRequest)
            ' The connection is not kept open after this listing request.
            request.KeepAlive = False
            request.Method = "LIST"
            request.Credentials = credentials
            Dim response As System.Net.FtpWebResponse = CType(request.GetResponse(), System.Net.FtpWebResponse)
            Dim infoCollection As String = String.Empty
            Using responseStream As Stream = response.GetResponseStream
                Using responseReader As StreamReader = New StreamReader(responseStream, System.Text.Encoding.UTF8)
                    infoCollection = responseReader.ReadToEnd
                End Using
            End Using

            Dim elements As New List(Of WebElementInfo)

            ' Loop through the available formats and when a consistent pattern is found extract
            ' all the items.

            Dim matches As System.Text.RegularExpressions.MatchCollection
            Dim dirDate, fileDate As Date
            Dim size As Long
            For Each format As String In WebManager.FtpListParseFormats
                matches = System.Text.RegularExpressions.Regex.Matches(infoCollection, format)
                If matches.Count > 0 Then
                    For Each match As System.Text.RegularExpressions.Match In matches
                        ' The Dir group matches a leading "d" in Unix-style lines or a <DIR>
                        ' marker in DOS-style lines, and that match decides between a folder entry
                        ' and a file entry.
                        If match.Groups("Dir").Success Then
                            ' Directory
                            dirDate = WebManager.GetElementDateFromFtpDateMatch(match)
                            elements.Add(New WebDirectoryInfo(New Uri(folderUri.AbsoluteUri.TrimEnd("/"c) & "/" & match.Groups("Name").Value.Trim), dirDate))
                        Else
                            ' File
                            fileDate = WebManager.GetElementDateFromFtpDateMatch(match)
                            ' TryParse leaves the size at 0 when the Size group is empty or does
                            ' not parse.
                            Long.TryParse(match.Groups("Size").Value, size)
                            elements.Add(New WebFileInfo(New Uri(folderUri.AbsoluteUri.TrimEnd("/"c) & "/" & match.Groups("Name").Value.Trim), fileDate, size))
                        End If
                    Next
                    Exit For
                End If
            Next

            Return elements.ToArray
        End Function

        Public Shared Function GetFtpElementInfo(ByVal remoteFileUri As Uri, ByVal credentials As System.Net.NetworkCredential) As WebElementInfo
            Dim path As String = remoteFileUri.AbsoluteUri
            Dim sep As Integer = path.LastIndexOf("/")
            path = path.Substring(0, sep)
            Dim items As WebElementInfo() = WebManager.ListFtpFolder(New Uri(path), credentials)
            For Each item As WebElementInfo In items
                If item.Uri.Equals(remoteFileUri) Then Return item
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Chooses one of three ways to build the date from the groups that matched. Any parse or
        ''' range failure returns Date.MinValue.
        ''' </summary>
        Private Shared Function GetElementDateFromFtpDateMatch(ByVal match As System.Text.RegularExpressions.Match) As DateTime
            Dim dt As DateTime

            Try
                If match.Groups("Timestamp").Success AndAlso Not match.Groups("Day").Success Then
                    ' Patterns that capture Timestamp as a whole, without a Day group, are parsed
                    ' with invariant month names as either "MMM d yyyy" or "MMM d H:mm".
                    dt = DateTime.ParseExact(match.Groups("Timestamp").Value, New String() {"MMM d yyyy", "MMM d H:mm"}, System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.AllowWhiteSpaces)
                ElseIf match.Groups("Timestamp").Success Then
                    Dim hour As Integer, minute As Integer
                    ' When the line shows a time instead of a year, the current year is used. When
                    ' it shows a year, the time stays at 00:00.
                    Dim year As Integer = Date.Now.Year
                    Dim day As Integer = CInt(match.Groups("Day").Value)

                    If match.Groups("Year").Success Then
                        year = CInt(match.Groups("Year").Value)
                    Else
                        hour = CInt(match.Groups("Hour").Value)
                        minute = CInt(match.Groups("Minute").Value)
                    End If

                    ' Looks up the month in the invariant abbreviated names, so "Mar" gives index
                    ' 2 and month 3. An unknown name gives month 0, the constructor throws, and
                    ' Date.MinValue is returned.
                    Dim month As Integer = System.Array.IndexOf(System.Globalization.CultureInfo.InvariantCulture.DateTimeFormat.AbbreviatedMonthNames, match.Groups("Month").Value) + 1

                    dt = New DateTime(year, month, day, hour, minute, 0)
                Else
                    ' DOS-style lines have a two-digit year, used here as is and corrected below.
                    ' For example, "03-15-23 02:30PM" first becomes year 23, March 15, 02:30.
                    dt = New DateTime(Integer.Parse(match.Groups("Year").Value), _
                                        Integer.Parse(match.Groups("Month").Value), _
                                        Integer.Parse(match.Groups("Day").Value), _
                                        Integer.Parse(match.Groups("Hour").Value), _
                                        Integer.Parse(match.Groups("Minute").Value), _
                                        0)

                    ' PM adds 12 hours below noon, so 02:30PM becomes 14:30. An AM hour of 12
                    ' drops to 0, so 12:05AM becomes 00:05.
                    If match.Groups("AMPM").Value.ToLower = "pm" Then
                        If dt.Hour < 12 Then dt = dt.AddHours(12)
                    ElseIf dt.Hour = 12 Then
                        dt = dt.AddHours(-12)
                    End If

                    ' Two-digit years below 90 map to the 2000s and the rest to the 1900s, so 23
                    ' becomes 2023 and 95 becomes 1995.
                    If dt.Year < 90 Then
                        dt = dt.AddYears(2000)
                    Else
                        dt = dt.AddYears(1900)
                    End If

                End If

            Catch ex As Exception
                dt = Date.MinValue
            End Try

            Return dt
        End Function

        ''' <summary>
        ''' Matches RaiseEventByType so that BeginInvoke can pass the event type and arguments as an
        ''' object array.
        ''' </summary>
        Private Delegate Sub RaiseEventCallback(ByVal eventType As TransferEventType, ByVal e As EventArgs)

        ''' <summary>
        ''' When no target is set, handlers run inline and any exception they throw is swallowed
        ''' here, so a failing handler does not stop the transfer.
        ''' </summary>
        Private Sub SignalEvent(ByVal eventType As TransferEventType, ByVal e As EventArgs)

            Try

                If Me.m_SynchronizationObject Is Nothing Then
                    Me.RaiseEventByType(eventType, e)
                Else
                    Me.m_SynchronizationObject.BeginInvoke(New RaiseEventCallback(AddressOf Me.RaiseEventByType), New System.Object() {eventType, e})
                End If

            Catch ex As Exception
            End Try

        End Sub

        ''' <summary>
        ''' Maps the event type to its On method. TransferError must carry TransferErrorEventArgs
        ''' and every other type FileTransferInfoEventArgs, otherwise the cast throws.
        ''' </summary>
        Private Sub RaiseEventByType(ByVal eventType As TransferEventType, ByVal e As EventArgs)

            Select Case eventType
                Case TransferEventType.BatchOperationCompleted
                    Me.OnBatchOperationCompleted(CType(e, FileTransferInfoEventArgs))

                Case TransferEventType.BatchOperationProgress
                    Me.OnBatchOperationProgress(CType(e, FileTransferInfoEventArgs))

                Case TransferEventType.BatchOperationStarted
                    Me.OnBatchOperationStarted(CType(e, FileTransferInfoEventArgs))

                Case TransferEventType.FileDownloadCompleted
                    Me.OnFileDownloadCompleted(CType(e, FileTransferInfoEventArgs))

                Case TransferEventType.FileDownloadProgress
                    Me.OnFileDownloadProgress(CType(e, FileTransferInfoEventArgs))

                Case TransferEventType.FileDownloadStarted
                    Me.OnFileDownloadStarted(CType(e, FileTransferInfoEventArgs))

                Case TransferEventType.FileUploadCompleted
                    Me.OnFileUploadCompleted(CType(e, FileTransferInfoEventArgs))

                Case TransferEventType.FileUploadProgress
                    Me.OnFileUploadProgress(CType(e, FileTransferInfoEventArgs))

                Case TransferEventType.FileUploadStarted
                    Me.OnFileUploadStarted(CType(e, FileTransferInfoEventArgs))

                Case TransferEventType.TransferError
                    Me.OnTransferError(CType(e, TransferErrorEventArgs))

            End Select

        End Sub

        ''' <summary>
        ''' Each On method is overridable, so a subclass can act at that stage. Calling the base
        ''' method raises the public event.
        ''' </summary>
        Protected Overridable Sub OnBatchOperationStarted(ByVal e As FileTransferInfoEventArgs)
            RaiseEvent BatchOperationStarted(Me, e)
        End Sub

        Protected Overridable Sub OnBatchOperationProgress(ByVal e As FileTransferInfoEventArgs)
            RaiseEvent BatchOperationProgress(Me, e)
        End Sub

        Protected Overridable Sub OnBatchOperationCompleted(ByVal e As FileTransferInfoEventArgs)
            RaiseEvent BatchOperationCompleted(Me, e)
        End Sub

        Protected Overridable Sub OnFileDownloadStarted(ByVal e As FileTransferInfoEventArgs)
            RaiseEvent FileDownloadStarted(Me, e)
        End Sub

        Protected Overridable Sub OnFileDownloadProgress(ByVal e As FileTransferInfoEventArgs)
            RaiseEvent FileDownloadProgress(Me, e)
        End Sub

        Protected Overridable Sub OnFileDownloadCompleted(ByVal e As FileTransferInfoEventArgs)
            RaiseEvent FileDownloadCompleted(Me, e)
        End Sub

        Protected Overridable Sub OnFileUploadStarted(ByVal e As FileTransferInfoEventArgs)
            RaiseEvent FileUploadStarted(Me, e)
        End Sub

        Protected Overridable Sub OnFileUploadProgress(ByVal e As FileTransferInfoEventArgs)
            RaiseEvent FileUploadProgress(Me, e)
        End Sub

        Protected Overridable Sub OnFileUploadCompleted(ByVal e As FileTransferInfoEventArgs)
            RaiseEvent FileUploadCompleted(Me, e)
        End Sub

        Protected Overridable Sub OnTransferError(ByVal e As TransferErrorEventArgs)
            RaiseEvent TransferError(Me, e)
        End Sub

        ''' <summary>
        ''' For a download this checks whether the local file exists. For an upload it checks
        ''' whether a remote size can be read, so a target whose size request fails counts as
        ''' absent.
        ''' </summary>
        Protected Function IsDestinationFileExists(ByVal file As TransferFileInfo) As Boolean
            If TypeOf file Is DownloadFileInfo Then
                ' Download file
                Return System.IO.File.Exists(file.LocalFileName)
            ElseIf TypeOf file Is UploadFileInfo Then
                ' Upload file
                Return Not WebManager.GetRemoteFileSize(file) = -1
            End If
        End Function

        ''' <summary>
        ''' Order matters, because ListFtpFolder stops at the first pattern that matches anything.
        ''' The first pattern captures Month, Day and either Year or Hour and Minute separately. The
        ''' middle ones capture Timestamp only. The last one reads DOS-style lines with an AM or PM
        ''' suffix.
        ''' </summary>
        Private Shared FtpListParseFormats As String() = New String() { _
            "((?<Dir>d)|\-)(?<Permission>([\-r][\-w][\-xs]){3})\s+\d+\s+\w+\s+\w+\s+(?<Size>\d+)\s+(?<Timestamp>(?<Month>\w+)\s+(?<Day>\d+)\s+(?:(?<Year>\d{4})|(?<Time>(?<Hour>\d{1,2}):(?<Minute>\d{2}))))\s+(?<Name>.+)", _
            "((?<Dir>d)|\-)(?<Permission>([\-r][\-w][\-xs]){3})\s+\d+\s+\d+\s+(?<Size>\d+)\s+(?<Timestamp>\w+\s+\d+\s+\d{4})\s+(?<Name>.+)", _
            "((?<Dir>d)|\-)(?<Permission>([\-r][\-w][\-xs]){3})\s+\d+\s+\d+\s+(?<Size>\d+)\s+(?<Timestamp>\w+\s+\d+\s+\d{1,2}:\d{2})\s+(?<Name>.+)", _
            "((?<Dir>d)|\-)(?<Permission>([\-r][\-w][\-xs]){3})\s+\d+\s+\w+\s+\w+\s+(?<Size>\d+)\s+(?<Timestamp>\w+\s+\d+\s+\d{1,2}:\d{2})\s+(?<Name>.+)", _
            "((?<Dir>d)|\-)(?<Permission>([\-r][\-w][\-xs]){3})(\s+)(?<Size>(\d+))(\s+)(?<ctbit>(\w+\s\w+))(\s+)(?<Size2>(\d+))\s+(?<Timestamp>\w+\s+\d+\s+\d{2}:\d{2})\s+(?<Name>.+)", _
            "(?<Month>\d{2})\-(?<Day>\d{2})\-(?<Year>\d{2})\s+(?<Hour>\d{2}):(?<Minute>\d{2})(?<AMPM>[Aa|Pp][mM])\s+(?<Dir>\<\w+\>){0,1}(?<Size>\d+){0,1}\s+(?<Name>.+)"}

#End Region

        ''' <summary>
        ''' Returns the size of the side being read: remote for downloads, local for uploads.
        ''' Failures give -1.
        ''' </summary>
        Public Shared Function GetSourceFileSize(ByVal file As TransferFileInfo) As Long
            If TypeOf file Is DownloadFileInfo Then
                ' Download file
                Return WebManager.GetRemoteFileSize(file)
            ElseIf TypeOf file Is UploadFileInfo Then
                ' Upload file
                Return WebManager.GetLocalFileSize(file)
            End If
        End Function

        ''' <summary>
        ''' Any exception, such as one for a missing file, yields -1.
        ''' </summary>
        Public Shared Function GetLocalFileSize(ByVal file As TransferFileInfo) As Long
            ' Return the local file size 
            Try
                Dim f As System.IO.FileInfo = My.Computer.FileSystem.GetFileInfo(file.LocalFileName)
                ' Return the file size 
                Return f.Length
            Catch ex As Exception
                ' Return negative 1 
                Return -1
            End Try
        End Function

        ''' <summary>
        ''' Uses the function name as its result variable, which is set to -1 in each failure path.
        ''' For FTP it sends SIZE and reads the reply's ContentLength. For other schemes it uses the
        ''' scheme's default request.
        ''' </summary>
        Public Shared Function GetRemoteFileSize(ByVal file As TransferFileInfo) As Long
            ' Return the remote file size 
            Dim request As System.Net.WebRequest = Nothing

            Try
                request = System.Net.WebRequest.Create(file.RemoteFileUri)
                request.Credentials = file.Credentials
            Catch ex As Exception
                GetRemoteFileSize = -1
            End Try

            ' Reached with no request when creation failed, for example for an unsupported scheme,
            ' and returns the -1 set above.
            If request Is Nothing Then Return GetRemoteFileSize
            If TypeOf request Is System.Net.FtpWebRequest Then
                ' Ftp specific configuration 
                CType(request, System.Net.FtpWebRequest).Method = "SIZE"
                CType(request, System.Net.FtpWebRequest).KeepAlive = False
            End If

            Dim response As System.Net.WebResponse = Nothing

            Try
                response = request.GetResponse()
            Catch ex As Exception
                GetRemoteFileSize = -1
            End Try

            ' A failed request leaves response as Nothing, and the -1 set above is returned.
            If response Is Nothing Then Return GetRemoteFileSize

            Try
                ' Return the file size 
                Return response.ContentLength
            Catch ex As Exception
                ' Return negative 1 
                Return -1
            Finally
                ' The response is closed whether or not reading the length succeeded.
                response.Close()
            End Try
        End Function

#Region " Common routines "

        ''' <summary>
        ''' Only files whose IsValid is true add their FileSize. For example, files of 100 and 300
        ''' bytes plus one invalid file give 400.
        ''' </summary>
        Private Sub ReadTotalBytesToTransfer()

            Me.m_TotalBytesToTransfer = 0
            Dim file As TransferFileInfo

            For Each file In Me.m_PendingFiles
                If file.IsValid Then
                    Me.m_TotalBytesToTransfer += file.FileSize
                End If
            Next

        End Sub

        Private Sub m_SpeedTimer_Elapsed(ByVal sender As Object, ByVal e As ElapsedEventArgs) Handles m_SpeedTimer.Elapsed

            Dim bytesRecv As Long, msecs As TimeSpan

            ' For example, 250,000 bytes moved over 2.5 seconds give a speed of 100,000 bytes per
            ' second.
            bytesRecv = Me.m_TotalBytesReceived - Me.m_LastSpeedUpdateByteCount
            msecs = DateTime.Now.Subtract(Me.m_LastSpeedUpdate)

            ' Guards the division when no time has passed since the window started.
            If msecs.TotalSeconds = 0 Then
                Me.m_CurrentTransferSpeed = 0
            Else
                Me.m_CurrentTransferSpeed = CInt(bytesRecv / msecs.TotalSeconds)
            End If

            ' Starts the next window from now and from the current total, so each sample measures
            ' only its own interval.
            Me.m_LastSpeedUpdate = DateTime.Now
            Me.m_LastSpeedUpdateByteCount = Me.m_TotalBytesReceived
        End Sub

        ''' <summary>
        ''' Called when each file completes, so no speed samples are taken between files.
        ''' </summary>
        Private Sub DisableSpeedUpdate()
            Me.m_SpeedTimer.Enabled = False
        End Sub

        ''' <summary>
        ''' Starts a fresh window only when the timer is stopped, so the idle time between files
        ''' does not lower the first sample of the next file.
        ''' </summary>
        Private Sub EnableSpeedUpdate()
            If Not Me.m_SpeedTimer.Enabled Then
                Me.m_LastSpeedUpdate = DateTime.Now
                Me.m_LastSpeedUpdateByteCount = Me.m_TotalBytesReceived
                Me.m_SpeedTimer.Start()
            End If
        End Sub

#End Region

    End Class

End Namespace
