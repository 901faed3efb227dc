' Tracks whether the clipboard holds something this application can paste: data stored under the
' full name of a monitored object type, or a file drop list whose first file exists and ends with
' a monitored extension. One shared instance is created when the class is first used, and its
' constructor starts a background STA thread that waits for a signal and then runs the check on
' the main form's thread. Reading IsSomethingCopied only signals that thread and returns the last
' known state at once, while GetDataAvailabilityStatus with refresh checks on the caller's thread.
' ClipboardDataAvailabilityChanged is raised on the main form's thread each time the state flips.
Imports Braretix.Gpl.UI.Startup
Imports System.ComponentModel
Imports System.IO
Imports System.Threading

Namespace Utils

    ''' <summary>
    ''' A class used to save a copied object.  This allow a copy from an application to another fragment application.
    ''' </summary>
    Public Class ClipboardMonitor


#Region " Static Properties "

        Public Shared ReadOnly Property Instance() As ClipboardMonitor
            Get
                Return m_Instance
            End Get
        End Property

        Public Shared ReadOnly Property IsSomethingCopied() As Boolean
            Get
                ' This only requests a check, so the value returned can still be the one from
                ' before the requested check runs.
                Instance.CheckClipboardInBackground()

                Return Instance.m_IsSomethingCopied
            End Get
        End Property

#End Region

#Region " Static Fields "

        ''' <summary>
        ''' The constructor starts the thread, so the first use of any shared member also starts
        ''' monitoring.
        ''' </summary>
        Private Shared m_Instance As New ClipboardMonitor

#End Region


#Region " Static Events "

        Public Shared Event ClipboardDataAvailabilityChanged As EventHandler

#End Region


#Region " Fields "

        Private _Log As NLog.Logger = NLog.LogManager.GetLogger("Clipboard")

        Private m_Thread As Thread
        Private ReadOnly m_ThreadDelegate As ThreadStart = AddressOf OnCheckClipboardInBackground
        ''' <summary>
        ''' Auto-reset: each Set releases a single wait, and several requests made before the thread
        ''' wakes collapse into one check.
        ''' </summary>
        Private m_BackgroundLock As New Threading.AutoResetEvent(False)
        ''' <summary>
        ''' The thread loop reads this flag after each wait, which lasts at most a second, so
        ''' setting it ends the loop within about that time.
        ''' </summary>
        Private m_IsTerminating As Boolean

        Private m_MonitoredObjectTypes As New List(Of Type)     ' Monitored object types, copied in memory
        Private m_MonitoredFileTypes As New List(Of String)     ' Monitored file extensions, copied in windows clipboard

        Private m_IsSomethingCopied As Boolean = False

#End Region

#Region " Constructor "

        Private Sub New()
            StartThread()
        End Sub

#End Region

#Region " Public Methods "

        ''' <summary>
        ''' With refresh True the check runs on the calling thread, which must be one the Clipboard
        ''' class can use (an STA thread).
        ''' </summary>
        Public Shared Function GetDataAvailabilityStatus(ByVal refresh As Boolean) As Boolean
            If refresh Then
                Instance.CheckClipboard()
            End If

            Return Instance.m_IsSomethingCopied
        End Function

        ''' <summary>
        ''' Builds a new thread each time, so it is needed after Stop to resume background checks.
        ''' </summary>
        Public Shared Sub Start()
            Instance.StartThread()
        End Sub

        ''' <summary>
        ''' Only sets the flag; the thread exits after its current wait times out or its current
        ''' check completes.
        ''' </summary>
        Public Shared Sub [Stop]()
            Instance.StopThread()
        End Sub

        Public Shared Sub AddObjectTypeMonitoring(ByVal type As Type)
            If Not Instance.m_MonitoredObjectTypes.Contains(type) Then
                Instance.m_MonitoredObjectTypes.Add(type)
            End If
        End Sub

        Public Shared Sub AddObjectTypeMonitoring(ByVal types As Type())
            For Each type As Type In types
                AddObjectTypeMonitoring(type)
            Next
        End Sub

        Public Shared Sub AddFileTypeMonitoring(ByVal fileExt As String)
            If Not Instance.m_MonitoredFileTypes.Contains(fileExt) Then
                Instance.m_MonitoredFileTypes.Add(fileExt)
            End If
        End Sub

        Public Shared Sub AddFileTypeMonitoring(ByVal fileExts As String())
            For Each fileExt As String In fileExts
                AddFileTypeMonitoring(fileExt)
            Next
        End Sub

        Public Shared Sub RemoveObjectTypeMonitoring(ByVal type As Type)
            Instance.m_MonitoredObjectTypes.Remove(type)
        End Sub

        Public Shared Sub RemoveObjectTypeMonitoring(ByVal types As Type())
            For Each type As Type In types
                RemoveObjectTypeMonitoring(type)
            Next
        End Sub


        Public Shared Sub RemoveFileTypeMonitoring(ByVal fileExt As String)
            Instance.m_MonitoredFileTypes.Remove(fileExt)
        End Sub

        Public Shared Sub RemoveFileTypeMonitoring(ByVal fileExts As String())
            For Each fileExt As String In fileExts
                RemoveFileTypeMonitoring(fileExt)
            Next
        End Sub

