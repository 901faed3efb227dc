' Asks every configurable resource in the project to validate its configuration against the device
' platform and turns each failure into a compilation error. Device requirements may first be
' reset, then validation runs inside an identity resolution cache scope. Errors go through the
' compiler stored by Run, so the GenerateCompilationError helpers only work after Run has set it.
' Run always returns True, leaving failures to the reported errors.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Shared.Identity
Imports NLog

Namespace Compilation.Tasks
  Public Class ConfigurationValidationBuildTask
    Inherits BuildTask
    Private m_Compiler As IProjectCompiler

    Public Sub New(ByVal platform As Platforms.Platform)
      MyBase.New(platform)
    End Sub

    Public Overrides Function Run(ByVal project As Project, ByVal compiler As IProjectCompiler, ByVal masterDocument As IDrawingDocument) As Boolean
      Dim log As ILogger = LogManager.GetLogger("PlatformTraceSource")
      log.Info(My.Resources.Model_Strings.ConfigurationValidationBuildTask_Run_Validating)
      Me.m_Compiler = compiler
      ' The reset runs only when the platform has a requirement manager and the
      ' ResetDeviceRequirements parameter, read with True as its fallback argument, evaluates to
      ' True.
      If project.DevicePlatform.DeviceRequirementManager IsNot Nothing AndAlso CBool(m_Compiler.Parameters.GetParameterValue("ResetDeviceRequirements", True)) Then
        project.DevicePlatform.DeviceRequirementManager.ResetRequirements()
      End If

      ' A fresh cache is injected for the whole loop and disposed at End Using.
      Using New IdentityResolutionCacheInjectionScope(New IdentityResolutionCache())
        Dim res As ResourceUsageInfo = Nothing
        ' ToArray takes a snapshot of the used resources before any of them is validated.
        For Each res In project.ResourceManager.UsedResources.ToArray()
          If TypeOf (res) Is ConfigurableResource Then
            Try
              CType(res, ConfigurableResource).ValidateConfiguration(project.DevicePlatform)
            Catch ex As Exception
              LogManager.GetLogger("Model.Configuration").Trace(ex.Message, ex)
              ' Any exception counts as Critical unless it is an InvalidConfigurationException
              ' carrying its own severity.
              Dim severity As ErrorSeverity = ErrorSeverity.Critical
              If TypeOf (ex) Is InvalidConfigurationException Then : severity = CType(ex, InvalidConfigurationException).ExceptionSeverity : End If
              ' A resource with no users gets the error on itself; otherwise one error is raised
              ' per user that is a Block, and users of other types get none.
              If res.ResourceUsers.Count = 0 Then
                Me.GenerateCompilationError(res, Nothing, ex.Message, severity)
              Else
                Dim user As ResourceUserInfo
                For Each user In res.ResourceUsers
                  If TypeOf (user.User) Is Block Then
                    Me.GenerateCompilationError(CType(user.User, Block), Nothing, ex.Message, severity)
                  End If
                Next
              End If
            End Try
          End If
        Next
      End Using

      log.Info("Validation done.")
      Return True
    End Function

    Protected Overloads Sub GenerateCompilationError(ByVal block As Block, ByVal port As IPort, ByVal message As String, ByVal severity As ErrorSeverity)
      Me.m_Compiler.GenerateCompilationError(block, port, message, severity)
    End Sub

    Protected Overloads Sub GenerateCompilationError(ByVal resource As ResourceUsageInfo, ByVal port As IPort, ByVal message As String, ByVal severity As ErrorSeverity)
      Me.m_Compiler.GenerateCompilationError(resource, port, message, severity)
    End Sub

  End Class
End Namespace
