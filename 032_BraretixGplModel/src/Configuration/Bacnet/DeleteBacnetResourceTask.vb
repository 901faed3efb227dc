' Composite delete task that runs a fixed list of delete tasks through their ExternalExecute,
' which puts each into silent mode before it runs. It is replaced under the same type-and-index
' rule as the single delete tasks.
Namespace Configuration.Bacnet
    Public Class DeleteBacnetResourceTask
        Inherits DeleteResourceTask

        Private m_Tasks As List(Of DeleteResourceTask)

        Public Sub New(ByVal objectName As String, ByVal platform As Platforms.Platform, ByVal resourceType As Type, ByVal resourceIndex As Integer, ByVal list As List(Of DeleteResourceTask))
            MyBase.New(objectName, platform, resourceType, resourceIndex)

            ' Copied, so later changes to the caller's list do not affect which tasks run.
            m_Tasks = New List(Of DeleteResourceTask)(list.ToArray())
        End Sub

        Protected Overrides Sub InternalExecute(ByVal project As Project)

            ' The list must hold at least one task, and only the first task's platform decides
            ' whether the device counts as online.
            If m_Tasks(0).Platform.DeviceIsOnline = False Then
                SetTaskState(TaskState.WaitingForNetworkAccess)
                Return
            End If

            AppendTaskLogEvent(TaskLogEventType.Information, "Start deleting '" & ResourceName & "'.")

            ' Tasks run in list order; an exception from one stops the rest and skips the
            ' Succeeded state.
            For Each deleteTask As DeleteResourceTask In m_Tasks
                deleteTask.ExternalExecute(project)
            Next

            SetTaskState(TaskState.Succeeded)
        End Sub

        Public Overrides Function CanBeReplacedBy(ByVal task As Task) As Boolean
            Select Case True
                Case TypeOf task Is ConfigureDeviceTask
                    Return CType(task, ConfigureDeviceTask).Resource.GetType() Is Me.ResourceType AndAlso CType(task, ConfigureDeviceTask).Resource.Index = Me.ResourceIndex
                Case TypeOf task Is DeleteResourceTask
                    Return CType(task, DeleteResourceTask).ResourceType Is Me.ResourceType AndAlso CType(task, DeleteResourceTask).ResourceIndex = Me.ResourceIndex
                Case Else
                    Return False
            End Select
        End Function

        Public Overrides Sub ExternalExecute(project As Project)
            SilenceMode = True
            InternalExecute(project)
        End Sub
    End Class
End Namespace
