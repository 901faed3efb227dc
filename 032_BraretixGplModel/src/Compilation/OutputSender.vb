' Sends compiled output to a platform's device in three stages: registered pre-send tasks, the
' subclass's InternalSendOutputToDevice, then post-send tasks. Pre-send tasks may swap in a new
' output object, and the later stages then use it. After a successful send every post-send task
' runs; after a failed send only those in Always mode run. Any task exception records a critical
' error on the output and is rethrown.
Imports System.Collections.Generic
Imports NLog
Imports Braretix.Gpl.Model.Platforms
Imports System.Runtime.InteropServices

Namespace Compilation
    Public MustInherit Class OutputSender

#Region "Variables"

        Private m_PreSendTasks As New List(Of SendTask)
        Private m_PostSendTasks As New List(Of PostSendTask)

#End Region

#Region "Properties"

        ''' <summary>
        ''' Callers register tasks by adding to this mutable list, and the tasks run in list order.
        ''' </summary>
        Public ReadOnly Property PreSendTasks() As List(Of SendTask)
            Get
                Return m_PreSendTasks
            End Get
        End Property

        Public ReadOnly Property PostSendTasks() As List(Of PostSendTask)
            Get
                Return m_PostSendTasks
            End Get
        End Property

#End Region

#Region "Constructors"

        Protected Sub New()
        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' The given compilation output will be send to the device belonging to the specified platform.
        ''' </summary>
        ''' <param name="output">The output of the compilation.</param>
        ''' <param name="platform">The platform holding the device.</param>
        Public Sub SendCompilationOutputToDevice(ByVal output As CompilationOutput, ByVal platform As Platforms.Platform, ByVal project As Project)
            ' Runs outside the Try, so a failing pre-send task propagates without running any
            ' post-send task; because output is passed ByRef, a replacement made there is what
            ' gets sent.
            RunPreSendTasks(output, project)

            Dim codeSent As Boolean = False
            Try
                InternalSendOutputToDevice(output, platform, project)
                codeSent = True

                ' If a success-run post-send task throws, the catch below only rethrows, since the
                ' code was already sent and the task recorded its own error.
                RunPostSendTasks(output, project, True)

                Dim trace As Logger = LogManager.GetLogger("PlatformTraceSource")
                trace.Info(My.Resources.Model_Strings.OutputSender_SendCompilationOutputToDevice_CodeSent)
            Catch ex As Exception
                ' Without this check, a failure after a completed send would run the post-send
                ' tasks again under the failed-send rule.
                If codeSent Then Throw
                ' sendSucceeded is False here, so only Always-mode tasks run.
                RunPostSendTasks(output, project, False)

                Dim trace As Logger = LogManager.GetLogger("PlatformTraceSource")
                trace.[Error](My.Resources.Model_Strings.OutputSender_SendCompilationOutputToDevice_ErrorSendingCode)
                Throw
            End Try
        End Sub

        Protected Overridable Sub RunPreSendTasks(ByRef output As CompilationOutput, project As Project)
            Dim trace As Logger = LogManager.GetLogger("PlatformTraceSource")
            trace.Info(My.Resources.Model_Strings.OutputSender_RunPreSendTasks_Running)
            Try
                For Each sendTask As SendTask In m_PreSendTasks
                    sendTask.Run(output, project)
                    ' A task may leave a new output on the compiler; the loop switches to it so
                    ' that later tasks and the caller see the current object.
                    If output IsNot output.ProjectCompiler.Output Then
                        output = output.ProjectCompiler.Output
                    End If
                Next
            Catch ex As Exception
                output.AddError(Nothing, Nothing, Nothing, Nothing, ex.Message, ErrorSeverity.Critical)
                Throw
            End Try
        End Sub

        Protected Overridable Sub RunPostSendTasks(output As CompilationOutput, project As Project, sendSucceeded As Boolean)
            Dim trace As Logger = LogManager.GetLogger("PlatformTraceSource")
            trace.Info(My.Resources.Model_Strings.OutputSender_RunPostSendTasks_Running)
            Try
                For Each postSendTask As PostSendTask In m_PostSendTasks
                    ' OnSuccess tasks are skipped when the send failed, and the first task that
                    ' throws stops the remaining ones.
                    If postSendTask.RunMode = PostTaskRunMode.Always OrElse sendSucceeded Then
                        postSendTask.Run(output, project)
                    End If
                Next
            Catch ex As Exception
                output.AddError(Nothing, Nothing, Nothing, Nothing, ex.Message, ErrorSeverity.Critical)
                Throw
            End Try
        End Sub

        Protected MustOverride Sub InternalSendOutputToDevice(ByVal output As CompilationOutput, ByVal platform As Platforms.Platform, ByVal project As Project)

#End Region

    End Class
End Namespace
