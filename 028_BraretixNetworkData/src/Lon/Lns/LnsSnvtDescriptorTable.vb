Imports Braretix.Shared.Collections
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Tools

Namespace Lon.Lns
    Partial Public Class LnsSnvtDescriptorTable
        Inherits SnvtDescriptorTable

#Region "Fields"

        Private m_Template As LnsSnvtTableTemplate
        Private m_OrigineAddress As UShort
        Private m_Version As Byte
        Private m_Loading As Boolean = False
        Private m_DeviceMemory As LnsDeviceMemory
        Private m_Device As LnsDevice
        Private m_Loaded As Boolean = False
        ''' <summary>
        ''' Caches the two-byte table entry per network-variable index, filled on the first read of
        ''' each index. WriteSnvtIdTable takes the second byte of each entry from here.
        ''' </summary>
        Private m_SnvtIdTable As New Dictionary(Of Integer, Byte())
        Private m_HostNetworkVariableSelection As Boolean = False
        Private m_FirmwareVersion As Integer

#End Region

#Region "Properties"

        Public Property FirmwareVersion As Integer
            Private Set(value As Integer)
                m_FirmwareVersion = value
            End Set
            Get
                Return m_FirmwareVersion
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the HostNetworkVariableSelection
        ''' </summary>
        Public Property HostNetworkVariableSelection As Boolean
            Private Set(value As Boolean)
                m_HostNetworkVariableSelection = value
            End Set
            Get
                Return m_HostNetworkVariableSelection
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the Loaded state.
        ''' </summary>
        Public Property Loaded As Boolean
            Private Set(value As Boolean)
                m_Loaded = value
            End Set
            Get
                Return m_Loaded
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the LnsDeviceMemory.
        ''' </summary>
        Private Property DeviceMemory As LnsDeviceMemory
            Set(value As LnsDeviceMemory)
                m_DeviceMemory = value
            End Set
            Get
                Return m_DeviceMemory
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the OrigineAddress.
        ''' </summary>
        Private Property OrigineAddress As UShort
            Set(value As UShort)
                m_OrigineAddress = value
            End Set
            Get
                Return m_OrigineAddress
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the Version number.
        ''' </summary>
        Private Property Version As Byte
            Set(value As Byte)
                m_Version = value
            End Set
            Get
                Return m_Version
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the LnsSnvtTableTemplate
        ''' </summary>
        Private Property Template As LnsSnvtTableTemplate
            Set(value As LnsSnvtTableTemplate)
                m_Template = value
            End Set
            Get
                Return m_Template
            End Get
        End Property

        ''' <summary>
        ''' In host selection mode the table is only reached through QuerySnvt, and every write
        ''' method returns without writing.
        ''' </summary>
        Public Overrides ReadOnly Property [ReadOnly] As Boolean
            Get
                Return HostNetworkVariableSelection
            End Get
        End Property

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Template and DeviceMemory must be set before LoadDevice, because the offset and memory
        ''' reads depend on them. Loaded is False when any read during loading throws.
        ''' </summary>
        Public Sub New(value As LnsSnvtTableTemplate, device As LnsDevice)
            MyBase.New()

            Template = value
            m_Device = device
            DeviceMemory = New LnsDeviceMemory(device)
            Loaded = LoadDevice()
            ' This runs even when LoadDevice failed, so the list of changeable variables does not
            ' depend on the device reads.
            TypeChangeableNetworkVariables = ObjectTools.GetAllObjectsFromQuery(Of NetworkVariable)(device, "LonMarkObjects/NetworkVariables:IsChangeableType=True")

        End Sub

#End Region

