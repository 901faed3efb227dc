Imports System.IO

Namespace Runtime

  ''' <summary>
  ''' Attributes that each running instance of the application publishes for the other instances
  ''' (for example the key of the resource it holds). Each instance keeps one file per attribute
  ''' in a folder named by its process id, under a folder shared by all instances.
  ''' </summary>
  Public NotInheritable Class InstanceInformation

    Private Shared ReadOnly m_Instance As New InstanceInformation()

    Private Sub New()
    End Sub

    Public Shared ReadOnly Property Instance As InstanceInformation
      Get
        Return m_Instance
      End Get
    End Property

    Private Shared ReadOnly Property InstancesFolder As String
      Get
        Return Path.Combine(Path.GetTempPath(), ApplicationInformation.ApplicationName & ".Instances")
      End Get
    End Property

    Private Shared Function GetAttributeFile(ByVal name As String, ByVal processId As Integer) As String
      Return Path.Combine(Path.Combine(InstancesFolder, processId.ToString()), name)
    End Function

    ''' <summary>
    ''' The process ids of the running instances, this one included. Folders of instances that
    ''' have exited are skipped.
    ''' </summary>
    Public Function GetListOfApplicationInstancesProcessIds() As List(Of Integer)
      Dim result As New List(Of Integer)
      result.Add(Process.GetCurrentProcess().Id)
      If Directory.Exists(InstancesFolder) Then
        For Each folder As String In Directory.GetDirectories(InstancesFolder)
          Dim pid As Integer
          If Integer.TryParse(Path.GetFileName(folder), pid) AndAlso Not result.Contains(pid) AndAlso IsRunning(pid) Then
            result.Add(pid)
          End If
        Next
      End If
      Return result
    End Function

    ''' <summary>
    ''' A folder whose process has exited, or whose id a later process took (another start time), is no running instance.
    ''' </summary>
    Private Shared Function IsRunning(ByVal processId As Integer) As Boolean
      Try
        Dim instanceProcess As Process = Process.GetProcessById(processId)
        Dim startTimeFile As String = GetAttributeFile(StartTimeName, processId)
        Return Not instanceProcess.HasExited AndAlso (Not System.IO.File.Exists(startTimeFile) OrElse System.IO.File.ReadAllText(startTimeFile) = instanceProcess.StartTime.Ticks.ToString())
      Catch ex As ArgumentException
        Return False
      Catch ex As InvalidOperationException
        Return False
      End Try
    End Function

    Private Const StartTimeName As String = "startTime"

    Public Sub SetInstanceAttribute(ByVal name As String, ByVal value As String)
      Dim file As String = GetAttributeFile(name, Process.GetCurrentProcess().Id)
      Directory.CreateDirectory(Path.GetDirectoryName(file))
      System.IO.File.WriteAllText(GetAttributeFile(StartTimeName, Process.GetCurrentProcess().Id), Process.GetCurrentProcess().StartTime.Ticks.ToString())
      System.IO.File.WriteAllText(file, value)
    End Sub

    ''' <summary>
    ''' Reads an attribute published by the instance with the given process id.
    ''' </summary>
    ''' <exception cref="InstanceInformationException">The instance has not published it (anymore).</exception>
    Public Function GetInstanceAttribute(ByVal name As String, ByVal processId As Integer) As String
      Dim file As String = GetAttributeFile(name, processId)
      Try
        Return System.IO.File.ReadAllText(file)
      Catch ex As IOException
        Throw New InstanceInformationException(String.Format("The attribute '{0}' of instance {1} cannot be read.", name, processId), ex)
      End Try
    End Function

  End Class

  Public Class InstanceInformationException
    Inherits Exception

    Public Sub New(ByVal message As String, ByVal innerException As Exception)
      MyBase.New(message, innerException)
    End Sub

  End Class

End Namespace
