' Compiles the project on a BackgroundWorker and merges repeated requests. CompileProject starts
' the worker when it is idle, or else sets a pending flag that a one-second timer later turns into
' another CompileProject call. Suspend and Resume decide whether requests are accepted, and
' CancelActiveCompilation aborts the thread that DoWork recorded. A ManualResetEvent keeps
' compilation bodies from overlapping, and the compiler output is sent to the application's error
' list.
Imports System.ComponentModel
Imports System.Threading

Imports Braretix.Gpl.Model.Compilation

Namespace Utils
    Public Class BackgroundCompiler

#Region "Private Members"

        Private WithEvents m_Application As GplApplication
        Private WithEvents m_Worker As BackgroundWorker
        Private m_Lock As ManualResetEvent = New ManualResetEvent(True)
        Private m_CompilationThread As Thread
        Private m_Suspended As Boolean
        Private m_CompilationPending As Boolean
        Private m_CompilationTimer As System.Timers.Timer

#End Region

#Region "Construction"

        Public Sub New(ByVal application As GplApplication)

            ' Save the application reference
            m_Application = application

            ' Instanciate the worker thread
            m_Worker = New BackgroundWorker

            ' Instanciate the compilation timer
            m_CompilationTimer = New System.Timers.Timer(1000)
            AddHandler m_CompilationTimer.Elapsed, AddressOf OnCompilationTimerElapsed
            m_CompilationTimer.Start()

        End Sub

#End Region

#Region "Public Methods"

        Public Sub CompileProject()

            ' Make sure the background compilation is not suspended
            If m_Suspended Then Exit Sub

            ' Requests are ignored while the UseBackgroundCompiler setting is off. Locking the
            ' worker keeps the IsBusy check and the start-or-mark step atomic between callers and
            ' the timer thread.
            If My.Settings.UseBackgroundCompiler AndAlso m_Worker IsNot Nothing Then
                SyncLock m_Worker
                    ' If the worker is not busy, start the compilation
                    If Not m_Worker.IsBusy Then
                        m_Worker.RunWorkerAsync()
                    Else
                        ' A busy worker cannot be restarted, so several requests made during one
                        ' run collapse into a single later compilation.
                        m_CompilationPending = True
                    End If
                End SyncLock
            End If

        End Sub

        Public Sub Suspend()

            m_Suspended = True

        End Sub

        Public Sub [Resume]()

            m_Suspended = False

        End Sub

        Public Sub CancelActiveCompilation()

            ' Copied to a local because DoWork clears the field in its Finally block on another
            ' thread.
            Dim compilationThread As Thread = m_CompilationThread
            If compilationThread IsNot Nothing Then
                ' The abort surfaces in DoWork as ThreadAbortException. There, ResetAbort absorbs
                ' it and the Finally block releases the lock.
                compilationThread.Abort()
                m_CompilationThread = Nothing
                m_CompilationPending = False
            End If

        End Sub

#End Region

#Region "Public Properties"

        Public ReadOnly Property Suspended() As Boolean
            Get
                Return Me.m_Suspended
            End Get
        End Property

#End Region

#Region "Events Handlers"

        Private Sub m_Worker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles m_Worker.DoWork

            If m_Application.DevicePlatform Is Nothing Then Exit Sub

            ' The event starts signaled. WaitOne followed by Reset closes the gate for one
            ' compilation, and Set in the Finally block reopens it.
            m_Lock.WaitOne()
            m_Lock.Reset()
            Try

                ' Save the current thread
                m_CompilationThread = Thread.CurrentThread

                ' Compile the project
                Dim compilationParameters As New CompilationParameters
                compilationParameters("ResetDeviceRequirements") = False
                m_Application.DevicePlatform.Compiler.CompileProject(m_Application.ProjectManager.Project, compilationParameters)
                m_Application.ErrorList.DisplayErrors(m_Application.DevicePlatform.Compiler.Output, False)

            Catch ex As ThreadAbortException
                Thread.ResetAbort()
            Catch ex As Exception
            Finally
                m_CompilationThread = Nothing
                m_Lock.Set()
            End Try

        End Sub

        ''' <summary>
        ''' The flag is cleared first because CompileProject sets it again if the worker is still
        ''' busy, and the timer then retries a second later.
        ''' </summary>
        Private Sub OnCompilationTimerElapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)

            If m_CompilationPending Then
                m_CompilationPending = False
                CompileProject()
            End If

        End Sub

#End Region

    End Class
End Namespace
