' Performs one download of layout-bound configuration values to a device in three ordered steps
' run by Execute. First it obtains a project that targets the manager's platform and checks its
' compiled code against the device. Next it collects the variables referenced by the layout,
' limited to Schemes when any are set, and rejects unknown names. Last it writes the affected
' resources and, for a cloned project, the live variable values. The steps pass state through
' m_Project and m_DowloadInfo, so they must run in this order. Progress and errors go both to the
' task's run log and to the manager's logger, and Dispose releases the project only when it is a
' clone.
Imports Braretix.Gpl.Layout.Default.Documents.LayoutTree
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Compilation
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Common.ViewModel
Imports Braretix.Gpl.Model.Configuration.Variables
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Shared.Bindings
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties

Namespace Documents.Synchronization

  Friend Class DefaultLayoutSynchronizationDownloadHandler
    Implements IDisposable

#Region "Attributes"
    Private m_Manager As DefaultLayoutSynchronizationManager
    Private m_SyncTask As SynchronizationTaskInfo
    ''' <summary>
    ''' Set by PrepareProject; either the document's own project or a clone retargeted to the
    ''' manager's platform.
    ''' </summary>
    Private m_Project As Project
    ''' <summary>
    ''' Set by GatherDownloadInfo and read by DownloadToDevice.
    ''' </summary>
    Private m_DowloadInfo As DefaultLayoutVariableDownloadInfo
    ''' <summary>
    ''' Optional filter: when it is Nothing or empty, every variable the document references is
    ''' downloaded.
    ''' </summary>
    Private m_Schemes As New List(Of DefaultLayoutSynchronizationScheme)
#End Region

#Region "Properties"
    Private ReadOnly Property Manager As DefaultLayoutSynchronizationManager
      Get
        Return Me.m_Manager
      End Get
    End Property

    Private ReadOnly Property SyncTask As SynchronizationTaskInfo
      Get
        Return Me.m_SyncTask
      End Get
    End Property

    Private ReadOnly Property Project As Project
      Get
        Return Me.m_Project
      End Get
    End Property

    Private ReadOnly Property DowloadInfo As DefaultLayoutVariableDownloadInfo
      Get
        Return Me.m_DowloadInfo
      End Get
    End Property

    Public Property Schemes As List(Of DefaultLayoutSynchronizationScheme)
      Get
        Return Me.m_Schemes
      End Get
      Set(value As List(Of DefaultLayoutSynchronizationScheme))
        Me.m_Schemes = value
      End Set
    End Property
#End Region

#Region "Constructors"
    ''' <summary>
    ''' Only stores its inputs; the project and the download info are filled in later by Execute.
    ''' </summary>
    Public Sub New(manager As DefaultLayoutSynchronizationManager, syncTask As SynchronizationTaskInfo)
      Me.m_Manager = manager
      Me.m_SyncTask = syncTask
    End Sub
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' A failure in any step propagates at once and skips the later steps; dispose the handler
    ''' afterwards so a cloned project is released.
    ''' </summary>
    Public Sub Execute()
      ' Step 1: Prepare the project for download
      Me.PrepareProject()

      ' Step 2: Gather variable and resource information
      Me.GatherDownloadInfo()

      ' Step 3: Download project to device
      Me.DownloadToDevice()
    End Sub
#End Region

