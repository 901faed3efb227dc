Imports Braretix.Network.Data.Services
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports System.IO
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Shared.Encryption
Imports Braretix.Shared.Tools
Imports Braretix.Network.Data

Namespace Platforms.Bacnet

    ''' <summary>
    ''' Parses and checks a firmware file when constructed. Layout by offset: 0-6 creation date
    ''' (UInt16 year, then month, day, hour, minute, second), 7-14 model type, 15-20 version, 21-24
    ''' size word, then the firmware from 25, then a 4-byte CRC. Any failed check throws
    ''' FirmwareValidationException, so every constructed instance has passed all checks.
    ''' </summary>
    Public Class FirmwareFile

#Region " Private Constants "
        ''' <summary>
        ''' Location where the creation date is
        ''' </summary>
        Private Const SeekCreationDate As Int32 = 0

        ''' <summary>
        ''' Location where the model type is
        ''' </summary>
        Private Const SeekModelType As Int32 = 7

        ''' <summary>
        ''' Location where the version is
        ''' </summary>
        Private Const SeekVersion As Int32 = 15

        ''' <summary>
        ''' Location where the firmware size is
        ''' </summary>
        Private Const SeekFirmwareSize As Int32 = 21
        ''' <summary>
        ''' Location where the firmware data starts
        ''' </summary>
        Private Const SeekFirmware As Int32 = 25

        ''' <summary>
        ''' File extension
        ''' </summary>
        Private Const FileExtension As String = "dff"

#End Region 'Private constants

#Region " Private Members "
        ''' <summary>
        ''' Holds the fileinfo of the file to be used
        ''' </summary>
        Private m_FileInfo As System.IO.FileInfo

        ''' <summary>
        ''' Holds the crc calculator
        ''' </summary>
        Private m_Crc As CRC32

        ''' <summary>
        ''' Holds the model type
        ''' </summary>
        Private m_ModelType As String

        ''' <summary>
        ''' Holds the model template
        ''' </summary>
        Private m_ModelTemplate As DeviceTemplate

        ''' <summary>
        ''' Holds the firmware upgrade component
        ''' </summary>
        Private m_FirmwareUpgradeComponent As FirmwareUpgradeComponent

        ''' <summary>
        ''' Holds the firmware version of the file
        ''' </summary>
        Private m_Version As System.Version

        ''' <summary>
        ''' Holds the fw size
        ''' </summary>
        Private m_FirmwareSize As Int64

        ''' <summary>
        ''' Holds the product revision
        ''' </summary>
        Private m_ProductRevision As Int32

        ''' <summary>
        ''' Holds the file status
        ''' </summary>
        Private m_FileStatus As FirmwareStatus

        ''' <summary>
        ''' Holds the error message
        ''' </summary>
        Private m_ErrorMessage As String

        ''' <summary>
        ''' Holds the creation date
        ''' </summary>
        Private m_CreationDate As String

#End Region 'Private members

#Region " Public Properties "

        ''' <summary>
        ''' Holds the fileinfo of the file to be used
        ''' </summary>
        Public Property FileInfo As System.IO.FileInfo
            Get
                Return m_FileInfo
            End Get
            Set(value As System.IO.FileInfo)
                m_FileInfo = value
            End Set
        End Property

        ''' <summary>
        ''' Crc
        ''' </summary>
        Public ReadOnly Property Crc As CRC32
            Get
                Return m_Crc
            End Get
        End Property

        ''' <summary>
        ''' Model type
        ''' </summary>
        Public ReadOnly Property ModelType As String
            Get
                Return m_ModelType
            End Get
        End Property

        ''' <summary>
        ''' Model template
        ''' </summary>
        Public ReadOnly Property ModelTemplate As DeviceTemplate
            Get
                Return m_ModelTemplate
            End Get
        End Property

        ''' <summary>
        ''' Firmware upgrade component
        ''' </summary>
        Public ReadOnly Property FirmwareUpgradeComponent As FirmwareUpgradeComponent
            Get
                Return m_FirmwareUpgradeComponent
            End Get
        End Property

        ''' <summary>
        ''' Firmware version
        ''' </summary>
        Public ReadOnly Property Version As System.Version
            Get
                Return m_Version
            End Get
        End Property

        ''' <summary>
        ''' File Status
        ''' </summary>
        Public ReadOnly Property FileStatus As FirmwareStatus
            Get
                Return m_FileStatus
            End Get
        End Property

        ''' <summary>
        ''' Product revision
        ''' </summary>
        Public ReadOnly Property ProductRevision As Int32
            Get
                Return m_ProductRevision
            End Get
        End Property

        ''' <summary>
        ''' Firmware Size
        ''' </summary>
        Public ReadOnly Property FirmwareSize As Int64
            Get
                Return m_FirmwareSize
            End Get
        End Property

        ''' <summary>
        ''' Creation date
        ''' </summary>
        Public ReadOnly Property CreationDate As String
            Get
                Return m_CreationDate
            End Get
        End Property

        ''' <summary>
        ''' Error message
        ''' </summary>
        Public ReadOnly Property ErrorMessage As String
            Get
                Return m_ErrorMessage
            End Get
        End Property


