Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Compilation
Imports Braretix.Gpl.Model.Shapes.Blocks

Namespace Compilation.Bacnet.Tasks
    Public Class DuplicateObjectNameCheckBuildTask
        Inherits BuildTask
#Region "Constructors"

        ''' <summary>
        ''' Initializes a new instance of the DuplicateObjectNameCheckBuildTask class.
        ''' </summary>
        ''' <param name="platform"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal platform As Platform)
            MyBase.New(platform)
        End Sub

#End Region

#Region "Public Functions"
        ''' <summary>
        ''' Reports a warning for every BACnet object whose name is already used by another object.
        ''' </summary>
        ''' <param name="project"></param>
        ''' <param name="compiler"></param>
        ''' <param name="masterDocument"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function Run(ByVal project As Project, ByVal compiler As IProjectCompiler, ByVal masterDocument As IDrawingDocument) As Boolean
            ' Contains uses ordinal, case-sensitive string equality, so names that differ only in
            ' case are not reported.
            Dim objectNames As New List(Of String)()
            Dim objectResources As List(Of ResourceUsageInfo) = project.ResourceManager.GetResources(GetType(Configuration.Bacnet.BacnetObjectResource))

            For Each objectResource As ResourceUsageInfo In objectResources
                ' The first occurrence is kept without a warning, and each later repeat gets its
                ' own warning. For example, three objects named alike give two warnings.
                If objectNames.Contains(objectResource.Name) Then
                    ' Warning severity does not block CanSendOutputToDevice.
                    compiler.GenerateCompilationError(objectResource, CType(Nothing, IPort), String.Format("Duplicate object name '{0}' was found: object name should be unique according to the BACnet standard.", objectResource.Name), ErrorSeverity.Warning)
                Else
                    objectNames.Add(objectResource.Name)
                End If
            Next

            ' Always True, so duplicates never stop the build.
            Return True
        End Function

#End Region
    End Class
End Namespace