#Region "Private Methods"
    ' Prepares the Project for download
    Private Sub PrepareProject()
      Me.SyncTask.RunResult.AppendLineToLog("Preparing project for download...", True)

      ' Only acquisition failures are wrapped here; validation runs outside the Try, so its
      ' exceptions reach the caller unchanged.
      Try
        ' Acquire the project to download
        Me.m_Project = Me.GetPlatformProject(Manager.Platform)

      Catch ex As Exception
        Throw New InvalidOperationException("Failed preparing project for download.", ex)
      End Try

      ' Validate the platform project code targeting process compliance with the device
      Me.ValidatePlatformProjectCodeCompliance(Manager.Platform, Me.Project)
    End Sub

    Private Function GetPlatformProject(platform As Platform) As Project
      Try
        Me.Manager.Logger.Trace("Acquiring project...")

        ' The document's project is reused when it already targets this platform; otherwise a
        ' clone is retargeted so the document's project keeps its own platform.
        If Me.Manager.Document.Project.DevicePlatform Is platform Then
          Return Me.Manager.Document.Project
        Else
          Dim newProject = DirectCast(Me.Manager.Document.Project.Clone, Project)
          newProject.VariableManager.SubscriptionManagersEnabled = False
          newProject.SetDevicePlatform(platform)

          ' Controller-specific data is applied only when the platform implements the optional
          ' interface.
          Dim supportsProjectControllerSpecificData = TryCast(platform, ISupportsProjectControllerSpecificData)
          If Not supportsProjectControllerSpecificData Is Nothing Then
            supportsProjectControllerSpecificData.ApplyControllerSpecificDataToProject(newProject)
          End If

          Return newProject
        End If

      Catch e As Exception
        Dim errorMessage = $"Failed acquiring project."
        Me.SyncTask.RunResult.AppendLineToLog($"--> ERROR: {errorMessage}", True)

        Me.Manager.Logger.Error(errorMessage, e)
        ' Rethrows the original exception with its stack; PrepareProject adds the wrapping
        ' message.
        Throw
      Finally
        Me.Manager.Logger.Trace("Done acquiring project.")
      End Try
    End Function

    ' Throws exceptions in case of wrong compilation or wrong code in device
    Private Sub ValidatePlatformProjectCodeCompliance(platform As Platform, platformProject As Project)
      ' If creating or compiling fails, the first Catch throws, so the second block never runs
      ' with a missing compiler.
      Dim compiler As IProjectCompiler = Nothing

      Try
        Me.Manager.Logger.Trace("Compiling project's code...")
        compiler = platform.CreateCompiler()
        compiler.CompileProject(platformProject)

      Catch e As Exception
        Dim errorMessage = $"Failed compiling project's code."

        Me.Manager.Logger.Error(errorMessage, e)
        Throw New Exception(errorMessage, e)
      Finally
        Me.Manager.Logger.Trace("Done compiling project's code.")
      End Try

      Try
        Me.Manager.Logger.Trace($"Validating project code compliance...")

        ' Check for compilation success
        If Not compiler.Output.CompilationSucceeded Then
          ' The compiler output is handed to the run result so the caller can show the
          ' diagnostics.
          Me.SyncTask.RunResult.Data = compiler.Output

          Dim errorMessage = $"Project compilation failed."

          Me.Manager.Logger.Error(errorMessage)
          Throw New Exception(errorMessage)
        End If

        ' Check for current debugged project compliance
        Dim isCodeCompliant = False

        Try
          ' The flag is the negation of the platform call: download continues only when
          ' IsDeviceReadyToDebug returns True, and a False result leads to the mismatch error
          ' below.
          isCodeCompliant = Not platform.IsDeviceReadyToDebug(compiler)

        Catch e As Exception
          Dim errorMessage = $"Failed validating project's code compliance of device."

          Me.Manager.Logger.Error(errorMessage, e)
          Throw New Exception(errorMessage, e)
        End Try

        If isCodeCompliant Then
          Dim errorMessage = $"Cannot download configuration to device as the code that is currently running in the device is not the current project's code. A project synchronization is required."
          Me.SyncTask.RunResult.AppendLineToLog($"--> ERROR: {errorMessage}", True)

          Me.Manager.Logger.Error(errorMessage)
          ' The detailed message goes to the log, while the thrown exception carries a short one.
          Throw New Exception("Project's code mismatch.")
        End If

      Finally
        Me.Manager.Logger.Trace($"Done validating project code compliance.")
      End Try
    End Sub

    Private Sub GatherDownloadInfo()
      Me.SyncTask.RunResult.AppendLineToLog("Gathering download information...", True)

      ' Gather resource and value to download
      Try
        ' Stored in a field because DownloadToDevice reads it afterwards.
        Me.m_DowloadInfo = Me.GetVariablesDownloadInfo()
      Catch ex As Exception
        Throw New InvalidOperationException("Failed gathering download information.", ex)
      End Try

      ' Check for unknown variables
      Try
        ' CheckForUnknownVariables throws one aggregate covering every unknown name; it is
        ' replaced here by a single configuration exception, and the per-name details remain in
        ' the run log.
        Me.CheckForUnknownVariables(Me.DowloadInfo)
      Catch ex As Exception
        Throw New InvalidConfigurationException("Unknown variable(s) detected.")
      End Try
    End Sub

    Private Function GetVariablesDownloadInfo() As DefaultLayoutVariableDownloadInfo
      Dim variablesInfo = New DefaultLayoutVariableDownloadInfo

      Try
        Me.Manager.Logger.Trace("Gathering layout variables information...")

        ' A set, so a name referenced from several nodes or schemes is resolved only once.
        Dim variableNames = New HashSet(Of String)

        ' Generate variables to download
        If Not Me.Schemes Is Nothing AndAlso Me.Schemes.Count <> 0 Then
          For Each schemesToApply In Me.Schemes
            For Each nodeReference In schemesToApply.NodeReferences.Value
              Dim foundNode = Me.Manager.Document.SynchronizationSchemeManager.GetLayoutNodeFromReference(nodeReference)
              ' References that no longer resolve to a layout node are skipped without error.
              If Not foundNode Is Nothing Then
                Me.Manager.Document.RetrieveVariableNames(foundNode, variableNames, True)
              End If
            Next
          Next
        Else
          ' Without schemes, the set is replaced by the document's complete list of names.
          variableNames = Me.Manager.Document.RetrieveVariableNames()
        End If

        ' Get corresponding real variables
        For Each variableName In variableNames
          Dim documentVariable = Me.Manager.Document.Project.VariableManager.GetVariable(variableName)
          ' Each name must exist both in the document's project and in the target project. When
          ' both are the same project, one lookup serves both; with a clone, a name missing from
          ' either side is reported as unknown.
          Dim projectVariable = If(Me.m_Project Is Me.Manager.Document.Project, documentVariable, Me.m_Project.VariableManager.GetVariable(variableName))

          If documentVariable Is Nothing OrElse projectVariable Is Nothing Then
            variablesInfo.UnknownVariables.Add(variableName)
          Else
            ' Keyed by the document variable; DownloadToDevice uses only the values, which are the
            ' target-project variables.
            variablesInfo.Variables.Add(documentVariable, projectVariable)
          End If
        Next

        Return variablesInfo
      Finally
        Me.Manager.Logger.Trace("Layout variable information successfully gathered.")
      End Try
    End Function

    Private Sub CheckForUnknownVariables(downloadInfo As DefaultLayoutVariableDownloadInfo)
      Me.Manager.Logger.Trace("Checking for unknown variables...")

      ' Every unknown name is logged and collected first, so a single throw reports all of them;
      ' with no unknowns, nothing is thrown.
      Dim exceptions = New List(Of Exception)
      Try
        For Each unknownVariable In downloadInfo.UnknownVariables
          Dim errorMessage = $"The configuration variable '{unknownVariable}' is unknown."
          Me.SyncTask.RunResult.AppendLineToLog($"--> ERROR: {errorMessage}", True)

          Me.Manager.Logger.Error(errorMessage)
          exceptions.Add(New InvalidConfigurationException(errorMessage))
        Next

      Finally
        Me.Manager.Logger.Trace("Done checking for unknown variables.")
      End Try

      If exceptions.Count <> 0 Then
        Throw New AggregateException(exceptions)
      End If
    End Sub

    Private Sub DownloadToDevice()
      Me.SyncTask.RunResult.AppendLineToLog("Downloading to device...", True)

      ' Collect variables and their resources to download
      Dim variables = Me.DowloadInfo.Variables.Values.ToList
      Dim resources As HashSet(Of AdvancedConfigurableResource)

      Try
        ' Failures while gathering resources or checking bindings abort before anything is written
        ' to the device.
        resources = Me.GatherResourcesToWrite(variables)
      Catch ex As Exception
        Throw New InvalidOperationException("Failed gathering resources to be written.", ex)
      End Try

      ' Check that there is no resource with property binding errors
      Try
        Me.CheckForResourceBindingErrors(resources)
      Catch ex As Exception
        Throw New InvalidOperationException("Resource(s) with property binding error(s) detected.", ex)
      End Try

      ' Write resources configurations
      Dim writeExceptions = New List(Of Exception)
      Try
        Me.WriteResources(resources)
      Catch ex As Exception
        writeExceptions.Add(New InvalidOperationException("Error(s) occured while updating resource configurations.", ex))
      End Try

      ' Update devices live variables values
      If Me.Project IsNot Me.Manager.Document.Project Then
        Try
          Dim liveVariables = variables.OfType(Of ILiveVariable).ToList
          Me.WriteLiveVariables(liveVariables)
        Catch ex As Exception
          writeExceptions.Add(New InvalidOperationException("Error(s) occured while updating live object values.", ex))
        End Try
      End If

      If writeExceptions.Count <> 0 Then
        ' A single failure is rethrown as it is; two are wrapped together in an aggregate.
        If writeExceptions.Count = 1 Then
          Throw writeExceptions(0)
        Else
          Throw New AggregateException($"Error(s) occured while updating device.", writeExceptions)
        End If
      End If
    End Sub

    Private Function GatherResourcesToWrite(variables As List(Of Variable)) As HashSet(Of AdvancedConfigurableResource)
      Me.Manager.Logger.Trace("Gathering resource bound to variables...")

      Try
        ' A set, so a resource bound to several variables is configured only once.
        Dim resources = New HashSet(Of AdvancedConfigurableResource)

        ' Collect resource affected by variables
        For Each variable In variables
          ' Try getting resources from model objects only
          For Each resource In Me.Project.BindingManager.GetOutgoingBindingResources(variable)
            resources.Add(resource)
          Next

          ' Add setting from binding view model
          For Each bindingViewModel In Me.Project.BindingManager.GetOutgoingBindingViewModels(variable)
            Dim bindingContainer = bindingViewModel.RootViewModel
            If TypeOf bindingContainer.ModelObject Is AdvancedConfigurableResource Then
              resources.Add(DirectCast(bindingContainer.ModelObject, AdvancedConfigurableResource))
            End If
          Next
        Next

        Return resources

      Finally
        Me.Manager.Logger.Trace("Done gathering resources.")
      End Try
    End Function

    Private Sub CheckForResourceBindingErrors(resources As HashSet(Of AdvancedConfigurableResource))
      Me.Manager.Logger.Trace("Checking for resource binding errors...")

      Dim exceptions = New List(Of Exception)

      For Each resource In resources

        ' The resource's view model, when one exists, is used as the property container instead of
        ' the resource itself.
        Dim resourceViewModel = resource.Project.ViewModelManager.GetViewModelObject(resource, False)
        Dim propertyContainer As IObjectPropertyContainer

        If Not resourceViewModel Is Nothing Then
          propertyContainer = resourceViewModel
        Else
          propertyContainer = resource
        End If

        Dim incommingBindings = ObjectPropertyBindingHelper.GetContainerIncommingBindings(propertyContainer, True)
        ' Any incoming binding whose values are out of sync marks the whole resource as erroneous.
        If incommingBindings.Where(Function(b) Not b.AreValuesInSync).Count <> 0 Then
          Dim errorMessage = $"The configuration of resource '{resource.Name}' contains properties with binding error."
          Me.SyncTask.RunResult.AppendLineToLog($"--> ERROR: {errorMessage}", True)

          Me.Manager.Logger.Error(errorMessage)
          exceptions.Add(New InvalidConfigurationException(errorMessage))
        End If
      Next

      Me.Manager.Logger.Trace("Done checking for resource binding errors.")

      If exceptions.Count <> 0 Then
        Throw New AggregateException(exceptions)
      End If
    End Sub

    Private Sub WriteLiveVariables(liveVariables As List(Of ILiveVariable))
      Me.Manager.Logger.Trace("Writing live variables to device...")

      Dim exceptions = New List(Of Exception)

      ' Each live variable is attempted even after an earlier failure; the original exceptions are
      ' kept for the aggregate.
      For Each liveVariable In liveVariables
        Try
          liveVariable.WriteValueToDevice(Me.Project.DevicePlatform)
        Catch ex As Exception
          Dim errorMessage = $"Failed writing live configuration variable '{DirectCast(liveVariable, Variable).FullName.Value}' value to device."
          Me.SyncTask.RunResult.AppendLineToLog($"--> ERROR: {errorMessage}", True)

          Me.Manager.Logger.Error(errorMessage, ex)
          exceptions.Add(ex)
        End Try
      Next

      Me.Manager.Logger.Trace("Done writing live variables to device.")

      If exceptions.Count <> 0 Then
        Throw New AggregateException(exceptions)
      End If
    End Sub

    Private Sub WriteResources(resources As HashSet(Of AdvancedConfigurableResource))
      Me.Manager.Logger.Trace("Writing resource configurations to device...")

      Dim exceptions = New List(Of Exception)

      ' Each resource is attempted independently, and all failures are reported together after the
      ' loop.
      For Each foundResource In resources
        Try
          ' Configured against the manager's platform, the same platform the cloned project was
          ' retargeted to.
          foundResource.ConfigureDevice(Me.Manager.Platform)
        Catch ex As Exception
          Dim errorMessage = $"Failed to write resource '{foundResource.Name}' configuration to device"
          Me.SyncTask.RunResult.AppendLineToLog($"--> ERROR: {errorMessage}", True)

          Me.Manager.Logger.Error(errorMessage, ex)
          exceptions.Add(ex)
        End Try
      Next

      Me.Manager.Logger.Trace("Done writing resource configurations.")

      If exceptions.Count <> 0 Then
        Throw New AggregateException(exceptions)
      End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
      If Not Me.m_Project Is Nothing Then
        ' The document's project is left alone, and only a clone created by GetPlatformProject is
        ' disposed.
        If Not Me.m_Project Is Me.Manager.Document.Project Then
          Me.m_Project.Dispose()
        End If

        ' Clearing the field makes a second Dispose call do nothing.
        Me.m_Project = Nothing
      End If
    End Sub
#End Region

  End Class

End Namespace