#End Region 'Public Properties

#Region " Constructors "


        ''' <summary>
        ''' Constructor
        ''' </summary>
        ''' <param name="filename"></param>
        ''' <remarks></remarks>
        Public Sub New(filename As System.String)

            ' The stream stays open for all checks and is closed both on return and when a check
            ' throws.
            Using input As New System.IO.FileStream(filename, FileMode.Open, FileAccess.Read)

                m_FileInfo = New System.IO.FileInfo(filename)

                ' Starts as valid; a failing check overwrites the status and message just before
                ' throwing.
                m_FileStatus = FirmwareStatus.ValidFirmware
                m_ErrorMessage = "Firmware ready for download"

                ' The order matters. The size check makes the fixed header offsets readable.
                ' ValidateProductID sets the upgrade component whose MaxLength
                ' ValidateFirmwareSize needs. ValidateFirmwareSize sets the size that ValidateCrc
                ' uses to find the stored CRC.
                Me.ValidateFileSize(input)
                Me.ValidateCreationDate(input)
                Me.ValidateProductID(input)
                Me.ValidateVersion(input)
                Me.ValidateFirmwareSize(input)
                Me.ValidateCrc(input)

            End Using
        End Sub

#End Region 'Constructors

#Region " Private Methods "

        ''' <summary>
        ''' Validates the file size
        ''' </summary>
        ''' <param name="input"></param>
        ''' <remarks></remarks>
        Private Sub ValidateFileSize(input As FileStream)
            'Checks that the file is large enough to hold the header and the Crc
            If m_FileInfo.Length < SeekFirmware + 2 Then
                ' Below 27 bytes (25 header bytes plus 2) the fixed-offset header reads would run
                ' past the end of the file.
                m_FileStatus = FirmwareStatus.InvalidFile
                m_ErrorMessage = "Firmware file size incorrect"

                Throw New FirmwareValidationException(m_ErrorMessage)
            End If

        End Sub


        ''' <summary>
        ''' Validates the Product ID
        ''' </summary>
        ''' <param name="input"></param>
        ''' <remarks></remarks>
        Private Sub ValidateProductID(input As FileStream)
            ' The model type is the 8 bytes at offsets 7-14. The same text is stored in ModelType
            ' and used as the template lookup key.
            Dim Data As Byte() = New Byte(7) {}
            input.Seek(SeekModelType, SeekOrigin.Begin)
            input.Read(Data, 0, 8)

            m_ModelType = BinaryConverter.ToString(Data, 16, Endianness.LittleEndian)

            m_ModelTemplate = BacnetDeviceTemplateManager.Instance.GetTemplateForModelType(BinaryConverter.ToString(Data, 16, Endianness.LittleEndian))

            If m_ModelTemplate Is Nothing Then
                m_ModelTemplate = BacnetDeviceTemplateManager.Instance.GetTemplateForModelType("")
                m_ErrorMessage = "Invalid model type in file"
                Throw New FirmwareValidationException(m_ErrorMessage)
            End If

            ' The component supplies MaxLength for the size check, and the file id and supported
            ' devices used for download.
            m_FirmwareUpgradeComponent = CType(m_ModelTemplate.GetComponent(GetType(FirmwareUpgradeComponent)), FirmwareUpgradeComponent)
        End Sub

        ''' <summary>
        ''' Validates the CRC
        ''' </summary>
        ''' <param name="input"></param>
        ''' <remarks></remarks>
        Private Sub ValidateCrc(input As FileStream)
            Dim CrcData As Byte() = New Byte(3) {}
            Dim ComputedCrc As Byte() = New Byte(3) {}

            Using Crc As New CRC32
                ' Little-endian output must match the byte order of the stored CRC, because the
                ' two are compared byte by byte.
                Crc.OutputEndianness = Endianness.LittleEndian

                ' The hash covers every byte except the last four. Example: a file with firmware
                ' size 4096 is 25 + 4096 + 4 = 4125 bytes, so 4121 bytes are hashed and the stored
                ' CRC is read at offset 25 + 4096 = 4121.
                ComputedCrc = Crc.ComputeHash(System.IO.File.ReadAllBytes(m_FileInfo.FullName), 0, CType(m_FileInfo.Length - 4, Int32))

                input.Seek(SeekFirmware + m_FirmwareSize, SeekOrigin.Begin)
                input.Read(CrcData, 0, 4)

                ' Comparing the dash-separated hex text of both arrays amounts to a byte-for-byte
                ' comparison.
                If String.Compare(System.BitConverter.ToString(CrcData), System.BitConverter.ToString(ComputedCrc)) <> 0 Then
                    m_FileStatus = FirmwareStatus.InvalidCrc
                    m_ErrorMessage = "Crc check failed"
                    Throw New FirmwareValidationException(m_ErrorMessage)
                End If
            End Using
        End Sub

        ''' <summary>
        ''' Validates the firmware and version in the file
        ''' </summary>
        ''' <param name="input"></param>
        ''' <remarks></remarks>
        Private Sub ValidateVersion(input As FileStream)
            Dim VersionData As Byte() = New Byte(5) {}
            Dim VersionValue As Version

            input.Seek(SeekVersion, SeekOrigin.Begin)
            input.Read(VersionData, 0, 6)

            Dim Major As Byte = VersionData(0)
            Dim Minor As Byte = VersionData(1)
            Dim Build As Int32 = BitConverter.ToUInt16(VersionData, 2)
            Dim Revision As Int32 = BitConverter.ToUInt16(VersionData, 4)

            VersionValue = New Version(Major, Minor, Build, Revision)

            m_Version = VersionValue
        End Sub

        ''' <summary>
        ''' Validates the firmware creation date
        ''' </summary>
        ''' <param name="input"></param>
        ''' <remarks></remarks>
        Private Sub ValidateCreationDate(input As FileStream)
            ' New Date throws for out-of-range parts such as month 0 or day 32, and that throw is
            ' turned into a FirmwareValidationException.
            Dim Data As Byte() = New Byte(6) {}

            input.Seek(SeekCreationDate, SeekOrigin.Begin)
            input.Read(Data, 0, 7)

            Dim Year As Int32 = BitConverter.ToUInt16(Data, 0)
            Try
                Dim CreationDate As Date = New Date(Year, Data(SeekCreationDate + 2), Data(SeekCreationDate + 3), Data(SeekCreationDate + 4), Data(SeekCreationDate + 5), Data(SeekCreationDate + 6))
                ' Kept as text in the current culture's format, not as a Date.
                m_CreationDate = CreationDate.ToString()
            Catch ex As Exception
                m_FileStatus = FirmwareStatus.InvalidVersion
                m_ErrorMessage = "Firmware file is invalid"

                Throw New FirmwareValidationException(m_ErrorMessage)
            End Try
        End Sub

        ''' <summary>
        ''' Validates the Firmware size
        ''' </summary>
        ''' <param name="input"></param>
        ''' <remarks></remarks>
        Private Sub ValidateFirmwareSize(input As FileStream)
            ' The 4-byte word at offset 21 packs the product revision in its top 4 bits and the
            ' firmware size in its low 28 bits. Example: &H30001000 gives revision 3 and size
            ' 4096.
            Dim Data As Byte() = New Byte(3) {}
            input.Seek(SeekFirmwareSize, SeekOrigin.Begin)
            input.Read(Data, 0, 4)

            m_ProductRevision = CType(BitConverter.ToUInt32(Data, 0) >> 28, Int32)
            m_FirmwareSize = BitConverter.ToUInt32(Data, 0) And &HFFFFFFF
            ' A zero size is rejected, and so is any size above the model's MaxLength. The 28-bit
            ' mask already caps the value at &HFFFFFFF.
            If m_FirmwareSize <= 0 OrElse m_FirmwareSize > m_FirmwareUpgradeComponent.MaxLength Then
                m_FileStatus = FirmwareStatus.InvalidSize
                m_ErrorMessage = "Invalid firmware size in file"
                Throw New FirmwareValidationException(m_ErrorMessage)
            End If
        End Sub

#End Region 'Private Methods

#Region " Public Methods "

        ''' <summary>
        ''' Sends the next block from the stream's current position and advances the stream, so
        ''' repeated calls send the file in order. The offset in the device file equals the stream
        ''' offset the block was read from.
        ''' </summary>
        Public Sub SendFirmwarePacketToDevice(stream As FileStream, device As IDevice, blockSize As Int64)

            Dim currentstream As FileStream = stream
            Dim bytestoread As Int32

            Dim packetData(CInt(blockSize - 1)) As Byte

            bytestoread = currentstream.Read(packetData, 0, CInt(blockSize))

            Dim startOffSet As Int64

            ' A short read happens at the end of the stream, and the array is trimmed so only the
            ' bytes read are written. When Read returns 0 the array becomes empty.
            If bytestoread <> blockSize Then
                ReDim Preserve packetData(bytestoread - 1)
                ' Both branches give the position before this read. Example: position 1536 after
                ' reading 512 bytes gives offset 1024.
                startOffSet = stream.Position - bytestoread
            Else
                startOffSet = stream.Position - blockSize
            End If

            Dim devinfoservice As IDeviceInformationService = device.GetService(Of IDeviceInformationService)()
            Dim databasedevinfoservice As IDatabaseDeviceInformationService = device.GetService(Of IDatabaseDeviceInformationService)()

            Dim modelId As String = String.Empty

            ' The live device information is preferred and the database copy is used only when it
            ' is absent. If neither service exists, an empty model id is passed.
            If devinfoservice IsNot Nothing Then
                modelId = devinfoservice.ModelId
            ElseIf databasedevinfoservice IsNot Nothing Then
                modelId = databasedevinfoservice.ModelId
            End If

            ' The target file object depends on both the template type and the device's model id.
            Dim fileId As Int32 = m_FirmwareUpgradeComponent.GetFirmwareFileId(m_ModelTemplate.Type, modelId)
            Dim deviceFile As New DeviceFile(device, New ObjectIdentifier(ObjectType.File, fileId))

            ' CInt requires the offset to fit in Int32.
            deviceFile.WriteFile(CInt(startOffSet), True, packetData)

        End Sub

        ''' <summary>
        ''' Checks if the firmware is supported to the selected device model type when there is a need to compare.
        ''' </summary>
        ''' <param name="selectedDeviceModelType">The selected device model type.</param>
        ''' <returns>True if the device is supported. False otherwise.</returns>
        ''' <remarks></remarks>
        Public Function IsSupportedForDownload(selectedDeviceModelType As String) As Boolean
            ' Only extension firmware is limited to listed devices; every other template type is
            ' accepted for any device. Model types are compared ignoring case.
            If m_ModelTemplate.Type = DeviceTemplateType.Extension Then
                If m_FirmwareUpgradeComponent.SupportsAllDevices Then
                    Return True
                Else
                    For Each supportedDevice As DeviceExtensionFirmwareInfo In m_FirmwareUpgradeComponent.SupportedDevices
                        If String.Equals(selectedDeviceModelType, supportedDevice.ModelType, StringComparison.InvariantCultureIgnoreCase) Then
                            Return True
                        End If
                    Next
                    Return False
                End If
            Else
                Return True
            End If
        End Function

#End Region 'Public Methods

    End Class


End Namespace
