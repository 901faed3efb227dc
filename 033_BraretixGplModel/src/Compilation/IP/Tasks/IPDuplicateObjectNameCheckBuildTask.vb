' Reports BACnet IP object resources whose names repeat within the project. Run asks the resource
' manager for every BacnetIPObjectResource usage and walks them in the returned order, remembering
' the names already seen. Each later repeat is reported through the compiler at the configured
' severity. Only Critical severity makes the task fail; the default Warning severity just reports.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Shapes.Blocks

Namespace Compilation.IP.Tasks

   Public Class IPDuplicateObjectNameCheckBuildTask
      Inherits BuildTask

#Region " Properties "

      Public ReadOnly Property ErrorSeverity As ErrorSeverity

#End Region ' Properties

#Region " Constructors "

      Public Sub New(ByVal platform As Platform)
         Me.New(platform, ErrorSeverity.Warning)
      End Sub

      Public Sub New(ByVal platform As Platform, ByVal errorSeverity As ErrorSeverity)
         MyBase.New(platform)
         Me.ErrorSeverity = errorSeverity
      End Sub

#End Region ' Constructors

#Region " Public Methods "

      Public Overrides Function Run(project As Project, compiler As IProjectCompiler, masterDocument As IDrawingDocument) As Boolean
         Dim success As Boolean = True

         Dim objectNames As New List(Of String)
         Dim bacnetResources As List(Of ResourceUsageInfo) = project.ResourceManager.GetResources(GetType(BacnetIPObjectResource), True)

         For Each info As ResourceUsageInfo In bacnetResources
            ' Names use the list's default string equality, which is exact and case-sensitive, so
            ' 'AV1' and 'av1' do not clash. The first holder of a name is never reported; with
            ' three resources named 'X', the second and third each get their own error.
            If objectNames.Contains(info.Name) Then
               compiler.GenerateCompilationError(info, Nothing, String.Format("Duplicate object name '{0}' was found: object name should be unique according to the BACnet standard.", info.Name), Me.ErrorSeverity)

               If Me.ErrorSeverity = ErrorSeverity.Critical Then
                  success = False
               End If
            Else
               objectNames.Add(info.Name)
            End If
         Next

         Return success
      End Function

#End Region ' Public Methods

   End Class

End Namespace
