Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Configuration

Namespace Compilation
   ''' ============================================================
   ''' <summary>
   ''' The IProjectCompiler interface defines an application project
   ''' compilator. It is used to generate the executable code from 
   ''' the solution tree.
   ''' </summary>
   ''' ============================================================
   Public Interface IProjectCompiler
      ''' ----------------------------------------------------------------------
      ''' <summary>
      ''' Gets the compilation parameters
      ''' </summary>
      ''' ----------------------------------------------------------------------
      ReadOnly Property Parameters() As CompilationParameters

      ''' ----------------------------------------------------------------------
      ''' <summary>
      ''' Gets the compilation output
      ''' </summary>
      ''' ----------------------------------------------------------------------
      ReadOnly Property Output() As CompilationOutput

      ''' ----------------------------------------------------------------------
      ''' <summary>
      ''' Defines if the compiler should generate debug messages
      ''' </summary>
      ''' ----------------------------------------------------------------------
      Property GenerateDebugMessages() As Boolean

      ''' ----------------------------------------------------------------------
      ''' <summary>
      ''' A collection of add-ons which are run before build tasks
      ''' </summary>
      ''' ----------------------------------------------------------------------
      ReadOnly Property PreBuildTasks() As List(Of BuildTask)

      ''' ----------------------------------------------------------------------
      ''' <summary>
      ''' A collection of add-ons which are run after build tasks
      ''' </summary>
      ''' ----------------------------------------------------------------------
      ReadOnly Property PostBuildTasks() As List(Of PostBuildTask)

      ''' ----------------------------------------------------------------------
      ''' <summary>
      ''' Gets the maximum amount of RAM for the targeted device
      ''' </summary>
      ''' ----------------------------------------------------------------------
      ReadOnly Property MaximumRamSize() As Integer

      ''' ----------------------------------------------------------------------
      ''' <summary>
      ''' Gets the maximum amount of code space for the targeted device
      ''' </summary>
      ''' ----------------------------------------------------------------------
      ReadOnly Property MaximumCodeSize() As Integer

      ''' ----------------------------------------------------------------------
      ''' <summary>
      ''' Compiles the given project using the default parameters.
      ''' </summary>
      ''' <param name="project">
      ''' The project to be compiled
      ''' </param>
      ''' ----------------------------------------------------------------------
      Sub CompileProject(ByVal project As Project)

      ''' ----------------------------------------------------------------------
      ''' <summary>
      ''' Compiles the given project 
      ''' </summary>
      ''' <param name="project">
      ''' The project to be compiled
      ''' </param>
      ''' <param name="parameters">
      ''' The compilation parameters
      ''' </param>
      ''' ----------------------------------------------------------------------
      Sub CompileProject(ByVal project As Project, ByVal parameters As CompilationParameters)

      ''' ----------------------------------------------------------------------
      ''' <summary>
      ''' Compiles the given document (all the tree is always compiled)
      ''' </summary>
      ''' <param name="document">
      ''' The document to be compiled
      ''' </param>
      ''' <param name="platform">
      ''' The platform to use
      ''' </param>
      ''' ----------------------------------------------------------------------
      Sub CompileDocument(ByVal document As IDrawingDocument, _
                          ByVal platform As Platform)

      ''' ----------------------------------------------------------------------
      ''' <summary>
      ''' Generate an error relative to the specified block and port
      ''' </summary>
      ''' <param name="block">The block containing the error</param>
      ''' <param name="port">The input or output port containing the error</param>
      ''' <param name="message">The error message</param>
      ''' <param name="severity">The severity level of the error</param>
      ''' <remarks>Used by block definitions to generate error messages during the
      ''' code generation phase</remarks>
      ''' ----------------------------------------------------------------------
      Sub GenerateCompilationError(ByVal block As Block, ByVal port As IPort, ByVal message As String, ByVal severity As ErrorSeverity)

      ''' ----------------------------------------------------------------------
      ''' <summary>
      ''' Generate an error relative to the specified resource and port
      ''' </summary>
      ''' <param name="resource">The resource containing the error</param>
      ''' <param name="port">The input or output port containing the error</param>
      ''' <param name="message">The error message</param>
      ''' <param name="severity">The severity level of the error</param>
      ''' <remarks>Used by resource definitions to generate error messages during the
      ''' code generation phase</remarks>
      ''' ----------------------------------------------------------------------
      Sub GenerateCompilationError(ByVal resource As ResourceUsageInfo, ByVal port As IPort, ByVal message As String, ByVal severity As ErrorSeverity)
   End Interface
End Namespace
