' Loads the LonMark object layout of a device from a per-program template file. When no file
' exists, it fetches each object with one GetLmo transaction, decodes it, and writes the raw
' replies to the file for later reads. The file is a run of records, each a 4-byte length followed
' by that many payload bytes, which MessageDecoder turns into a TemplateLmoInfo. m_TemplateData is
' the shared buffer: a read method creates it, ReadLonMarkObjectsFromServer appends records,
' SaveTemplateToDisk writes it out, and the Using block then disposes it. LoadedFromDisk reports
' which of the two paths the last read took.
Imports System.IO
Imports Braretix.Shared.Tools
Imports Braretix.Shared.Runtime
Imports Braretix.Network.Data.Lon.Drf

Namespace Lon.AX.Protocol.v2

    Public Class DeviceTemplateManager

        Private Const LonWorksPathKeyPath As String = "HKEY_LOCAL_MACHINE\Software\LonWorks"
        Private Const LonWorksPathValueName As String = "LonWorks Path"
        Private Const DefaultLonWorksPath As String = "C:\LonWorks"

        Private m_BcsTemplateFolder As String
        ''' <summary>
        ''' This is valid only during one server read; after the Using block it refers to a disposed
        ''' stream.
        ''' </summary>
        Private m_TemplateData As MemoryStream
        Private m_DeviceInformation As TemplateDeviceInfo
        Private m_LoadedFromDisk As Boolean

        Public ReadOnly Property ObjectServer As AXObjectServer

        Public ReadOnly Property DeviceInformation As TemplateDeviceInfo
            Get
                Return m_DeviceInformation
            End Get
        End Property

        Public ReadOnly Property LoadedFromDisk As Boolean
            Get
                Return m_LoadedFromDisk
            End Get
        End Property

        Public Sub New(objectServer As AXObjectServer)

            Me.ObjectServer = objectServer
            ' GetTemplateFileName combines this relative folder under the LonWorks root.
            m_BcsTemplateFolder = "Apps\" & objectServer.CompanyName & "\BcsCommonFiles\Templates"

        End Sub

        ''' <summary>
        ''' Unlike ReadTemplateForDevice, this appends TemplateLmoInfo entries straight into the
        ''' context device information and creates no AXLonMarkObject instances.
        ''' </summary>
        Public Sub ReadTemplateForContextDevice(deviceInformation As TemplateDeviceInfo)

            m_DeviceInformation = deviceInformation
            Dim fileName As String = Me.GetTemplateFileName(m_DeviceInformation.ProgramId)
            If File.Exists(fileName) Then
                ' Reads exactly NumberOfLonMarkObjects records from the start of the file, so that
                ' count must agree with the file contents.
                m_DeviceInformation.LonMarkObjects.AddRange(Me.ReadLonMarkObjectsFromDisk(fileName, m_DeviceInformation.NumberOfLonMarkObjects))
                m_LoadedFromDisk = True

            Else
                ' The file doesn't exist yet
                m_TemplateData = New MemoryStream
                Using m_TemplateData
                    ' ==========================================================================================
                    ' Read all of the LonmarkObjects
                    ' !!! WARNING !!!
                    ' THE BELOW REQUEST MUST NEVER BE USED TO READ THE LMF OF A DEVICE ON THE LON NETWORK BECAUSE
                    ' IT ONLY GETS THE INFO THROUGH AN RF FILE.
                    ' THE BCS Browser should write the LMF to the disk before using it in the foreign device wizard
                    ' AND the Functional Blocks editor.
                    ' ==========================================================================================
                    m_DeviceInformation.LonMarkObjects.AddRange(Me.ReadLonMarkObjectsFromServer(Nothing, m_DeviceInformation.NumberOfLonMarkObjects))
                    ' The stream must exist before the server read, because every reply is
                    ' appended to it; saving inside the Using block keeps it open until the bytes
                    ' are written.
                    Me.SaveTemplateToDisk(fileName)

                End Using
                m_LoadedFromDisk = False

            End If


        End Sub

        Public Sub ReadTemplateForDevice(device As AXDevice)

            ' The file name comes from the program ID formatted with this FileScope, so devices
            ' whose IDs format to the same string share one template file.
            Dim fileName As String = Me.GetTemplateFileName(device.ProgramId.ToString(FileScope.ManufacturerDeviceClassSubclassAndModel))
            Dim lmoInfoList As List(Of TemplateLmoInfo)
            If File.Exists(fileName) Then
                lmoInfoList = Me.ReadLonMarkObjectsFromDisk(fileName, device.NumberOfLonMarkObjects)
                m_LoadedFromDisk = True

            Else
                ' The file doesn't exist yet
                m_TemplateData = New MemoryStream
                Using m_TemplateData
                    ' ==========================================================================================
                    ' Read all of the LonmarkObjects
                    ' HERE PERFORM A REQUEST TO THE DEVICE ON THE LON NETWORK
                    ' ==========================================================================================
                    lmoInfoList = Me.ReadLonMarkObjectsFromServer(device, device.NumberOfLonMarkObjects)
                    Me.SaveTemplateToDisk(fileName)

                End Using
                m_LoadedFromDisk = False

            End If

            ' Read the template information and populate the device
            For Each lmoInfo As TemplateLmoInfo In lmoInfoList
                ' One AXLonMarkObject is created for each template entry, in file or reply order.
                Dim lonMarkObject As New AXLonMarkObject(device)
                device.LonMarkObjects.FastAdd(lonMarkObject)
                lonMarkObject.InitializeFromTemplate(lmoInfo)

            Next

        End Sub


        Private Function ReadLonMarkObjectsFromServer(device As AXDevice, numberOfLonMarkObjects As Integer) As List(Of TemplateLmoInfo)

            Dim decoder As New MessageDecoder
            Dim getPropertyTransaction As BcpTransaction
            Dim lmoInfo As TemplateLmoInfo
            Dim lmoInfoList As New List(Of TemplateLmoInfo)

            ' Zero objects yields an empty list and, on the server path, an empty template file.
            ' The communication layer is cast with CType, so any layer that is not a
            ' CommunicationManager throws InvalidCastException.
            For lmoIndex As Integer = 0 To numberOfLonMarkObjects - 1
                ' Execute the transaction
                getPropertyTransaction = CType(Me.ObjectServer.CommunicationLayer, CommunicationManager).CreateTransaction(TransactionCommand.GetLmo, 1, lmoIndex, device)
                getPropertyTransaction.Execute()

                ' Read the information about the lon mark object
                lmoInfo = New TemplateLmoInfo
                ' ReceivedData is read as soon as Execute returns.
                decoder.Decode(lmoInfo, getPropertyTransaction.ReceivedData.Data)
                lmoInfoList.Add(lmoInfo)

                'Write to disk
                m_TemplateData.Write(BinaryConverter.GetBytes(getPropertyTransaction.ReceivedData.Data.Length), 0, 4)
                ' Each record is written as a 4-byte length followed by the reply bytes, the
                ' layout both disk readers expect; for example, a 20-byte reply adds 24 bytes to
                ' the stream.
                m_TemplateData.Write(getPropertyTransaction.ReceivedData.Data, 0, getPropertyTransaction.ReceivedData.Data.Length)

            Next

            Return lmoInfoList

        End Function

        ''' <summary>
        ''' Needs no object count, because it walks records until the end of the file. For example,
        ''' records of 20 and 30 bytes move the index 0, 4, 24, 28, 58, and the loop stops at a
        ''' 58-byte file length.
        ''' </summary>
        Public Shared Function GetDeviceTemplateFromDisk(fileName As String) As TemplateDeviceInfo

            Dim device As New TemplateDeviceInfo
            ' Read from disk
            Dim bytes As Byte() = My.Computer.FileSystem.ReadAllBytes(fileName)
            Dim currentByteIndex As Integer

            Dim decoder As New MessageDecoder

            ' THIS MUST BE ADJUSTED FOR EACH DEVICE
            Dim majorProtocolVersionNumber As Integer = If(bytes.Length > 6, CInt(bytes(6)), 0)
            While currentByteIndex < bytes.Length
                ' Read the lmo size
                Dim lmoSize As Integer = BinaryConverter.ToInt32(bytes, currentByteIndex, If(BitConverter.IsLittleEndian, Endianness.LittleEndian, Endianness.BigEndian))
                currentByteIndex += 4

                ' Read the LmoInfo
                Dim lmoInfo As New TemplateLmoInfo
                decoder.Decode(lmoInfo, bytes, currentByteIndex)
                device.LonMarkObjects.Add(lmoInfo)
                ' The index advances by the stored length, not by what the decoder consumed, so
                ' unread bytes at the end of a record are skipped.
                currentByteIndex += lmoSize

            End While
            Return device
        End Function

        ''' <summary>
        ''' Reads a fixed number of records from the start of the file and ignores any bytes after
        ''' them.
        ''' </summary>
        Private Function ReadLonMarkObjectsFromDisk(fileName As String, numberOfLonMarkObjects As Integer) As List(Of TemplateLmoInfo)

            Dim currentByteIndex As Integer
            Dim lmoInfoList As New List(Of TemplateLmoInfo)

            ' Read from disk
            Dim bytes As Byte() = My.Computer.FileSystem.ReadAllBytes(fileName)
            Dim decoder As New MessageDecoder

            ' THIS MUST BE ADJUSTED FOR EACH DEVICE

            For lmoIndex As Integer = 0 To numberOfLonMarkObjects - 1
                ' Read the lmo size
                Dim lmoSize As Integer = BinaryConverter.ToInt32(bytes, currentByteIndex, If(BitConverter.IsLittleEndian, Endianness.LittleEndian, Endianness.BigEndian))
                currentByteIndex += 4

                ' Read the LmoInfo
                Dim lmoInfo As New TemplateLmoInfo
                decoder.Decode(lmoInfo, bytes, currentByteIndex)
                lmoInfoList.Add(lmoInfo)
                currentByteIndex += lmoSize

            Next

            Return lmoInfoList

        End Function

        Private Sub SaveTemplateToDisk(fileName As String)

            Try
                ' Create the directory if needed
                If Not Directory.Exists(Path.GetDirectoryName(fileName)) Then
                    Directory.CreateDirectory(Path.GetDirectoryName(fileName))

                End If
                ' GetBuffer returns the whole internal array, including unused capacity; shrinking
                ' the capacity to the length makes that array hold exactly the written records.
                m_TemplateData.Capacity = CInt(m_TemplateData.Length)
                My.Computer.FileSystem.WriteAllBytes(fileName, m_TemplateData.GetBuffer, False)

            Catch ex As IOException
                ' Only IOException is caught and logged; other failures, such as
                ' UnauthorizedAccessException, reach the caller.
                ErrorManager.LogErrorBackgroundOnly(ex, "An error occurred when saving device template to disk.")

            End Try

        End Sub

        ''' <summary>
        ''' For example, ID "ab12" with data version 3.1 gives "AB12_3_1.bin" in the
        ''' Apps\&lt;CompanyName&gt;\BcsCommonFiles\Templates folder under the LonWorks root.
        ''' </summary>
        Private Function GetTemplateFileName(devicePid As String) As String

            ' Create the FilePath
            Dim fileName As String = devicePid.ToUpper & "_" & DeviceContext.DataVersion.Major & "_" & DeviceContext.DataVersion.Minor & ".bin"
            Dim pathRoot As String = CStr(My.Computer.Registry.GetValue(LonWorksPathKeyPath, LonWorksPathValueName, DefaultLonWorksPath))
            ' Registry.GetValue returns Nothing when the key is missing, so a missing key and an
            ' empty value both fall back to the default root.
            If String.IsNullOrEmpty(pathRoot) Then
                pathRoot = DefaultLonWorksPath

            End If
            pathRoot = Path.Combine(pathRoot, m_BcsTemplateFolder)
            Return Path.Combine(pathRoot, fileName)

        End Function


    End Class


End Namespace
