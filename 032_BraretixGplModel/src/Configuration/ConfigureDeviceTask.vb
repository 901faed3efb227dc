' Runs as a queued task that pushes one resource's configuration to a device through its platform,
' logging start, success and failure to the task log. Execution waits while the device is offline
' and configures only resources still attached to a resource manager. Tasks for the same resource
' type and index can replace it.
Imports System
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Shared.Runtime

Namespace Configuration
Public Class ConfigureDeviceTask
	Inherits Task
#Region "Private members"
	Private m_Resource As ConfigurableResource
	Private m_Platform As Platforms.Platform
#End Region

#Region "Properties"
	Public ReadOnly Property Resource() As ConfigurableResource
		Get
			Return m_Resource
		End Get
	End Property
	Public Overrides ReadOnly Property Name() As String
		Get
			Return String.Format("Configure {0} {1}", ResourceManager.GetResourceDisplayName(Resource.GetType()), Resource.GetIndexToDisplay())
		End Get
	End Property
#End Region

#Region "Constructors"
	Public Sub New(resource As ConfigurableResource, platform As Platforms.Platform)
		Me.m_Resource = resource
		Me.m_Platform = platform
	End Sub
#End Region

#Region "Overriden methods"
	Protected Overrides Sub InternalExecute(project As Project)
		' Leaves without logging or configuring; the task is put in a waiting state instead of
		' failing.
		If Me.m_Platform.DeviceIsOnline = False Then
			SetTaskState(TaskState.WaitingForNetworkAccess)
			Return
		End If
		AppendTaskLogEvent(TaskLogEventType.Information, "Start configuring object '" & Name & "'.")
		Try
			' Check if the resource still physically exist in the project.
			If m_Resource.ResourceManager IsNot Nothing Then
				' The context is available only while ConfigureDevice runs, and the scope is
				' disposed even if the call throws.
				Using scope As New DeviceConfigurationContextInjectionScope(New DeviceTaskConfigurationContext(Me))
					m_Resource.ConfigureDevice(Me.m_Platform)
				End Using
				AppendTaskLogEvent(TaskLogEventType.Information, "Object '" & Name & "' has been configured successfully.")
			End If
		Catch ex As InvalidConfigurationException
			AppendTaskLogEvent(TaskLogEventType.Error, "Error occured while configuring object '" & Name & "'. The error was: " & ex.Message)
			Throw
		Catch ex2 As Platforms.DeviceRequirementException
			AppendTaskLogEvent(TaskLogEventType.Error, "Error occured while configuring object '" & Name & "'. The error was: " & ex2.Message)
			Throw
		Catch ex As Exception
			ErrorManager.LogError(ex)
			AppendTaskLogEvent(TaskLogEventType.Error, "Error occured while configuring object '" & Name & "'. The error was: " & ex.Message)
			Throw
		End Try
		' Also reached when the resource has no manager and nothing was configured.
		SetTaskState(TaskState.Succeeded)
	End Sub
	Public Overrides Function CanBeReplacedBy(task As Task) As Boolean
		If TypeOf task Is ConfigureDeviceTask Then
			' Matches a pending configure or delete of the same resource type and index.
			Return DirectCast(task, ConfigureDeviceTask).Resource.GetType() Is Resource.GetType() AndAlso DirectCast(task, ConfigureDeviceTask).Resource.Index = Resource.Index
		ElseIf TypeOf task Is DeleteResourceTask Then
			Return DirectCast(task, DeleteResourceTask).ResourceType Is Resource.GetType() AndAlso DirectCast(task, DeleteResourceTask).ResourceIndex = Resource.Index
		Else
			Return False
		End If
	End Function
#End Region

End Class
End Namespace
