Imports Braretix.Gpl.Model.Compilation.StackBased
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.Bacnet
Imports System.IO

Imports Braretix.Shared.Tools
Imports Braretix.Shared.Runtime
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Bacnet.Services


Namespace Compilation.Bacnet

    Public Class BacnetOutputSender
        Inherits OutputSender

        ''' <summary>
        ''' Order matters: device and RAM checks come before Halt, and the code is written and
        ''' processed before Restart.
        ''' </summary>
        Protected Overrides Sub InternalSendOutputToDevice(ByVal output As CompilationOutput, ByVal platform As Platforms.Platform, ByVal project As Project)

            ' Rejects unrecognised vendors before anything is read from or written to the device.
            If Not DirectCast(platform, BacnetPlatform).IsVendorIdentifierAllowed() Then
                Throw New InvalidOperationException(My.Resources.Model_Strings.SynchronizationManager_OnSynchronizationStarted_DeviceNotRecognized)
            End If
            'Get the programming File
            ' Validate the actual device hard drive size
            Dim codeMapEntry = DirectCast(DirectCast(platform, BacnetPlatform).DeviceTemplate.GetComponent(GetType(Platforms.Common.DeviceTemplates.MemoryMapComponent)), Platforms.Common.DeviceTemplates.MemoryMapComponent).GetEntry("CompiledCode")

            Dim service = platform.Device.GetService(Of IBacnetService)()
            Dim dbService = platform.Device.GetService(Of IDatabaseBacnetService)()
            Dim codeFile = service.GetObject(Of DeviceFile)(codeMapEntry.FileId)

            If (codeFile Is Nothing) Then
                Throw New NotSupportedException(My.Resources.Model_Strings.NeuronChipOutputSender_InternalSendOutputToDevice_DeviceNotSuported)
            End If


            'Check the gfx stack size issues, and if the code is too large to fit in the device.
            Dim codeRamSize = (DirectCast(platform, BacnetPlatform).DeviceTemplate.GetComponentMaximumQuantity("GfxStackElements"))
            ' RAM usage is compared with the GfxStackElements quantity. The exception carries RAM
            ' figures in its size fields.
            If (output.RamUsage > codeRamSize) Then
                Throw New CompiledCodeTooLargeException(String.Format(My.Resources.Model_Strings.ProjectCodeCompiler_VerifyStackSize_ErrorMessage, output.RamUsage, codeRamSize), output.RamUsage, codeRamSize)
            End If

            ' Program object 1 is halted before the transfer and restarted after it.
            Dim programObject = service.GetObject(Of Program)(1)

            Try
                If dbService IsNot Nothing Then
                    ' The fallback is off for the whole transfer. The Finally block turns it back
                    ' on whatever the outcome.
                    dbService.ReadPropertyFromDatabaseFallbackEnabled = False
                End If
                'Send the code.
                Dim codeBinaryContent As Byte() = DirectCast(output, StackBasedOutput).ByteCode
                ' Six bytes of the entry are not available to the code. For example, a 4096-byte
                ' entry accepts at most 4090 bytes.
                Dim maximumCodeSize = codeMapEntry.TotalLength - 6
                If codeBinaryContent.Length > maximumCodeSize Then
                    ' Thrown before Halt, so the device's program runs on. The exception propagates
                    ' to the caller, and only the fallback flag is restored.
                    Throw New CompiledCodeTooLargeException(String.Format(My.Resources.Model_Strings.General_CompiledCodeTooLarge, codeBinaryContent.Length, maximumCodeSize), codeBinaryContent.Length, maximumCodeSize)
                End If
                programObject.SendProgramChangeRequest(ProgramRequest.Halt)

                Dim traceSource = NLog.LogManager.GetLogger("PlatformTraceSource")
                traceSource.Info(String.Format(My.Resources.Model_Strings.NeuronChipOutputSender_InternalSendOutputToDevice_SendCompiledCode, codeBinaryContent.Length))

                'Send the compiled file content into the device file.
                Dim configurationWriter = DirectCast(platform, BacnetPlatform).ConfigurationWriter
                configurationWriter.WriteFile(codeFile, codeMapEntry.FileOffset, True, codeBinaryContent)
                ' Project information and Restart follow only once the written file has been
                ' processed.
                configurationWriter.WaitForConfigurationToBeProcessed()

                DirectCast(platform, BacnetPlatform).ProjectInformation.UpdateCompilationInformation()
                DirectCast(platform, BacnetPlatform).ProjectInformation.WriteToDevice(project)


                'Start the device by sending the Restart command.
                programObject.SendProgramChangeRequest(ProgramRequest.Restart)
            Catch ex As ProgramChangeFailedException
                ' A failed Halt or Restart is logged with the device's halt description and is
                ' rethrown, so the caller sees the failure.
                Dim descriptionOfHalt = programObject.DescriptionOfHalt
                ErrorManager.LogError(ex, "The device has not been able to run the code. The error was: " + descriptionOfHalt + " Extra information: ")
                Throw
            Finally
                If dbService IsNot Nothing Then
                    dbService.ReadPropertyFromDatabaseFallbackEnabled = True
                End If
            End Try
        End Sub

    End Class
End Namespace
