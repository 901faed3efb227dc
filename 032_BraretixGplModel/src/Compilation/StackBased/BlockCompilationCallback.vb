' Signature of a routine that receives the compiler, a node, the generation mode flags and a port.
Namespace Compilation.StackBased
Public Delegate Sub BlockCompilationCallback(compiler As StackBasedCodeCompiler, node As CompilationNode, generationMode As InstructionGenerationMode, port As Shapes.Blocks.IPort)
End Namespace