#Region " Methods "

        ''' <summary>
        ''' Fields assigned before a failing read keep their values. The exception is logged and the
        ''' method returns False, so Reload can retry.
        ''' </summary>
        Private Function LoadDevice() As Boolean
            Try
                OrigineAddress = GetAddress()
                ' The sum is computed as Integer, so it does not wrap: it is True only when the
                ' stored address is 65535. This must be set before GetVersion, which branches on
                ' it.
                HostNetworkVariableSelection = (OrigineAddress + 1) = 65536
                Version = GetVersion()
                FirmwareVersion = GetFirmwareVersion()
                Return True
            Catch ex As Exception
                ErrorManager.LogErrorBackgroundOnly(ex)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Gets the SNVT type index offset.
        ''' There 2 versions:
        ''' - The version 0 : The first SNVT type of the table at the 5th position (index=4), the rest of the SNVT type are just after.
        ''' - The version 1 : This version uses a mapping table. Refer to the file "Configuration/ConfigSI_Data/Data/DCI_devt_xxx.xml" that defines this mapping.
        ''' </summary>
        ''' <param name="index"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function GetOffset(index As Integer) As UShort
            Select Case Version
                Case 0
                    ' Each entry takes two bytes. For example, index 3 gives 6 + 3*2 = 12.
                    Return (6 + index * 2)
                Case 1
                    ' Array members share one table number from the template. For example, table
                    ' number 2 gives 7 + 2*2 = 11.
                    Return (7 + (2 * Template.GetDescriptionTableNumber(index)))
                Case Else
                    ' This is thrown on each read or write that resolves an address, not during
                    ' LoadDevice.
                    Throw New Exception("Invalid SI/Data Snvt table description file version")
            End Select
        End Function

        ''' <summary>
        ''' Gets the address where the SNVT table is located.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function GetAddress() As UShort
            ' Two bytes at offset 11, read big-endian: bytes 0x12 0x34 give 0x1234.
            Dim buffer() As Byte = DeviceMemory.Read(DeviceMemoryStructure.AddressRelativeToReadOnly, 11, 2)
            Return BinaryConverter.ToUInt16(buffer, Endianness.BigEndian)
        End Function

        ''' <summary>
        ''' Gets the the SNVT id address in the table.
        ''' </summary>
        ''' <param name="index"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Function GetSnvtIdAddress(index As Byte) As UShort
            ' In host selection mode the bare offset is passed to QuerySnvt, and no base address
            ' is added. The index must fit a Byte (0 to 255).
            If HostNetworkVariableSelection Then Return GetOffset(index)
            Return OrigineAddress + GetOffset(index)
        End Function

        ''' <summary>
        ''' Gets the firmware version.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function GetFirmwareVersion() As Integer
            ' The firmware version is the first byte of absolute device memory.
            Dim buffer() As Byte = DeviceMemory.Read(DeviceMemoryStructure.AbsoluteAddress, 0, 1)
            Return buffer(0)
        End Function

        ''' <summary>
        ''' Gets the SI/Data version number.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function GetVersion() As Byte
            Dim buffer() As Byte
            If HostNetworkVariableSelection Then
                ' The version byte sits 3 bytes into the table.
                buffer = DeviceMemory.QuerySnvt(3, 1)
            Else
                buffer = DeviceMemory.Read(DeviceMemoryStructure.AbsoluteAddress, OrigineAddress + 3, 1)
            End If
            Return buffer(0)
        End Function

        ''' <summary>
        ''' Gets the value of byte.
        ''' </summary>
        ''' <param name="address"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function GetTypeIndex(address As UShort) As Byte
            ' This overload and GetTypeIndex(Integer) differ only by parameter type. A UShort
            ' argument is read as an address, and an Integer argument as a variable index.
            Dim buffer() As Byte
            If HostNetworkVariableSelection Then
                buffer = DeviceMemory.QuerySnvt(address, 1)
            Else
                buffer = DeviceMemory.Read(DeviceMemoryStructure.AbsoluteAddress, address, 1)
            End If
            Return buffer(0)
        End Function

        Private Function GetTypeIndexTable(address As UShort) As Byte()
            If HostNetworkVariableSelection Then
                Return DeviceMemory.QuerySnvt(address, 2)
            End If
            Return DeviceMemory.Read(DeviceMemoryStructure.AbsoluteAddress, address, 2)
        End Function

        ''' <summary>
        ''' Gets the SNVT type index.
        ''' </summary>
        ''' <param name="index"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function GetTypeIndex(index As Integer) As Byte
            ' Only the first read of an index reads both bytes and caches them. Later reads fetch
            ' the single type byte from the device again and leave the cache as it is.
            If Not m_SnvtIdTable.ContainsKey(index) Then
                Dim table() As Byte = GetTypeIndexTable(GetSnvtIdAddress(index))
                m_SnvtIdTable.Add(index, table)
                Return table(0)
            End If
            Return GetTypeIndex(GetSnvtIdAddress(index))
        End Function

        Private Function GetTypeIndexTable(index As Integer) As Byte()
            Return GetTypeIndexTable(GetSnvtIdAddress(index))
        End Function

        ''' <summary>
        ''' Sets the SNVT type index at the specified address.
        ''' </summary>
        ''' <param name="address"></param>
        ''' <param name="action"></param>
        ''' <param name="value"></param>
        ''' <remarks></remarks>
        Private Sub SetTypeIndex(address As UShort, action As DeviceMemoryActions, value As Byte)
            ' The action decides how checksums are handled for this one-byte write.
            DeviceMemory.Write(DeviceMemoryStructure.AbsoluteAddress, address, action, value)
        End Sub

        ''' <summary>
        ''' Sets the SNVT type index at the specified address.
        ''' </summary>
        ''' <param name="index">Index of the table</param>
        ''' <param name="action"></param>
        ''' <param name="value"></param>
        ''' <remarks></remarks>
        Private Sub SetTypeIndex(index As Byte, action As DeviceMemoryActions, value As Byte)
            SetTypeIndex(GetSnvtIdAddress(index), action, value)
        End Sub

#End Region

#Region " Functions "

        Public Overrides Function ReadTypeIndex(value As NetworkVariable) As Byte
            Return GetTypeIndex(CType(value, LnsNetworkVariable).Index)
        End Function

        Public Overrides Function ReadTypeIndex(values As List(Of NetworkVariable)) As Dictionary(Of NetworkVariable, Byte)
            Dim res As New Dictionary(Of NetworkVariable, Byte)
            For Each value As NetworkVariable In values
                res.Add(value, ReadTypeIndex(value))
            Next
            Return res
        End Function

#End Region

#Region " Sub "

        Public Overrides Sub WriteTypeIndex(nv As NetworkVariable, value As Byte)
            If [ReadOnly] Then Return
            ' A single write recalculates both checksums immediately.
            SetTypeIndex(CByte(CType(nv, LnsNetworkVariable).Index), DeviceMemoryActions.RecalculateBothCheckSums, value)
        End Sub

        ''' <summary>
        ''' Writes the type index
        ''' </summary>
        ''' <param name="values"></param>
        ''' <remarks></remarks>
        Public Overrides Sub WriteTypeIndex(values As Dictionary(Of NetworkVariable, Byte))
            If [ReadOnly] Then Return
            Dim key As NetworkVariable = Nothing
            ' Each entry is written without checksum work. Then the last key is written again
            ' through the single-value overload, so both checksums are recalculated once for the
            ' batch. An empty dictionary leaves key as Nothing, and nothing is written.
            For Each key In values.Keys
                SetTypeIndex(CByte(CType(key, LnsNetworkVariable).Index), DeviceMemoryActions.NoAction, values(key))
            Next
            If key IsNot Nothing Then WriteTypeIndex(key, values(key))
        End Sub

        ''' <summary>
        ''' Writes the entries in runs of consecutive indexes, up to 6 entries (12 bytes) per device
        ''' write. Every index must already be in m_SnvtIdTable, which means it was read through
        ''' ReadTypeIndex first. Otherwise the lookup below throws KeyNotFoundException.
        ''' </summary>
        Public Sub WriteSnvtIdTable(values As Dictionary(Of NetworkVariable, Byte))
            If values IsNot Nothing Then
                If values.Count = 0 Then
                    Return
                End If
                If [ReadOnly] Then Return
                Dim indexeTypes As New Dictionary(Of Byte, Byte)
                Dim writepositions As New PowerList(Of Byte)
                For Each var As NetworkVariable In values.Keys
                    Dim index As Byte = CType(var, LnsNetworkVariable).Index
                    ' A repeated index makes Add throw ArgumentException before anything is
                    ' written.
                    indexeTypes.Add(index, values(var))
                    writepositions.Add(index)
                Next
                writepositions.Sort()
                Dim bytesWrite(11) As Byte
                Dim startIndex As Byte = writepositions(0)
                Dim startPosition As Byte = 0

                For Each index As Byte In writepositions
                    Dim startByte As Integer = index - startIndex
                    ' The run is flushed when it already holds 6 entries or the index or its table
                    ' address is not adjacent. For example, with indexes 4, 5, 7, at 7 startByte is 3 and
                    ' startPosition is 4, so 6 <> 4 and indexes 4 and 5 are flushed. On the first
                    ' pass both values are 0, so nothing is flushed.
                    If startByte >= 6 OrElse (startByte * 2) <> startPosition OrElse (CInt(GetSnvtIdAddress(index)) - CInt(GetSnvtIdAddress(startIndex))) <> startPosition Then
                        ' The array has startPosition - 1 elements. Two entries (startPosition 4)
                        ' give 3 bytes, which end at the type byte of the second entry.
                        Dim writebytes(startPosition - 2) As Byte
                        System.Array.Copy(bytesWrite, 0, writebytes, 0, startPosition - 1)
                        DeviceMemory.Write(DeviceMemoryStructure.AbsoluteAddress, GetSnvtIdAddress(startIndex), DeviceMemoryActions.NoAction, writebytes)
                        startIndex = index
                        startPosition = 0
                    End If
                    ' This is the cached array itself, so setting byte 0 also updates the cache.
                    Dim bytes2Write As Byte() = m_SnvtIdTable(CInt(index))
                    bytes2Write(0) = indexeTypes(index)
                    System.Array.Copy(bytes2Write, 0, bytesWrite, CInt(startPosition), 2)
                    startPosition += 2
                Next
                Dim writebytes2(CInt(startPosition - 2)) As Byte
                System.Array.Copy(bytesWrite, 0, writebytes2, 0, startPosition - 1)
                ' Only the last run recalculates both checksums, after all earlier runs were
                ' written with NoAction.
                DeviceMemory.Write(DeviceMemoryStructure.AbsoluteAddress, GetSnvtIdAddress(startIndex), DeviceMemoryActions.RecalculateBothCheckSums, writebytes2)
            End If
        End Sub

        ''' <summary>
        ''' Loading is retried only while Loaded is False. After a successful load the table address
        ''' and version are not read again here.
        ''' </summary>
        Public Overrides Sub Reload()
            If DeviceMemory Is Nothing Then DeviceMemory = New LnsDeviceMemory(m_Device)
            If Not Loaded Then Loaded = LoadDevice()
        End Sub

#End Region

    End Class
End Namespace
