' Produces LonWorks device templates for a program id. The main path loads the stored XML template
' for that id into a Xif manager. It then loads a project file with a ShortStack platform whose
' device carries the same id, and copies the project's configuration property values, network
' variable display names and formats into the template. Finally it writes the template XML as a
' single-entry compressed file, with an optional change log beside it. Other members convert
' template XML to XIF text, write XIF files, read a compressed template back, and register
' templates with an LNS network.
Imports System.Configuration
Imports System.IO
Imports System.Text
Imports System.Windows.Forms
Imports RALNEZO.Gpl.Info
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Lns
Imports Braretix.Network.Data.Lon.AX
Imports Braretix.Network.Data.Lon.Xif
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Tools

Namespace Platforms.ShortStack
    Public Class ShortStackXifBuilder
        ''' <summary>
        ''' Extension for compressed templates; the methods below write to whatever path they are
        ''' given and do not apply it themselves.
        ''' </summary>
        Public Const CompressedXmlFileExtension As String = "Xdt"

        ''' <summary>
        ''' The template and project must both load before UpdateData runs. The file is saved only
        ''' after UpdateData returns True, and UpdateData throws on failure, so a failed update
        ''' leaves any existing output untouched. When trackingChanges is False, the dictionary
        ''' stays Nothing and no log is written.
        ''' </summary>
        Public Sub BuildCompressedXmlDeviceTemplate(ByVal programId As String, ByVal xdtFilePath As String, ByVal gfxFilePath As String, ByVal internalFileName As String, ByVal trackingChanges As Boolean)
            Dim xifManager As Xif.XifManager = Me.LoadXmlTemplate(programId, xdtFilePath)
            ' The log sits beside the output; for example, C:\t\dev.xdt gives C:\t\dev.log.
            Dim logFilePath As String = System.IO.Path.ChangeExtension(xdtFilePath, "log")
            Dim project As Project = Me.LoadProject(programId, gfxFilePath)
            Dim dic As SortedDictionary(Of Integer, String) = Nothing
            If trackingChanges Then dic = New SortedDictionary(Of Integer, String)
            If Me.UpdateData(project, xifManager, dic) Then
                Me.SaveCompressedDeviceTemplate(xifManager, xdtFilePath, internalFileName)
                ' In the header, {3} is the current time, {2} a newline, {0} the gfx path and {1}
                ' the program id.
                Me.RegisterChanges(dic, logFilePath, String.Format("Date: {3}{2}Source gfx file: '{0}'{2}Xif PID '{1}'{2}", gfxFilePath, programId, System.Environment.NewLine, System.DateTime.Now.ToString()))
            End If
        End Sub

        ''' <summary>
        ''' Repackages the stored XML template for the program id without applying any project data.
        ''' </summary>
        Public Sub BuildCompressedXmlDeviceTemplate(ByVal programId As String, ByVal xdtFilePath As String, ByVal internalFileName As String)
            Dim xifManager As Xif.XifManager = Me.LoadXmlTemplate(programId, xdtFilePath)
            Me.SaveCompressedDeviceTemplate(xifManager, xdtFilePath, internalFileName)
        End Sub

        ''' <summary>
        ''' Writes the header, then one line per recorded change in ascending key order of the
        ''' sorted dictionary. An empty dictionary writes a single "No change found" line. Nothing
        ''' is written when tracking is off or the file name is empty.
        ''' </summary>
        Private Sub RegisterChanges(ByVal dic As SortedDictionary(Of Integer, String), ByVal fileName As String, ByVal header As String)
            If dic IsNot Nothing AndAlso Not String.IsNullOrEmpty(fileName) Then
                Dim logs As String = header
                If dic.Count > 0 Then
                    For Each info As String In dic.Values
                        logs += String.Format("{0}{1}", System.Environment.NewLine, info)
                    Next
                Else
                    logs += String.Format("{0}{1}", System.Environment.NewLine, "No change found")
                End If
                Me.SaveFile(logs, fileName)
            End If
        End Sub

        ''' <summary>
        ''' Write failures are logged and rethrown, so a returned value always follows a completed
        ''' write.
        ''' </summary>
        Private Function SaveFile(ByVal value As String, ByVal fileName As String) As Boolean
            Try
                File.WriteAllText(fileName, value)
            Catch ex As Exception
                ErrorManager.LogError(ex)
                Throw
            End Try
            Return True
        End Function

        ''' <summary>
        ''' Serializes the manager's current XML, encodes it as UTF-8 and compresses it into
        ''' fileName as one entry named internalName. The target folder is created first, and
        ''' FileMode.Create overwrites an existing file.
        ''' </summary>
        Private Function SaveCompressedDeviceTemplate(ByVal xifManager As Xif.XifManager, ByVal fileName As String, ByVal internalName As String) As Boolean
            Dim result As Boolean = False

            Dim builder As New Xif.XmlTemplateBuilder
            Dim xmlTemplate As String = xifManager.XifBuilder.BuildXml()

            Dim xmlTemplateStream As Stream = New MemoryStream(Encoding.UTF8.GetBytes(xmlTemplate), True)
            Dim directory As String = System.IO.Path.GetDirectoryName(fileName)
            If Not System.IO.Directory.Exists(directory) Then System.IO.Directory.CreateDirectory(directory)
            Using fs As IO.FileStream = New IO.FileStream(fileName, IO.FileMode.Create)
                ZipCompressionTools.CompressStream(xmlTemplateStream, fs, internalName)
            End Using

            Return result
        End Function

        ''' <summary>
        ''' Reverses the save: decompresses the file and decodes only the first entry as UTF-8. An
        ''' archive with no entries makes the index lookup throw.
        ''' </summary>
        Public Function OpenCompressedXmlDeviceTemplate(ByVal fileName As String) As String
            Dim result As String

            Dim decompressed As New List(Of IZipEntry)

            Using fs As New IO.FileStream(fileName, IO.FileMode.Open)
                decompressed = ZipCompressionTools.DecompressStreams(fs)
                Dim decompressedZip As List(Of ZipEntry) = decompressed.ConvertAll(Of ZipEntry)(Function(x) New ZipEntry(x.Name, x.Stream))
                Dim txtBytesContent As Byte() = ReadStream(decompressedZip(0).Stream)
                result = System.Text.Encoding.UTF8.GetString(txtBytesContent)
            End Using

            Return result
        End Function

        ''' <summary>
        ''' Reads in 4096-byte chunks until Read returns 0, copying only the bytes actually read. A
        ''' final short read of 100 bytes therefore adds just 100, not the whole buffer.
        ''' </summary>
        Private Function ReadStream(ByVal source As Stream) As Byte()
            Dim byToReturn As New List(Of Byte)
            Dim byRead(&H1000 - 1) As Byte
            Dim iAmountRead As Integer = source.Read(byRead, 0I, byRead.Length)
            While iAmountRead > 0
                For i As Integer = 0 To iAmountRead - 1
                    byToReturn.Add(byRead(i))
                Next
                iAmountRead = source.Read(byRead, 0, byRead.Length)
            End While
            Return byToReturn.ToArray
        End Function

        ''' <summary>
        ''' Creates the target folder if needed, then writes the XIF text built from the template.
        ''' Failures reach the caller, so True is the only value returned.
        ''' </summary>
        Public Function CreateXifFile(ByVal xmlTemplate As String, ByVal xifFilePath As String) As Boolean
            Dim result As Boolean = False

            Dim xifFolderPath As String = System.IO.Path.GetDirectoryName(xifFilePath)
            If Not System.IO.Directory.Exists(xifFolderPath) Then
                Try
                    System.IO.Directory.CreateDirectory(xifFolderPath)
                Catch ex As Exception
                    Throw
                End Try
            End If

            Try
                ' The XIF is built under the bare file name, such as dev.xif, not the full path.
                System.IO.File.WriteAllText(xifFilePath, Me.ConvertXmlToXif(xmlTemplate, System.IO.Path.GetFileName(xifFilePath)))
                result = True
            Catch ex As Exception
                Throw
            End Try

            Return result
        End Function

        ''' <summary>
        ''' Builds a separate Xif manager from the template text, reads the template under the given
        ''' name, and renders XIF text. Errors are logged and rethrown rather than returned as an
        ''' empty string.
        ''' </summary>
        Public Function ConvertXmlToXif(ByVal xmlTemplate As String, ByVal name As String) As String
            Dim xifContent As String = String.Empty
            Dim xifManager As Xif.XifManager = Nothing
            Try
                xifManager = New Xif.XifManager(xmlTemplate, True, False)
                xifManager.XifBuilder.ReadXmlTemplateFile(xifManager.XmlSource, name)
                xifContent = xifManager.XifBuilder.BuildXifFile()
            Catch ex As Exception
                ErrorManager.LogError(ex)
                Throw
            End Try

            Return xifContent
        End Function

        ''' <summary>
        ''' Writes the XIF into a fresh temporary folder, registers it with the network, then
        ''' removes the folder. Cleanup errors are swallowed, so a failed delete leaves the folder
        ''' behind without failing the call. If creating the XIF throws, the cleanup is skipped.
        ''' </summary>
        Public Sub UpdateLnsDeviceTemplate(ByVal xmlTemplate As String, ByVal network As LnsNetwork, ByVal templateName As String)
            Dim tempFolderPath As String = GetTempDirectory()

            Dim xifFilePath As String = System.IO.Path.Combine(tempFolderPath, templateName & ".xif")
            If CreateXifFile(xmlTemplate, xifFilePath) Then
                network.AddDeviceTemplate(xmlTemplate, xifFilePath, templateName)
            End If

            Try
                ' Files are deleted first, then the directory itself recursively.
                Dim files As String() = IO.Directory.GetFiles(tempFolderPath, "*.*", IO.SearchOption.AllDirectories)
                For Each filePath As String In files
                    IO.File.Delete(filePath)
                Next
                IO.Directory.Delete(tempFolderPath, True)
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Registers an existing XIF file; nothing is created or deleted.
        ''' </summary>
        Public Sub UpdateLnsDeviceTemplate(ByVal xmlTemplate As String, ByVal network As LnsNetwork, ByVal templateName As String, ByVal xifFilePath As String)
            network.AddDeviceTemplate(xmlTemplate, xifFilePath, templateName)
        End Sub

        ''' <summary>
        ''' Probes Template0, Template1 and so on under the system temp path and creates the first
        ''' name that does not exist. For example, if Template0 and Template1 exist, Template2 is
        ''' created and returned.
        ''' </summary>
        Private Function GetTempDirectory() As String
            Dim tempIndex As Integer = 0
            Dim TempFolderPath As String = System.IO.Path.GetTempPath()
            While System.IO.Directory.Exists(System.IO.Path.Combine(TempFolderPath, String.Format("Template{0}", tempIndex)))
                tempIndex += 1
            End While
            TempFolderPath = System.IO.Path.Combine(TempFolderPath, String.Format("Template{0}", tempIndex))
            System.IO.Directory.CreateDirectory(TempFolderPath)
            Return TempFolderPath
        End Function

        ''' <summary>
        ''' Loads the project from file and attaches a ShortStack platform whose device has the same
        ''' program id used to choose the template. Errors are logged and rethrown.
        ''' </summary>
        Private Function LoadProject(ByVal programId As String, ByVal gfxFilePath As String) As Project
            Dim project As Project = Nothing

            Try
                Dim platform As Platform = New ShortStackPlatform(Me.CreateDevice(programId), Nothing)
                project = Project.FromFile(gfxFilePath)
                project.SetDevicePlatform(platform)
            Catch ex As Exception
                ErrorManager.LogError(ex)
                Throw
            End Try

            Return project
        End Function

        ''' <summary>
        ''' Builds an AXDevice with Nothing as its constructor argument and sets only its program
        ''' id.
        ''' </summary>
        Private Function CreateDevice(ByVal programId As String) As LonDevice
            Dim device As New AXDevice(Nothing)
            device.SetProgramId(New ProgramIdInfo(programId))
            Return device
        End Function

        ''' <summary>
        ''' A failing display name is shown in a message box and skipped; a failing CP write, a
        ''' format failure or any other error is logged and rethrown, stopping the update.
        ''' </summary>
        Private Function UpdateData(ByVal project As Project, ByVal xifManager As Xif.XifManager, ByVal dic As SortedDictionary(Of Integer, String)) As Boolean
            ' Every path other than a display-name failure throws, so False never reaches the
            ' caller.
            Dim result As Boolean = False

#Region "Configuration Properties"
            Try
                ' For each ShortStack resource, updates run in this order: configuration property
                ' values, then display names, then formats.
                Dim resources As List(Of ResourceUsageInfo) = project.ResourceManager.GetResources(GetType(ShortStackResource), True)
                For Each resource As ShortStackResource In resources
                    'Update CP
                    For Each binding As ConfigurationPropertyBindingInfo In resource.ConfigurationPropertyBindings
                        Dim cp As IConfigurationProperty = binding.GetConfigurationProperty()
                        Try
                            ' Values are written big-endian, so a 16-bit value 0x0102 is sent as
                            ' bytes 01 02. When tracking is on, the builder records changes in
                            ' dic.
                            xifManager.XifBuilder.SetConfigurationPropertyBinaryValue(cp, binding.ResourceProperty.GetBinaryData(Endianness.BigEndian), dic)
                        Catch ex As Exception
                            ' Wraps the error with the CP and resource names so the log shows
                            ' which binding failed, and keeps the original as the inner exception.
                            Throw New Exception(String.Format("Error of the cp {0} of the nv {1}: {2}.", cp.Name, resource.Name, ex.Message), ex)
                        End Try
                    Next
                    'Update Display Name
                    If TypeOf resource Is INetworkVariableChangeableName Then
                        For Each nvAndName As KeyValuePair(Of INetworkVariable, String) In CType(resource, INetworkVariableChangeableName).GetNetworkVariablesWithNames
                            Try
                                ' The target variable is found by its LonMark object name and
                                ' programmatic name, and its current format is passed along with
                                ' the new name.
                                xifManager.XifBuilder.SetNetworkVariableDisplayName(nvAndName.Key.LonMarkObject.Name, nvAndName.Key.ProgrammaticName, nvAndName.Value, nvAndName.Key.Format, dic)
                            Catch ex As Exception
                                MessageBox.Show(ex.ToString)
                            End Try
                        Next
                    End If

                    'Update Format (For the MultiVariableStateChangeDect)
                    If TypeOf resource Is INetworkVariableChangeableType Then
                        For Each nv As INetworkVariable In CType(resource, INetworkVariableChangeableType).GetNetworkVariables
                            ' Every variable of the resource gets the same format, which is taken
                            ' from the resource rather than from each variable.
                            xifManager.XifBuilder.SetNetworkVariableFormat(nv.LonMarkObject.Name, nv.ProgrammaticName, CType(resource, INetworkVariableChangeableType).Format, dic)
                        Next
                    End If

                Next
                result = True
            Catch ex As Exception
                ErrorManager.LogError(ex)
                Throw
            End Try
#End Region

            Return result
        End Function

        Private Function LoadXmlTemplate(ByVal programId As String, ByVal xifFilePath As String) As Xif.XifManager
            Dim xifManager As Xif.XifManager = Nothing
            Dim xmlTemplate As String = String.Empty
            Try
                ' Looks up the stored XML template by program id; when no template is found, the
                ' error names the id.
                xmlTemplate = LonXmlDeviceTemplateManager.GetTemplate(New ProgramIdInfo(programId))
                If String.IsNullOrEmpty(xmlTemplate) Then
                    Throw New Exception(String.Format("Xml template was not found for the program id '{0}'", programId))
                End If
                xifManager = New Xif.XifManager(xmlTemplate, True, False)
                If xifManager Is Nothing Then
                    Throw New Exception(String.Format("Failed to create Xif.XifManager."))
                End If
                If xifManager.XifBuilder Is Nothing Then
                    Throw New Exception(String.Format("Failed to create Xif.XifBuilder."))
                End If
                ' Reads the template into the builder under the given path before any update or
                ' save uses it.
                xifManager.XifBuilder.ReadXmlTemplateFile(xifManager.XmlSource, xifFilePath)
            Catch ex As Exception
                ErrorManager.LogError(ex)
                Throw
            End Try
            Return xifManager
        End Function
    End Class
End Namespace
