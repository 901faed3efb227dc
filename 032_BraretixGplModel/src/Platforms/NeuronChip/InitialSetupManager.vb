' Prepares a NeuronChip device for GPL use through the Device's ReadFtpFile and WriteFtpFile
' calls, and checks whether that preparation has been done. IsDeviceReadyForGpl reads the start of
' file 13 and compares it with the eight-byte GplSignature. SetupDeviceForGpl runs the private
' steps in a fixed order: it zeroes three bytes in file 13, zeroes file 12, writes the embedded
' flash pages, writes the signature and then resets the device. The signature goes in last, so an
' exception in any earlier step leaves it unwritten and the readiness check keeps returning False.
Imports Braretix.Network.Data.Lon
Imports NLog

Namespace Platforms.NeuronChip
    Friend Class InitialSetupManager
        ''' <summary>
        ''' The length of this marker sets how many bytes the readiness check reads and the size of
        ''' the block that WriteGplSignature writes.
        ''' </summary>
        Private GplSignature As Byte() = {&HAA, &H55, &HAA, &H55, &HAA, &H55, &HAA, &H55}

        Private FlashPagesResourceName As String = "Braretix.Gpl.Model.Flash_File{0}.bin"

        ''' <summary>
        ''' Supplies the Device that every transfer goes through, and the IsVav flag that decides
        ''' whether page 16 is loaded.
        ''' </summary>
        Private m_Platform As NeuronChipPlatform

        Public Sub New(platform As NeuronChipPlatform)
            m_Platform = platform
        End Sub

        ''' <summary>
        ''' Returns False at the first byte that differs. No StartPosition is set here or in
        ''' WriteGplSignature, so both use FileTransfer's default start position and compare the
        ''' same bytes.
        ''' </summary>
        Public Function IsDeviceReadyForGpl() As Boolean
            Dim requestInputs As New FileTransfer
            requestInputs.FileIndex = 13
            requestInputs.ReadBufferLength = GplSignature.Length

            m_Platform.Device.ReadFtpFile(requestInputs)
            For i As Integer = 0 To GplSignature.Length - 1
                If requestInputs.Data(i) <> GplSignature(i) Then
                    Return False
                End If
            Next
            Return True
        End Function

        Public Sub SetupDeviceForGpl()
            DeleteGen2Signature()
            SetCodeSizeToZero()
            LoadDefaultFiles()
            WriteGplSignature()
            LogManager.GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.InitialSetupManager_SetupDeviceForGpl_Reset)
            ' The reset comes after every write, so the device restarts with all the new files in
            ' place.
            m_Platform.Device.Reset()
        End Sub

        Private Sub DeleteGen2Signature()
            LogManager.GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.InitialSetupManager_DeleteGen2Signature_Delete)
            Dim requestInputs As New FileTransfer
            requestInputs.FileIndex = 13
            requestInputs.StartPosition = 12160 'address of the first byte, static &H2F80
            ' New Byte(2) gives three zero bytes, so this overwrites three bytes starting at that
            ' address.
            requestInputs.Data = New Byte(2) {}
            m_Platform.Device.WriteFtpFile(requestInputs)
        End Sub

        Private Sub SetCodeSizeToZero()
            LogManager.GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.InitialSetupManager_SetCodeSizeToZero_Reset)
            Dim requestInput As New FileTransfer
            requestInput.FileIndex = 12
            ' Two zero bytes are written at the default start position of file 12.
            requestInput.Data = New Byte(1) {}
            m_Platform.Device.WriteFtpFile(requestInput)
        End Sub

        Private Sub LoadDefaultFiles()
            ' Of indexes 3 to 16, pages 3 to 11 and page 15 are always written (ten files), and
            ' page 16 only on VAV platforms. Files 12 and 13 are handled by the other setup steps,
            ' and this class never writes file 14.
            For i As Integer = 3 To 16
                Select Case i
                    Case 3, 4, 5, 6, 7, 8, 9, 10, 11, 15
                        WriteFlashPage(i)
                    Case 16
                        If m_Platform.IsVav Then
                            WriteFlashPage(i)
                        End If
                End Select
            Next i
        End Sub

        Private Sub WriteFlashPage(page As Integer)
            LogManager.GetLogger("PlatformTraceSource").Info(String.Format(My.Resources.Model_Strings.InitialSetupManager_WriteFlashPage_Write, page))
            Dim flashData As Byte()

            ' The page number picks both the resource and the target file index, so page 5 loads
            ' "Braretix.Gpl.Model.Flash_File5.bin" into file 5. A missing resource gives Nothing,
            ' and the Length call then throws.
            Using fileStream As IO.Stream = System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream(String.Format(FlashPagesResourceName, page))
                ' The upper bound is Length - 1, so the array holds exactly Length bytes. CInt
                ' throws if the stream is longer than an Integer allows.
                flashData = New Byte(CInt(fileStream.Length - 1)) {}
                fileStream.Read(flashData, 0, flashData.Length)
                Dim file As New FileTransfer
                file.Data = flashData
                file.FileIndex = page

                m_Platform.Device.WriteFtpFile(file)
            End Using
        End Sub

        Private Sub WriteGplSignature()
            LogManager.GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.InitialSetupManager_WriteGplSignature_Write)

            Dim ftpFile As New FileTransfer
            ftpFile.FileIndex = 13

            ' An upper bound of Length + 3 gives 12 bytes: bytes 0 to 7 carry the signature and
            ' bytes 8 to 11 are zero.
            Dim finalSignature As Byte() = New Byte(GplSignature.Length + 3) {}
            Array.Copy(GplSignature, finalSignature, GplSignature.Length)
            finalSignature(finalSignature.Length - 4) = 0
            finalSignature(finalSignature.Length - 3) = 0
            finalSignature(finalSignature.Length - 2) = 0
            finalSignature(finalSignature.Length - 1) = 0
            ftpFile.Data = finalSignature

            m_Platform.Device.WriteFtpFile(ftpFile)
        End Sub
    End Class
End Namespace
