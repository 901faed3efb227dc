' Deletes a run of consecutive object slots from a BACnet device file by writing &HFF at the start
' of each slot, then asks the configuration writer to rebuild the object list. When the device is
' offline, the task only moves to WaitingForNetworkAccess and returns. Failures are logged to the
' task log and rethrown, so the Succeeded state is not set.
Imports Braretix.Gpl.Model.Platforms.Bacnet
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Bacnet.Services
Imports Braretix.Shared.Runtime

Namespace Configuration.Bacnet
    Public Class DeleteBacnetComSensorTask
        Inherits DeleteResourceTask

        Private m_Offset As Integer
        Private m_FileId As Integer
        Private m_Count As Integer
        ''' <summary>
        ''' Byte distance between slots; together with m_Offset and m_Count it fixes every position
        ''' that is written.
        ''' </summary>
        Private m_ObjectBinarySize As Integer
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

        Public Sub New(ByVal resourceName As String, ByVal platform As Platforms.Platform, ByVal fileId As Integer, ByVal offset As Integer, objectBinarySize As Integer, count As Integer, ByVal resourceType As Type, ByVal resourceIndex As Integer)
            MyBase.New(resourceName, platform, resourceType, resourceIndex)

            Me.m_Offset = offset
            Me.m_FileId = fileId
            Me.m_ObjectBinarySize = objectBinarySize
            Me.m_Count = count
        End Sub

        Protected Overrides Sub InternalExecute(ByVal project As Project)

            ' Unlike DeleteBacnetObjectTask, this check sets the waiting state even in silent
            ' mode.
            If Platform.DeviceIsOnline = False Then
                SetTaskState(TaskState.WaitingForNetworkAccess)
                Return
            End If

            AppendTaskLogEvent(TaskLogEventType.Information, "Start deleting '" & ResourceName & "'.")

            Try
                'Deleting object in file
                Dim encodedSensor As DeviceFile = Platform.Device.GetService(Of IBacnetService).GetObject(Of DeviceFile)(m_FileId)

                ' If the file is not found, nothing is written, but the task still ends as
                ' Succeeded.
                If encodedSensor IsNot Nothing Then
                    Dim deviceConfWriter As BacnetDeviceConfigurationWriter = DirectCast(MyBase.Platform, BacnetPlatform).ConfigurationWriter
                    Dim currentOffset As Integer = Me.m_Offset
                    ' Example: offset 100, binary size 40 and count 3 write at 100, 140 and 180; a
                    ' count of 0 writes nothing.
                    For i As Integer = 0 To m_Count - 1
                        deviceConfWriter.WriteFile(encodedSensor, currentOffset, True, {&HFF})
                        currentOffset += Me.m_ObjectBinarySize
                    Next
                    deviceConfWriter.RebuildObjectListAsync()
                End If

            Catch cfEx As InvalidConfigurationException
                ' Configuration errors go only to the task log, while other exceptions are also
                ' passed to ErrorManager; both are rethrown.
                AppendTaskLogEvent(TaskLogEventType.Error, "Error occured while deleting '" & ResourceName & "'. The error was: " & cfEx.Message)
                Throw
            Catch e As Exception
                ErrorManager.LogError(e)
                AppendTaskLogEvent(TaskLogEventType.Error, "Error occured while deleting '" & ResourceName & "'. The error was: " & e.Message)
                Throw
            End Try

            SetTaskState(TaskState.Succeeded)
        End Sub

        ''' <summary>
        ''' Superseded by a configure task whose resource has exactly this type and index, or by a
        ''' delete task naming the same type and index.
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
        ''' SilenceMode stays True on this instance afterwards; InternalExecute here does not test
        ''' it.
        ''' </summary>
        Public Overrides Sub ExternalExecute(project As Project)
            SilenceMode = True
            InternalExecute(project)
        End Sub
    End Class
End Namespace
