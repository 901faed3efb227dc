' Signature of a routine that receives the compiler and one block and returns nothing.
Imports Braretix.Gpl.Model.Shapes.Blocks

Namespace Compilation.StackBased
Public Delegate Sub BlockConnectionVerificationCallback(compiler As StackBasedCodeCompiler, block As Block)
End Namespace
