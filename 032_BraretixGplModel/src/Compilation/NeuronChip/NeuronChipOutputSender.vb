Imports NLog
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.NeuronChip
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Drf

Namespace Compilation.NeuronChip
    ''' <summary>
    ''' Sends compiled byte code to a NeuronChip device through a free program object, then updates
    ''' the stored project information.
    ''' </summary>
    Public Class NeuronChipOutputSender
        Inherits OutputSender

        ''' <summary>
        ''' Compiled code always goes to file index 12.
        ''' </summary>
        Private Const CodeFileIndex As Integer = 12

        Public Sub New()

        End Sub

        Protected Overrides Sub InternalSendOutputToDevice(ByVal output As CompilationOutput, ByVal platform As Platform, ByVal project As Project)
            ' Prepare the object.
            Dim program As ILonMarkObject = CType(platform, NeuronChipPlatform).GetFreeProgObject()
            Dim fileTransfer As FileTransfer

            ' Without a free program object the device cannot take code, so nothing is sent.
            If program Is Nothing Then
                Throw New NotSupportedException(My.Resources.Model_Strings.NeuronChipOutputSender_InternalSendOutputToDevice_DeviceNotSuported)
            End If

            ' The RAM limit of 200 is checked before anything is sent to the device.
            If output.RamUsage > 200 Then
                Throw New CompiledCodeTooLargeException(String.Format(My.Resources.Model_Strings.ProjectCodeCompiler_VerifyStackSize_ErrorMessage, output.RamUsage, 200), output.RamUsage, 200)
            End If

            Try
                ' Prepare the fileTransfer object with the compiled code.
                fileTransfer = New FileTransfer
                fileTransfer.FileIndex = CodeFileIndex
                ' The output must be a StackBasedOutput, or this cast throws.
                fileTransfer.Data = CType(output, Braretix.Gpl.Model.Compilation.StackBased.StackBasedOutput).ByteCode
                LogManager.GetLogger("PlatformTraceSource").Info(String.Format(My.Resources.Model_Strings.NeuronChipOutputSender_InternalSendOutputToDevice_SendCompiledCode, fileTransfer.DataLength))

                ' The 12282-byte limit is checked before the offline request is sent. A throw here
                ' means the program object is left as it was and the file is never written.
                If fileTransfer.DataLength > 12282 Then
                    Throw New CompiledCodeTooLargeException(String.Format(My.Resources.Model_Strings.General_CompiledCodeTooLarge, fileTransfer.DataLength, 12282), fileTransfer.DataLength, 12282)
                End If
                ' Prepare the object for update and send the code.
                program.SendRequest(ObjectRequest.OfflineForDownload)
                CType(platform.Device, LonDevice).WriteFtpFile(fileTransfer)

                ' Update the object now.
                CType(platform, NeuronChipPlatform).ResetProgramObject()
                ' Project information is refreshed and written only after the code file write has
                ' returned.
                CType(platform, NeuronChipPlatform).ProjectInformation.UpdateCompilationInformation()
                CType(platform, NeuronChipPlatform).ProjectInformation.WriteToDevice(project)
            Catch ex As Exception
                Throw
            End Try

        End Sub
    End Class
End Namespace
