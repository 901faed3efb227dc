' Checks every shape in the project against the platform and against limited resource ranges,
' reporting critical errors through the compiler kept by Run. Each shape first goes through the
' platform's requirement check, then unknown blocks are reported as missing types, and last, self
' resource managing shapes have their enabled limited resource properties range checked. Run
' combines the per-shape results, so one failing shape makes it return False while every shape is
' still checked.
Imports NLog
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Platforms

Namespace Compilation.Tasks
  Public Class ShapeRequirementsBuildTask
    Inherits BuildTask

    Private m_Compiler As IProjectCompiler

    Public Sub New(ByVal platform As Platforms.Platform)
      MyBase.New(platform)
    End Sub

    Public Overrides Function Run(ByVal project As Project, ByVal compiler As IProjectCompiler, ByVal masterDocument As IDrawingDocument) As Boolean
      Dim log As ILogger = LogManager.GetLogger("PlatformTraceSource")
      log.Info(My.Resources.Model_Strings.ShapeRequirementsBuildTask_Run_Validating)
      Me.m_Compiler = compiler
      Dim allShapes As List(Of Shapes.Shape) = project.GetShapesOfType(GetType(Shapes.Shape))
      Dim result As Boolean = True
      For Each shape As Shapes.Shape In allShapes
        ' Unlike AndAlso, And keeps calling VerifyBlockRequirements after the first failure, so
        ' every shape gets its errors reported.
        result = result And VerifyBlockRequirements(shape)
      Next
      log.Info("Validation done.")
      Return result
    End Function

    Private Function VerifyBlockRequirements(ByVal shape As Shapes.Shape) As Boolean
      Try
        Platform.VerifyRequirementsForShape(shape)
      Catch ex As PlatformException
        m_Compiler.GenerateCompilationError(shape, Nothing, ex.Message, ErrorSeverity.Critical)
        Return False
      End Try

      ' Unknown blocks always fail; the message depends on whether reference info exists and
      ' whether it names a missing dependency assembly.
      If TypeOf shape Is UnknownBlock Then
        Dim unknownBlock As UnknownBlock = DirectCast(shape, UnknownBlock)

        If unknownBlock.ReferenceInfo Is Nothing Then
          m_Compiler.GenerateCompilationError(shape, Nothing, "Unable to find the toolbox which contains the object """ & unknownBlock.Name & """.", ErrorSeverity.Critical)
        Else
          If Not String.IsNullOrEmpty(unknownBlock.ReferenceInfo.MissingReferenceAssemblyName) Then
            m_Compiler.GenerateCompilationError(shape, Nothing, "Unable to find the toolbox dependency """ & unknownBlock.ReferenceInfo.MissingReferenceAssemblyName & """ for the object type """ & unknownBlock.ReferenceInfo.TypeName & """ in toolbox """ & unknownBlock.ReferenceInfo.AssemblyName & """.", ErrorSeverity.Critical)
          Else
            m_Compiler.GenerateCompilationError(shape, Nothing, "Unable to find object type """ & unknownBlock.ReferenceInfo.TypeName & """ in toolbox """ & unknownBlock.ReferenceInfo.AssemblyName & """.", ErrorSeverity.Critical)
          End If
        End If

        Return False
      End If

      Dim result As Boolean = True
      ' Shapes that do not implement ISelfResourceManageable skip the property checks and return
      ' True.
      If TypeOf shape Is ISelfResourceManageable Then
        For Each shapeProperty As ShapeProperty In shape.Properties
          Dim lrp As LimitedResourceProperty = TryCast(shapeProperty, LimitedResourceProperty)
          If lrp IsNot Nothing AndAlso lrp.Enabled Then
            ' A negative Index together with AutoAssign is reported as invalid, and the range
            ' check below is skipped.
            If (lrp.Index < 0 AndAlso lrp.AutoAssign) Then
              m_Compiler.GenerateCompilationError(shape, Nothing, String.Format(My.Resources.Model_Strings.ShapeRequirementsBuildTask_VerifyBlockRequirements_InvalidPropertyIndex, shape.Name, lrp.Name), ErrorSeverity.Critical)
              result = False
            Else
              ' Example with a platform range of 1 to 8: ResourceIndex 0 and 9 fail, while 5
              ' passes.
              Dim minResourceIndex As Integer = Platform.GetResourceMinimumIndex(lrp.ResourceType)
              Dim maxResourceIndex As Integer = Platform.GetResourceMaximumIndex(lrp.ResourceType)
              Dim maximumNumberOfResource As Integer = Platform.GetMaximumNumberOfResource(lrp.ResourceType)
              ' Both bounds are tested; -1 means no resource is held and is not checked. The message
              ' reports the platform's maximum number of resources, not the maximum index.
              If (lrp.ResourceIndex >= 0 AndAlso lrp.ResourceIndex < minResourceIndex) OrElse lrp.ResourceIndex > maxResourceIndex Then
                Dim resourceString As String = ResourceManager.GetResourceDisplayName(lrp.ResourceType)
                m_Compiler.GenerateCompilationError(shape, Nothing, String.Format(My.Resources.Model_Strings.ShapeRequirementsBuildTask_VerifyBlockRequirements_MaxInstancesSupported, maximumNumberOfResource, resourceString), ErrorSeverity.Critical)
                result = False
              End If
            End If
          End If
        Next
      End If

      Return result
    End Function

  End Class
End Namespace
