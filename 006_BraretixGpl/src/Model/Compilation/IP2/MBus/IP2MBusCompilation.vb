' Specializes M-Bus compilation for the IP2 platform. Device code generation is handed entirely to
' the base class, so IP2 devices are compiled the same way as generic IP M-Bus devices.
Imports Braretix.Gpl.Model.Compilation.StackBased

Namespace Model.Compilation.IP2.MBus
Public Class IP2MBusCompilation
    Inherits IP.MBus.MBusCompilation
  
#Region "Construction"
  Public Sub New()
    MyBase.New()
  End Sub

#End Region

#Region "Implementation Details"

  ''' <summary>
  ''' Passes every argument unchanged to the base implementation and adds no IP2-specific
  ''' instructions.
  ''' </summary>
  Protected Overrides Sub GenerateMBusDevice(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As Shapes.Blocks.IPort)
    MyBase.GenerateMBusDevice(compiler, node, generationMode, port)

    'Nothing to do
  End Sub
#End Region
End Class
End Namespace
