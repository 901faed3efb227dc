' Specializes the IP composite-block compiler for IP2 by overriding its factory hooks, so the
' compilation handler, any nested composite-block compiler and the output object are all IP2 types
' built on the same platform.
Option Strict On
Option Explicit On

Namespace Compilation.IP2
	Public Class IP2CompositeBlockCodeCompiler
		Inherits IP.IPCompositeBlockCodeCompiler

		Public Sub New(platform As Platforms.IP.IPPlatform)
			MyBase.New(platform)
		End Sub

		Protected Overrides Function CreateCompilationHandler() As Compilation.IP.IPCompilation
			Return New IP2Compilation(Me)
		End Function

		Protected Overrides Function CreateCompositeBlockCodeCompiler() As Compilation.StackBased.StackBasedCompositeBlockCodeCompiler
			Return New IP2CompositeBlockCodeCompiler(CType(Platform, Platforms.IP.IPPlatform))
		End Function

		Protected Overrides Function CreateCompilationOutput(document As IDrawingDocument) As Compilation.StackBased.StackBasedOutput
			Return New IP2Output(document, Nothing)
		End Function

	End Class
End Namespace
