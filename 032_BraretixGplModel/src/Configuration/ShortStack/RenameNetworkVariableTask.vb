Imports System.Windows.Forms
Imports Braretix.Network.Data
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties
Imports Braretix.Network.Data.Lon
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Gpl.Info
Imports Braretix.Shared.Runtime
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.ShortStack
Imports Braretix.Gpl.Model.Shapes.Blocks.ShortStack
Imports Braretix.Network.Data.Lon.ShortStack.Socp
Imports Braretix.Network.Data.Lon.ShortStack.Offline
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Platforms.ShortStack.DeviceTemplates
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates

Namespace Configuration.ShortStack

  ''' <summary>
  ''' Represents a task that renames the network variables of a resource.
  ''' </summary>
  Public Class RenameNetworkVariableTask

    Inherits Task

    Private m_Resource As INetworkVariableChangeableName
    Private m_Platform As Platforms.Platform

    ''' <summary>
    ''' Returns the associated resource.
    ''' </summary>
    Public ReadOnly Property Resource() As INetworkVariableChangeableName
      Get
        Return m_Resource
      End Get
    End Property ' Resource

    ''' <summary>
    ''' Initializes a new instance of the <see cref="RenameNetworkVariableTask" /> class.
    ''' </summary>
    ''' <param name="resource">The resource.</param>
    ''' <param name="platform">The platform.</param>
    Public Sub New(ByVal resource As INetworkVariableChangeableName, ByVal platform As Platforms.Platform)
      m_Resource = resource
      m_Platform = platform
    End Sub

    ''' <summary>
    ''' Returns the name of this task.
    ''' </summary>
    Public Overrides ReadOnly Property Name() As String
      Get
        Return "Rename " & Me.ResourceName
      End Get
    End Property ' Name

    ''' <summary>
    ''' Returns the name to display for the concerned resource.
    ''' </summary>
    Public ReadOnly Property ResourceName() As String
      Get
        ' The resource must also be a ResourceUsageInfo, or this cast throws InvalidCastException
        ' and the task cannot even build its name.
        Return String.Format("{0} {1}", ResourceManager.GetResourceDisplayName(m_Resource.GetType()), CType(m_Resource, ResourceUsageInfo).GetIndexToDisplay())
      End Get
    End Property ' ResourceName

    ''' <summary>
    ''' Execute the task
    ''' </summary>
    ''' <param name="project">The project where the task is executed.</param>
    Protected Overrides Sub InternalExecute(ByVal project As Model.Project)
      ' While working offline, the task only moves to WaitingForServerConnection and returns.
      ' Nothing is written or logged, and the state is not set to Succeeded.
      If m_Platform.WorkOffline Then
        ' Update task state.
        SetTaskState(TaskState.WaitingForServerConnection)
        Return
      End If

      AppendTaskLogEvent(TaskLogEventType.Information, "Start renaming object '" & ResourceName & "'.")

      Try
        m_Resource.WriteNetworkVariableNames(True)

        AppendTaskLogEvent(TaskLogEventType.Information, "Object '" & ResourceName & "' has been renamed successfully.")

      Catch ex As Exception
        ErrorManager.LogError(ex)
        AppendTaskLogEvent(TaskLogEventType.Error, "Error occured while renaming object '" & ResourceName & "'. The error was: " & ex.Message)
        ' The error is logged and then rethrown, so the caller sees the failure and the Succeeded
        ' state below is never set.
        Throw
      End Try

      ' This is reached only when the names were written without an exception.
      SetTaskState(TaskState.Succeeded)
    End Sub

    ''' <summary>
    ''' Determine if the specified task can replace the current one when loading into 
    ''' the queue.
    ''' </summary>
    ''' <param name="task">The task.</param>
    ''' <returns>
    ''' True if the specified task can replace the current one; otherwise, false.
    ''' </returns>
    Public Overrides Function CanBeReplacedBy(ByVal task As Task) As Boolean
      ' A queued task is replaced only by a rename task for the very same resource instance,
      ' compared by reference with Is. Rename tasks for different resources stay side by side.
      Return task IsNot Nothing AndAlso TypeOf (task) Is RenameNetworkVariableTask AndAlso _
                  DirectCast(task, RenameNetworkVariableTask).Resource Is Resource
    End Function ' CanBeReplacedBy

  End Class ' RenameNetworkVariableTask

End Namespace
