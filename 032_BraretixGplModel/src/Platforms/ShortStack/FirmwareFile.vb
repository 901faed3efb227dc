' Parses and checks a firmware file whose fixed header holds a creation date, model type, version
' and firmware length, followed by the firmware bytes and a 4-byte CRC. The constructor runs the
' checks in a set order because later checks use fields set by earlier ones. The model template
' supplies the upgrade component whose maximum length bounds the firmware size, and that size
' locates the stored CRC. A check that fails throws FirmwareValidationException out of the
' constructor. A loaded instance tells whether its firmware fits a selected device model, and it
' writes the file to a device block by block through the device's LON service.
Imports System.IO
Imports System.Linq
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data
Imports Braretix.Shared.Encryption
Imports Braretix.Shared.Tools

Namespace Platforms.ShortStack
    Public Class FirmwareFile
        ''' <summary>
        ''' Byte offsets of the header fields: 7 date bytes at 0, 8 model bytes at 7, 6 version
        ''' bytes at 15, a 4-byte length at 21, and the firmware itself from 25.
        ''' </summary>
        Private Const SeekCreationDate As Integer = 0
        Private Const SeekModelType As Integer = 7
        Private Const SeekVersion As Integer = 15
        Private Const SeekFirmwareSize As Integer = 21
        Private Const SeekFirmware As Integer = 25
        Private Const FileExtension As String = "dff"

        Private m_FileInfo As FileInfo
        Private m_Crc As CRC32
        Private m_ModelType As String
        Private m_ModelTemplate As DeviceTemplate
        Private m_FirmwareUpgradeComponent As FirmwareUpgradeComponent
        Private m_Version As Version
        Private m_FirmwareSize As Long
        ''' <summary>
        ''' Status and message start as valid, and the check that fails overwrites them.
        ''' </summary>
        Private m_FileStatus As FirmwareStatus
        Private m_ErrorMessage As String
        Private m_CreationDate As String

        Public Property FileInfo() As FileInfo
            Get
                Return m_FileInfo
            End Get
            Set(value As FileInfo)
                m_FileInfo = value
            End Set
        End Property

        Public ReadOnly Property Crc() As CRC32
            Get
                Return m_Crc
            End Get
        End Property

        Public ReadOnly Property ModelType() As String
            Get
                Return m_ModelType
            End Get
        End Property

        Public ReadOnly Property ModelTemplate() As DeviceTemplate
            Get
                Return m_ModelTemplate
            End Get
        End Property

        Public ReadOnly Property FirmwareUpgradeComponent() As FirmwareUpgradeComponent
            Get
                Return m_FirmwareUpgradeComponent
            End Get
        End Property

        Public ReadOnly Property Version() As Version
            Get
                Return m_Version
            End Get
        End Property

        Public ReadOnly Property FileStatus() As FirmwareStatus
            Get
                Return m_FileStatus
            End Get
        End Property

        Public ReadOnly Property FirmwareSize() As Long
            Get
                Return m_FirmwareSize
            End Get
        End Property

        Public ReadOnly Property CreationDate() As String
            Get
                Return m_CreationDate
            End Get
        End Property

        Public ReadOnly Property ErrorMessage() As String
            Get
                Return m_ErrorMessage
            End Get
        End Property

        ''' <summary>
        ''' The file is open read-only only while the checks run and is closed when the constructor
        ''' returns or throws, so SendFirmwarePacketToDevice needs a stream opened by the caller.
        ''' </summary>
        Public Sub New(ByVal filename As String)
            Using stream As New FileStream(filename, FileMode.Open, FileAccess.Read)
                'get file information
                m_FileInfo = New FileInfo(filename)

                m_FileStatus = FirmwareStatus.ValidFirmware
                m_ErrorMessage = "Firmware ready for download"

                ' Order matters: ValidateFirmwareSize reads m_FirmwareUpgradeComponent set by
                ' ValidateProductID, and ValidateCrc seeks using m_FirmwareSize set by
                ' ValidateFirmwareSize.
                ValidateFileSize(stream)
                ValidateCreationDate(stream)
                ValidateProductID(stream)
                ValidateVersion(stream)
                ValidateFirmwareSize(stream)
                ValidateCrc(stream)
            End Using
        End Sub

        Private Sub ValidateFileSize(ByVal input As FileStream)
            ' The file needs at least the 25 header bytes plus 2, so a file under 27 bytes is
            ' rejected before any field is read.
            If m_FileInfo.Length < SeekFirmware + 2 Then
                m_FileStatus = FirmwareStatus.InvalidFile
                m_ErrorMessage = "Firmware file size incorrect"
                Throw New FirmwareValidationException(m_ErrorMessage)
            End If
        End Sub

        Private Sub ValidateProductID(ByVal input As FileStream)
            Dim modelBuffer As Byte()

            'seek model type
            input.Seek(SeekModelType, SeekOrigin.Begin)

            'Read bytes
            modelBuffer = New Byte(7) {}
            ' The 8 model bytes become the model type string, which selects the device template;
            ' when no template is found, the file is for an unknown model and is rejected.
            input.Read(modelBuffer, 0, 8)

            m_ModelType = BinaryConverter.ToString(modelBuffer, 16, Braretix.Shared.Tools.Endianness.BigEndian)
            m_ModelTemplate = ShortStackDeviceTemplateManager.Instance.GetTemplateForModelType(BinaryConverter.ToString(modelBuffer, 16, Braretix.Shared.Tools.Endianness.BigEndian))

            'product id not valid
            If m_ModelTemplate Is Nothing Then
                m_ModelTemplate = ShortStackDeviceTemplateManager.Instance.GetTemplateForModelType("")
                m_ErrorMessage = "Invalid model type in file"
                Throw New FirmwareValidationException(m_ErrorMessage)
            End If

            ' The upgrade component from the template carries the size limit, the file id lookup
            ' and the supported-device list used by later members.
            m_FirmwareUpgradeComponent = CType(m_ModelTemplate.GetComponent(GetType(FirmwareUpgradeComponent)), FirmwareUpgradeComponent)
        End Sub

        Private Sub ValidateCrc(ByVal input As FileStream)
            'compute crc
            Dim readCrcBuffer As Byte()
            Dim computedCrc As Byte() = New Byte(3) {}

            'read crc from file
            readCrcBuffer = New Byte(3) {}

            Using crcAlgorithm As New CRC32
                crcAlgorithm.OutputEndianness = Endianness.BigEndian

                ' The CRC covers every byte except the last four, while the stored value is read
                ' from just after the firmware length declared in the header. The two line up only
                ' when the file length is 25 + size + 4; for example, 100 bytes of firmware give a
                ' 129-byte file with its CRC at offset 125. Big-endian output puts the computed
                ' bytes in the order they are stored.
                computedCrc = crcAlgorithm.ComputeHash(File.ReadAllBytes(m_FileInfo.FullName), 0, CInt(m_FileInfo.Length - 4))

                'read crc from file
                input.Seek(SeekFirmware + m_FirmwareSize, SeekOrigin.Begin)
                input.Read(readCrcBuffer, 0, 4)

                'check the crc result
                If String.Compare(BitConverter.ToString(readCrcBuffer), BitConverter.ToString(computedCrc)) <> 0 Then
                    m_FileStatus = FirmwareStatus.InvalidCrc
                    m_ErrorMessage = "Crc check failed"
                    Throw New FirmwareValidationException(m_ErrorMessage)
                End If
            End Using
        End Sub

        Private Sub ValidateVersion(ByVal input As FileStream)
            Dim versionBuffer As Byte()

            'seek product version
            input.Seek(SeekVersion, SeekOrigin.Begin)

            'Read bytes
            versionBuffer = New Byte(5) {}
            ' Major and minor are single bytes, then build and revision are 16-bit unsigned values
            ' in machine byte order; for example, 01 02 03 00 04 00 on a little-endian machine
            ' gives 1.2.3.4.
            input.Read(versionBuffer, 0, 6)

            Dim major As Byte = versionBuffer(0)
            Dim minor As Byte = versionBuffer(1)
            Dim build As Integer = BitConverter.ToUInt16(versionBuffer, 2)
            Dim revision As Integer = BitConverter.ToUInt16(versionBuffer, 4)

            Dim firmwareVersion As Version = New Version(major, minor, build, revision)


            m_Version = firmwareVersion
        End Sub

        Private Sub ValidateCreationDate(ByVal input As FileStream)
            Dim createddateBuffer As Byte()

            'seek creation date
            input.Seek(SeekCreationDate, SeekOrigin.Begin)

            'Read bytes
            createddateBuffer = New Byte(6) {}
            input.Read(createddateBuffer, 0, 7)

            ' The year takes two bytes in machine byte order, and bytes 2 to 6 are month, day,
            ' hour, minute and second.
            Dim year As Integer = BitConverter.ToUInt16(createddateBuffer, 0)

            Try
                ' DateTime rejects out-of-range parts such as month 0 or 13, and the catch turns
                ' that into a validation failure; the date is kept only as text in the current
                ' culture's format.
                Dim creationDateValue As DateTime = New DateTime(year, createddateBuffer(2), createddateBuffer(3), createddateBuffer(4), createddateBuffer(5), createddateBuffer(6))
                m_CreationDate = creationDateValue.ToString
            Catch e As Exception
                m_FileStatus = FirmwareStatus.InvalidVersion
                m_ErrorMessage = "Firmware file is invalid"
                Throw New FirmwareValidationException(m_ErrorMessage)
            End Try

        End Sub

        Private Sub ValidateFirmwareSize(ByVal input As FileStream)
            Dim sizeBuffer As Byte()

            'seek firmware part size
            input.Seek(SeekFirmwareSize, SeekOrigin.Begin)

            'read bytes
            sizeBuffer = New Byte(3) {}
            input.Read(sizeBuffer, 0, 4)

            ' The mask keeps the low 28 bits, so a raw value of &H10000100 becomes 256.
            m_FirmwareSize = BitConverter.ToUInt32(sizeBuffer, 0) And &HFFFFFFFL

            ' A zero length, or one larger than the upgrade component's MaxLength, is rejected.
            If m_FirmwareSize <= 0 OrElse m_FirmwareSize > m_FirmwareUpgradeComponent.MaxLength Then
                m_FileStatus = FirmwareStatus.InvalidSize
                m_ErrorMessage = "Invalid firmware size in file"
                Throw New FirmwareValidationException(m_ErrorMessage)
            End If
        End Sub

        ''' <summary>
        ''' Reads the next block from the caller's stream at its current position and writes it to
        ''' the device at that same file offset. Repeated calls starting with the stream at 0
        ''' therefore send the whole file in order: with blockSize 64 the offsets are 0, 64 and 128,
        ''' and a final 20-byte read at 192 is sent as a 20-byte block at 192.
        ''' </summary>
        Public Sub SendFirmwarePacketToDevice(ByVal stream As FileStream, ByVal device As IDevice, ByVal blockSize As Long)
            Dim startofBlock As Long
            Dim buffer As Byte() = New Byte(CInt(blockSize - 1)) {}
            Dim fileId As Integer

            With stream
                Dim bytesread As Integer = .Read(buffer, 0, CInt(blockSize))

                ' A short read at the end of the file trims the buffer, so no leftover bytes from
                ' the full-size array are sent.
                If bytesread <> blockSize Then
                    'Trim extra bytes
                    ReDim Preserve buffer(bytesread - 1)

                    startofBlock = stream.Position - bytesread
                Else
                    startofBlock = stream.Position - blockSize
                End If
            End With

            Dim lonService As ILonService = device.GetService(Of ILonService)()

            ' The target file id depends on both the template type and the program id the device
            ' currently reports.
            fileId = m_FirmwareUpgradeComponent.GetFirmwareFileId(m_ModelTemplate.Type, lonService.ProgramId.ProgramId)

            lonService.WriteFtpFile(fileId, CInt(startofBlock), buffer)
        End Sub

        ''' <summary>
        ''' Only extension templates are restricted; any other template type is accepted for every
        ''' model.
        ''' </summary>
        Public Function IsSupportedForDownload(ByVal selectedDeviceModelType As String) As Boolean
            If m_ModelTemplate.Type = DeviceTemplateType.Extension Then
                'verify if the extension supports all devices
                If m_FirmwareUpgradeComponent.SupportsAllDevices Then
                    Return True
                End If

                'verify if the selected device model type is listed among the supported devices of the extension
                For Each deviceExtensionFirmwareInfo As DeviceExtensionFirmwareInfo In m_FirmwareUpgradeComponent.SupportedDevices
                    ' Model types are compared ignoring case under the invariant culture, so
                    ' "ab12" matches "AB12".
                    If String.Equals(selectedDeviceModelType, deviceExtensionFirmwareInfo.ModelType, StringComparison.InvariantCultureIgnoreCase) Then
                        Return True
                    End If
                Next

                Return False
            Else
                'supported directly by all devices
                Return True
            End If
        End Function
    End Class

    ''' <summary>
    ''' Carries the status of a failed check, but only the three-argument constructor sets
    ''' FirmwareStatus; every other constructor leaves it at the enum's default value.
    ''' </summary>
    <Serializable()> Public Class FirmwareValidationException
        Inherits Exception

        Private m_FirmwareStatus As FirmwareStatus

        Public ReadOnly Property FirmwareStatus() As FirmwareStatus
            Get
                Return m_FirmwareStatus
            End Get
        End Property

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub


        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

        Public Sub New(ByVal message As String, ByVal innerException As Exception)
            MyBase.New(message, innerException)
        End Sub

        Public Sub New(ByVal message As String, ByVal innerException As Exception, ByVal firmwareStatus As FirmwareStatus)
            Me.New(message, innerException)

            m_FirmwareStatus = firmwareStatus
        End Sub

        Public Sub New()
        End Sub
    End Class
End Namespace
