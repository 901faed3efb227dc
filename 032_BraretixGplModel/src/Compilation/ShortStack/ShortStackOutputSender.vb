Imports Braretix.Gpl.Model.Compilation
Imports Braretix.Gpl.Model.Compilation.StackBased
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Gpl.Model.Platforms.ShortStack
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Shared.Runtime
Imports NLog

Namespace Compilation.ShortStack
    Public Class ShortStackOutputSender
        Inherits OutputSender

        ''' <summary>
        ''' CompiledCode memory-map entry gives the target file id and offset; this constant is not
        ''' used for them.
        ''' </summary>
        Private Const CodeFileIndex As Integer = 12

        Protected Overrides Sub InternalSendOutputToDevice(ByVal output As CompilationOutput, ByVal platform As Platform, ByVal project As Project)
            ' Throws InvalidCastException if the platform is not a ShortStackPlatform.
            Dim nsPlatform As ShortStackPlatform = CType(platform, ShortStackPlatform)

            'Get the memory map from the template
            Dim memoryMapComponent As MemoryMapComponent = CType(CType(platform, ShortStackPlatform).DeviceTemplate.GetComponent(GetType(MemoryMapComponent)), MemoryMapComponent)
            ' The entry's TotalLength bounds the byte-code file size checked below.
            Dim memoryMapEntry As MemoryMapEntry = memoryMapComponent.GetEntry("CompiledCode")

            Dim maxAvailableStackSize As Integer = CType(platform, ShortStackPlatform).DeviceTemplate.GetComponentMaximumQuantity("GfxStackElements")
            'try to verify whether the compiled code will be too large
            If output.RamUsage > maxAvailableStackSize Then
                ' The RAM check runs before any device contact, so oversized code fails without
                ' the boot mode being changed.
                Throw New CompiledCodeTooLargeException(String.Format(My.Resources.Model_Strings.ProjectCodeCompiler_VerifyStackSize_ErrorMessage, output.RamUsage, maxAvailableStackSize), output.RamUsage, maxAvailableStackSize)
            End If

            ' ProgramChangeFailedException is logged and rethrown here, so the caller sees the
            ' failure and does not run post-send tasks as successful.
            Try
                Dim codeToSend As New FileTransfer
                codeToSend.FileIndex = memoryMapEntry.FileId
                codeToSend.StartPosition = memoryMapEntry.FileOffset
                ' Throws InvalidCastException if the output is not a StackBasedOutput.
                codeToSend.Data = CType(output, StackBasedOutput).ByteCode

                Dim trace As Logger = LogManager.GetLogger("PlatformTraceSource")
                trace.Info(String.Format(My.Resources.Model_Strings.NeuronChipOutputSender_InternalSendOutputToDevice_SendCompiledCode, codeToSend.DataLength))

                ' For example, a TotalLength of 1024 leaves 1018 bytes for byte code.
                Dim maxAvailableFileSize As Integer = memoryMapEntry.TotalLength - 6 'no need to check that => 6 is the CRC-16 data size.

                ' This check runs before PrepareDownload, so a too-large file is rejected with the
                ' device's program still running.
                If codeToSend.DataLength > maxAvailableFileSize Then
                    Throw New CompiledCodeTooLargeException(String.Format(My.Resources.Model_Strings.General_CompiledCodeTooLarge, codeToSend.DataLength, maxAvailableFileSize), codeToSend.DataLength, maxAvailableFileSize)
                Else
                    'Before trying to change the code in the device we have to change the boot mode of the node
                    nsPlatform.SendProgramChangeRequest(ObjectRequest.PrepareDownload)
                    'Send the compiled code file to the device.
                    platform.Device.GetService(Of ILonService)().WriteFtpFile(codeToSend)
                    'Reset project information:
                    nsPlatform.ProjectInformation.UpdateCompilationInformation()
                    ' Project information is written after the code file and before
                    ' CommitDownload, so it matches the code that gets launched.
                    nsPlatform.ProjectInformation.WriteToDevice(project)
                End If

                'Launch the code
                nsPlatform.SendProgramChangeRequest(ObjectRequest.CommitDownload)
            Catch ex As ProgramChangeFailedException
                ErrorManager.LogError(ex, "The device has not been able to run the code. The error was: ")
                Throw
            Catch ex As Exception
                ' Rethrows with the original stack trace.
                Throw
            End Try
        End Sub

        ''' <summary>
        ''' Reads back the same file index, offset and length that were written.
        ''' </summary>
        Private Sub VerifyOutputSent(ByVal codeSent As FileTransfer, ByVal platform As Platform)
            Dim dataToVerify As New FileTransfer
            dataToVerify.FileIndex = codeSent.FileIndex
            dataToVerify.StartPosition = codeSent.StartPosition
            dataToVerify.Data = CType(codeSent.Data.Clone, Byte())
            dataToVerify.ReadBufferLength = codeSent.Data.Length

            platform.Device.GetService(Of ILonService).ReadFtpFile(dataToVerify)

            For i As Integer = 0 To dataToVerify.ReadBufferLength
                If dataToVerify.Data(i) <> codeSent.Data(i) Then
                    Exit For
                End If
            Next
        End Sub

    End Class
End Namespace