#End Region

#Region " Private Methods "

        Private Sub CheckClipboard()
            Dim somethingCopied As Boolean = False

            For Each type As Type In m_MonitoredObjectTypes
                ' Object data is matched by using the type's full name as the clipboard format
                ' name.
                If Clipboard.ContainsData(type.FullName) Then
                    somethingCopied = True
                    Exit For
                End If
            Next

            ' Only the first entry of the drop list is examined, and it must exist on disk as a
            ' file.
            If Clipboard.ContainsFileDropList AndAlso Clipboard.GetFileDropList.Count > 0 Then
                Dim fileInfo As New FileInfo(Clipboard.GetFileDropList.Item(0))

                If fileInfo.Exists Then
                    For Each fileExt As String In m_MonitoredFileTypes
                        ' Each extension is trimmed and matched with EndsWith, so for a file a.xml
                        ' (Extension ".xml") both ".xml" and "xml" match.
                        If fileInfo.Extension.EndsWith(fileExt.Trim()) Then
                            somethingCopied = True
                            Exit For
                        End If
                    Next
                End If
            End If

            ' The event fires only when the state changes, not on every check.
            If Not somethingCopied = m_IsSomethingCopied Then
                m_IsSomethingCopied = somethingCopied
                OnClipboardChanged(EventArgs.Empty)
            End If

        End Sub

        Private Sub CheckClipboardInBackground()
            m_BackgroundLock.Set()
        End Sub

        Private Sub StartThread()
            Me.m_Thread = New Thread(m_ThreadDelegate)
            Me.m_Thread.Name = GetType(ClipboardMonitor).Name
            Me.m_Thread.IsBackground = True
            Me.m_Thread.SetApartmentState(ApartmentState.STA)

            m_IsTerminating = False

            Me.m_Thread.Start()
        End Sub

        Private Sub StopThread()
            m_IsTerminating = True
        End Sub

        Private Sub OnCheckClipboardInBackground()
            While Not m_IsTerminating
                ' The one-second timeout lets the loop notice termination even when no check is
                ' requested; a timeout by itself runs no check.
                If m_BackgroundLock.WaitOne(1000, False) Then
                    Try
                        ' Mono's X11 clipboard serves one thread (a second one reading its events breaks reads and
                        ' can take the event a scroll waits for): the check runs on the main form's, once there is one.
                        Dim mgr As ISynchronizeInvoke = GplApplicationRuntimeManager.Instance.MainForm
                        ' Until a main form exists, requests are dropped, not queued; Invoke
                        ' blocks this thread until the check has finished on the form's thread.
                        If mgr IsNot Nothing Then mgr.Invoke(New Action(AddressOf CheckClipboard), Nothing)
                    Catch ex As Exception
                        ' Failures are logged at trace level and the loop keeps waiting for the
                        ' next request.
                        _Log.Trace("An error occured while checking the clipboard data.", ex)
                    End Try
                End If
            End While

        End Sub

        Protected Sub OnClipboardChanged(ByVal e As EventArgs)
            Dim mgr As ISynchronizeInvoke = GplApplicationRuntimeManager.Instance.MainForm
            If mgr IsNot Nothing Then
                ' Calls coming from another thread are re-invoked on the form's thread; checks
                ' already marshalled by Invoke raise directly, and with no main form the event is
                ' raised on the calling thread.
                If mgr.InvokeRequired Then
                    mgr.Invoke(New Action(Of EventArgs)(AddressOf OnClipboardChanged), New Object() {e})
                    Return
                End If
            End If

            RaiseEvent ClipboardDataAvailabilityChanged(Me, e)
        End Sub

#End Region

    End Class

End Namespace
