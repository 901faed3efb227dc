' Compiles projects for the IP2 platform by reusing the IP project compiler and overriding its
' three factory methods, so that the compilation handler, the composite-block compiler and the
' output object are all IP2 versions.
Option Strict On
Option Explicit On

Imports Braretix.Gpl.Model.Compilation.IP2
Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Gpl.Model.Platforms.IP

Namespace Compilation.IP2
	Public Class IP2ProjectCodeCompiler
		Inherits IP.IPProjectCodeCompiler

		Public Sub New(platform As IP2Platform)
			MyBase.New(platform)
		End Sub

		Protected Overrides Function CreateCompilationHandler() As Compilation.IP.IPCompilation
			' The handler gets this compiler, so it can reach back to it.
			Return New IP2Compilation(Me)
		End Function

		Protected Overrides Function CreateCompositeBlockCodeCompiler() As Compilation.StackBased.StackBasedCompositeBlockCodeCompiler
			' CType throws InvalidCastException if Platform is not an IPPlatform.
			Return New IP2CompositeBlockCodeCompiler(CType(Platform, Platforms.IP.IPPlatform))
		End Function

		Protected Overrides Function CreateCompilationOutput(document As IDrawingDocument) As StackBased.StackBasedOutput
			' Passes itself as the project compiler, which the composite-block compiler does not
			' do.
			Return New IP2Output(document, Me)
		End Function

	End Class
End Namespace
