' Writes BACnet device files, splitting writes to the internal flash files (configuration and
' preloaded ids) into sector-sized pieces when the device needs it. WriteFile sends a single write
' unless the file id is in the internal flash list and the device requires segmentation; otherwise
' HandleSegmentedWrite loops over sectors. Whether segmentation is required is read once from the
' product revision, cached under a lock on the instance, and cleared by
' ForgetSegmentationRequirement so the next check reads the revision again.
Imports Braretix.Gpl.Model.Logging
Imports Braretix.Gpl.Model.Platforms.Bacnet
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports NLog

Namespace Configuration.Bacnet
''' <summary>
'''  The helper that manages file segmentation issues.
''' </summary>
Public Class BacnetDeviceFileWriteSegmentationHelper

    Private Shared ReadOnly _Logger As Logger = LogManager.GetLogger(LoggerNameProvider.Synchronization)

    Private Const DefaultSectorSize = 2048
    Private Const DefaultSectorFileOffset = 0
    Private Const ConfigurationFileId = 1
    Private Const PreloadedFileId = 5

    Private Shared ReadOnly _InternalFlashFileIds As Integer() = {ConfigurationFileId, PreloadedFileId}

    ''' <summary>
    ''' Nothing means not yet determined; IsSegmentationRequired fills it and
    ''' ForgetSegmentationRequirement resets it.
    ''' </summary>
    Private m_IsSegmentationRequired As Boolean?

    Private Shared ReadOnly Property InternalFlashFileIds As Integer()
        Get
            Return _InternalFlashFileIds
        End Get
    End Property

    Public ReadOnly Property Device As IDevice
        Get
            Return _Device
        End Get
    End Property

    Private ReadOnly _Device As IDevice

    Public ReadOnly Property IsSegmentationRequired As Boolean
        Get
            ' The lock makes the check-and-fill atomic with respect to
            ' ForgetSegmentationRequirement and to other first readers.
            SyncLock Me
                If Not m_IsSegmentationRequired.HasValue Then
                    ' If the revision read throws, the field stays Nothing, so the next access
                    ' tries again.
                    m_IsSegmentationRequired = IsDeviceRequiringWriteSegmentation()
                End If

                Return m_IsSegmentationRequired.Value
            End SyncLock
        End Get
    End Property


    Public Sub New(ByVal device As IDevice)
        _Device = device
    End Sub

    Public Sub ForgetSegmentationRequirement()
        SyncLock Me
            m_IsSegmentationRequired = Nothing
        End SyncLock
    End Sub

    Private Function IsDeviceRequiringWriteSegmentation() As Boolean
        Dim productRevision = ProductRevisionHelper.ReadDeviceProductRevision(Device)
        ' Any revision other than 0 or 1 throws here, and the exception reaches the WriteFile
        ' caller before any data is written.
        Select Case productRevision
            Case 0
                Return False
            Case 1
                Return True
            Case Else
                Throw New NotImplementedException($"Unsupported product revision {productRevision}")
        End Select
    End Function

    Public Function IsFileRequiringWriteSegmentation(ByVal [file] As DeviceFile) As Boolean
        ' The file ID is checked first, so only writes to internal flash files read the product
        ' revision and throw for an unsupported one.
        Return InternalFlashFileIds.Contains([file].ObjectIdentifier.InstanceId) AndAlso IsSegmentationRequired
    End Function

    Public Sub WriteFile([file] As DeviceFile, startPosition As Integer, streamAccess As Boolean, data As Byte())
        If Not IsFileRequiringWriteSegmentation([file]) Then
            HandleStandardWrite([file], startPosition, streamAccess, data)
            Return
        End If

        HandleSegmentedWrite([file], startPosition, streamAccess, data)
    End Sub

    Private Sub HandleStandardWrite([file] As DeviceFile, startPosition As Integer, streamAccess As Boolean, data As Byte())
        _Logger.Trace($"-> Writing file {[file].ObjectIdentifier.InstanceId} without segmentation, FileOffset={startPosition}, Length={data.Length}")
        [file].WriteFile(startPosition, streamAccess, data)
    End Sub

    Private Sub HandleSegmentedWrite([file] As DeviceFile, startPosition As Integer, streamAccess As Boolean, data As Byte())
        Dim sectorSize = DefaultSectorSize
        Dim sectorFileOffset = DefaultSectorFileOffset

        Dim iteration = 1
        ' An empty array skips the loop, so no write is sent on this path, unlike the standard
        ' path.
        Dim remainingData = data.ToArray()
        Do Until remainingData.Length = 0
            ' Sector indices are 1-based. With startPosition 3000, sector 2 is chosen at offset
            ' 952. Only 1096 bytes fit, so a 5000-byte write becomes segments of 1096, 2048 and
            ' 1856 bytes at sectors 2, 3 and 4.
            Dim sectorIndex = 1 + (sectorFileOffset + startPosition) \ sectorSize
            Dim sectorOffset = (sectorFileOffset + startPosition) Mod sectorSize

            ' VB array bounds are upper indices, hence the minus one; the segment never crosses
            ' the sector end.
            Dim dataSegment(Math.Min(sectorSize - sectorOffset, remainingData.Length) - 1) As Byte
            Array.Copy(remainingData, dataSegment, dataSegment.Length)
            _Logger.Trace($"-> Writing file {[file].ObjectIdentifier.InstanceId} segment #{iteration}, FileOffset={startPosition}, Length={dataSegment.Length} @ Sector #{sectorIndex}[{sectorOffset}-{sectorOffset + dataSegment.Length - 1}], Remaining={remainingData.Length - dataSegment.Length}")
            [file].WriteFile(startPosition, streamAccess, dataSegment)

            iteration += 1
            startPosition += dataSegment.Length
            remainingData = remainingData.Skip(dataSegment.Length).ToArray()
        Loop
    End Sub

End Class
End Namespace
