' Deletes one object from a BACnet device file by writing &HFF at the object's offset, then asks
' the configuration writer to rebuild the object list. In silent mode, as when
' DeleteBacnetResourceTask runs it through ExternalExecute, the task neither logs progress nor
' changes its state. Errors are still logged and rethrown.
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.Platforms.Bacnet
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Bacnet.Services
Imports Braretix.Shared.Runtime

Namespace Configuration.Bacnet
    Public Class DeleteBacnetObjectTask
        Inherits DeleteResourceTask

        Private m_Offset As Integer
        Private m_FileId As Integer
        Public ReadOnly Property Offset As Integer
            Get
                Return m_Offset
            End Get
        End Property
        Public ReadOnly Property FileId() As Integer
            Get
                Return m_FileId
            End Get
        End Property

        Public Sub New(ByVal objectName As String, ByVal platform As Platforms.Platform, ByVal fileId As Integer, ByVal offset As Integer, ByVal resourceType As Type, ByVal resourceIndex As Integer)
            MyBase.New(objectName, platform, resourceType, resourceIndex)

            Me.m_Offset = offset
            Me.m_FileId = fileId
        End Sub

        Protected Overrides Sub InternalExecute(ByVal project As Project)

            ' When offline, a silent call returns with no state change and nothing deleted.
            If Platform.DeviceIsOnline = False Then
                If Not SilenceMode Then
                    SetTaskState(TaskState.WaitingForNetworkAccess)
                End If

                Return
            End If

            If Not SilenceMode Then
                AppendTaskLogEvent(TaskLogEventType.Information, "Start deleting '" & ResourceName & "'.")
            End If

            Try
                'Deleting object in file
                Dim encodedLogic As DeviceFile = Platform.Device.GetService(Of IBacnetService).GetObject(Of DeviceFile)(m_FileId)

                ' A missing file means nothing is written, yet the task still reports success when
                ' it is not silent.
                If encodedLogic IsNot Nothing Then
                    Dim deviceConfWriter As BacnetDeviceConfigurationWriter = DirectCast(MyBase.Platform, BacnetPlatform).ConfigurationWriter

                    deviceConfWriter.WriteFile(encodedLogic, Me.m_Offset, True, {&HFF})
                    deviceConfWriter.RebuildObjectListAsync()
                End If

            Catch cfEx As InvalidConfigurationException
                ' Error events are appended even in silent mode, and rethrowing skips the
                ' Succeeded state.
                AppendTaskLogEvent(TaskLogEventType.Error, "Error occured while deleting '" & ResourceName & "'. The error was: " & cfEx.Message)
                Throw
            Catch e As Exception
                ErrorManager.LogError(e)
                AppendTaskLogEvent(TaskLogEventType.Error, "Error occured while deleting '" & ResourceName & "'. The error was: " & e.Message)
                Throw
            End Try

            If Not SilenceMode Then
                SetTaskState(TaskState.Succeeded)
            End If
        End Sub

        ''' <summary>
        ''' A configure task for the same exact resource type and index, or a delete task for the
        ''' same type and index, supersedes this one.
        ''' </summary>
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

        ''' <summary>
        ''' SilenceMode is set and not restored, so later runs of this instance through
        ''' InternalExecute are also silent unless SilenceMode is changed elsewhere.
        ''' </summary>
        Public Overrides Sub ExternalExecute(project As Project)
            SilenceMode = True
            InternalExecute(project)
        End Sub
    End Class
End Namespace
