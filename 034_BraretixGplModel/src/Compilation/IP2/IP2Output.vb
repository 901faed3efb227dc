' Marks compiled output as IP2; all of its behavior and state come from the IP output.
Option Strict On
Option Explicit On

Namespace Compilation.IP2
	Public Class IP2Output
		Inherits IP.IPOutput

		Public Sub New(document As IDrawingDocument, projectCompiler As IProjectCompiler)
			MyBase.New(document, projectCompiler)
		End Sub

	End Class
End Namespace
