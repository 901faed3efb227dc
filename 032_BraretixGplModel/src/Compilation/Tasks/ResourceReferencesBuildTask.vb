' Collects, from all used resources that refer to other resources, which contexts bind to each
' referred resource, and warns when more than one context binds to the same one.
' GatherReferredResources merges every referrer's report into one dictionary, and Run walks that
' result. Only warnings are raised, and Run always returns True.
Imports Braretix.Gpl.Model.Configuration
Imports NLog

Namespace Compilation.Tasks
  Public Class ResourceReferencesBuildTask
    Inherits BuildTask

    Public Sub New(ByVal platform As Platforms.Platform)
      MyBase.New(platform)
    End Sub

    Public Overrides Function Run(ByVal project As Project, ByVal compiler As IProjectCompiler, ByVal masterDocument As IDrawingDocument) As Boolean
      Dim log As ILogger = LogManager.GetLogger("PlatformTraceSource")

      log.Info("Validating resource references...")

      Dim reports As Dictionary(Of ResourceUsageInfo, List(Of IResourceBasedContext)) = GatherReferredResources(project)
      For Each report As KeyValuePair(Of ResourceUsageInfo, List(Of IResourceBasedContext)) In reports
        ' With two contexts bound to one resource, two warnings are raised, each on that context's
        ' own resource.
        If report.Value.Count > 1 Then
          For Each context As IResourceBasedContext In report.Value
            Dim message As String = String.Format("Multiple bindings to '{0}' detected from {1}", report.Key.Name, context.ToString())
            compiler.GenerateCompilationError(context.Resource, Nothing, message, ErrorSeverity.Warning)
          Next
        End If
      Next

      log.Info("Validation done.")
      Return True
    End Function

    Public Function GatherReferredResources(ByVal project As Project) As Dictionary(Of ResourceUsageInfo, List(Of IResourceBasedContext))
      Dim reports As New Dictionary(Of ResourceUsageInfo, List(Of IResourceBasedContext))
      For Each resourceReferrer As IResourcesReferrer In project.ResourceManager.UsedResources.OfType(Of IResourcesReferrer)()
        For Each report As KeyValuePair(Of ResourceUsageInfo, List(Of IResourceBasedContext)) In resourceReferrer.GetReferredResources()
          Dim consumers As List(Of IResourceBasedContext) = Nothing
          ' Lists for the same key from different referrers are concatenated, so bindings from
          ' several referrers add up; keys are matched by the equality of ResourceUsageInfo.
          If Not reports.TryGetValue(report.Key, consumers) Then
            consumers = New List(Of IResourceBasedContext)
            reports.Add(report.Key, consumers)
          End If
          consumers.AddRange(report.Value)
        Next
      Next
      Return reports
    End Function

  End Class
End Namespace
