' Sends IP2 output to a device. It first rejects code whose RAM use is above the compiler's limit.
' It then drives an IP2 configuration writer through a fixed sequence: stop the program, analyze
' the code and the configuration, update the configuration, then update the code.
Option Strict On
Option Explicit On

Imports Braretix.Gpl.Model.Platforms

Namespace Compilation.IP2
	Public Class IP2OutputSender
		Inherits OutputSender

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' Sends the <see cref="CompilationOutput"/> to the <see cref="Platform"/>.
		''' </summary>
		''' <param name="output">The <see cref="CompilationOutput"/> to send.</param>
		''' <exception cref="MessageSendFailedException">Error sending the output.</exception>
		''' -----------------------------------------------------------------------------
		Protected Overrides Sub InternalSendOutputToDevice(output As CompilationOutput, platform As Platform, project As Project)
			If output.RamUsage > platform.Compiler.MaximumRamSize Then
				Throw New CompiledCodeTooLargeException(String.Format(My.Resources.Model_Strings.ProjectCodeCompiler_VerifyStackSize_ErrorMessage, output.RamUsage, platform.Compiler.MaximumRamSize), output.RamUsage, platform.Compiler.MaximumRamSize)
			End If

			' Because the cast happens before the Try, an output that is not IP2 fails without the
			' program being stopped or restarted.
			Dim configurationWriter As New Configuration.IP2.Synchronization.IP2ConfigurationWriter(CType(platform, Platforms.IP.IPPlatform), project, CType(output, IP2Output))
			Try
				configurationWriter.StopProgram()
				configurationWriter.AnalyzeProgramCode()
				configurationWriter.AnalyzeConfiguration()
				configurationWriter.UpdateConfiguration()
				configurationWriter.UpdateProgramCode()
			Finally
				' This runs even when a step above throws, so the device program is restarted
				' after a failed update.
				configurationWriter.RestartProgram()
			End Try
		End Sub

	End Class
End Namespace
