' Reports a critical error on every block that uses a persistent value resource when the platform
' does not support that resource type; with support present it does nothing. Run always returns
' True.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Shapes.Blocks

Namespace Compilation.Tasks
  Public Class PersistenceCheckBuildTask
    Inherits BuildTask

    Public Sub New(ByVal platform As Platforms.Platform)
      MyBase.New(platform)
    End Sub

    Public Overrides Function Run(ByVal project As Project, ByVal compiler As IProjectCompiler, ByVal masterDocument As IDrawingDocument) As Boolean
      If Not Me.Platform.IsResourceSupported(GetType(PersistentValueResource)) Then
        Dim resources As List(Of ResourceUsageInfo) = project.ResourceManager.GetResources(GetType(PersistentValueResource))
        For Each resource As ResourceUsageInfo In resources
          For Each user As ResourceUserInfo In resource.ResourceUsers
            ' Only Block users are reported; users of other types are skipped.
            If TypeOf user.User Is Block Then
              compiler.GenerateCompilationError(DirectCast(user.User, Block), Nothing, "Persistance cannot be used on this block since the device doesn't support it.", ErrorSeverity.Critical)
            End If
          Next
        Next
      End If
      Return True
    End Function
  End Class
End Namespace
