' Compares the project copy and the device copy of a SmartSense simple-configuration resource as
' raw bytes and reports whether they differ. Both public entry points first run
' ValidateCanAnalyze, then look up the store path from the resource's read request URI. They then
' pass both byte arrays to CheckForChanges, which decides by presence, then by length, then by
' CRC32. PerformBriefAnalysis keeps only the changed flag, while PerformDetailedAnalysis also
' returns the ChangeInfo with file, folder, sizes or checksums and suggested synchronization
' actions.
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP2
Imports Braretix.Gpl.Model.Configuration.IP2.ChangeDetection
Imports Braretix.Gpl.Model.Configuration.IP2.Resource.Extensions
Imports Braretix.Gpl.Model.Configuration.IP2.SmartSense.Default
Imports Braretix.Shared.Encryption
Imports System.IO

Namespace Global.Braretix.Gpl.Configuration.IP2.ChangeDetection

    ''' <summary>
    ''' Accepts only IP2SmartSenseSimpleConfigurationResource or a derived type, and only
    ''' BinaryResourceConfigurationData on either side.
    ''' </summary>
    Public Class IP2SmartSenseSimpleConfigurationStoreConfigurationAnalyzer
        Implements IIP2ResourceConfigurationAnalyzer

        ''' <summary>
        ''' Private, but still reachable through the interface; IsAssignableFrom accepts the exact
        ''' type and any subclass.
        ''' </summary>
        Private Function CanAnalyze(resourceType As Type) As Boolean Implements IIP2ResourceConfigurationAnalyzer.CanAnalyze
            Return GetType(IP2SmartSenseSimpleConfigurationResource).IsAssignableFrom(resourceType)
        End Function

        ''' <summary>
        ''' Null project or device data passes, because a missing side is reported later as a
        ''' change; non-null data must be BinaryResourceConfigurationData so the DirectCast calls in
        ''' both analysis methods succeed.
        ''' </summary>
        Private Sub ValidateCanAnalyze(resource As IIP2Resource, projectConfig As IResourceConfigurationData, deviceConfig As IResourceConfigurationData)

            If resource Is Nothing Then
                Throw New ArgumentNullException("resource", String.Format("{0} argument cannot be null", NameOf(resource)))
            End If

            If Not CanAnalyze(resource.GetType()) Then
                Throw New ArgumentException(String.Format("{0} cannot be use to analyze resources of type {1}", GetType(IIP2ResourceConfigurationAnalyzer).FullName, resource.GetType().FullName), "resource")
            End If

            If projectConfig IsNot Nothing AndAlso Not TypeOf (projectConfig) Is BinaryResourceConfigurationData Then
                Throw New ArgumentException(String.Format("{0} cannot use project data of type {1} to perform analysis", Me.GetType().FullName, projectConfig.GetType().FullName), "projectConfig")
            End If

            If deviceConfig IsNot Nothing AndAlso Not TypeOf (deviceConfig) Is BinaryResourceConfigurationData Then
                Throw New ArgumentException(String.Format("{0} cannot use device data of type {1} to perform analysis", Me.GetType().FullName, deviceConfig.GetType().FullName), "deviceConfig")
            End If

        End Sub


        Public Function PerformBriefAnalysis(resource As IIP2Resource, projectConfig As IResourceConfigurationData, deviceConfig As IResourceConfigurationData) As IP2ResourceConfigurationAnalysis Implements IIP2ResourceConfigurationAnalyzer.PerformBriefAnalysis
            ValidateCanAnalyze(resource, projectConfig, deviceConfig)
            Dim storePath As String = Nothing
            ' The store path is looked up under the key "Read" followed by the project
            ' configuration's context, or the device configuration's when the project has none.
            ' The returned success flag is not checked.
            resource.TryGetComponentRequestAbsoluteUri("Read" + If(projectConfig, deviceConfig).Context, storePath)

            ' CheckForChanges fills this, but the brief result discards it and keeps only the
            ' Boolean.
            Dim details As ChangeInfo = Nothing
            ' The null-conditional ?. turns an absent configuration into a Nothing byte array,
            ' which CheckForChanges reads as a missing side.
            Dim hasChanges = CheckForChanges(storePath, DirectCast(projectConfig, BinaryResourceConfigurationData)?.BinaryData, DirectCast(deviceConfig, BinaryResourceConfigurationData)?.BinaryData, details)
            Return New IP2ResourceConfigurationAnalysis(resource, projectConfig, deviceConfig, hasChanges)

        End Function

        Public Function PerformDetailedAnalysis(resource As IIP2Resource, projectConfig As IResourceConfigurationData, deviceConfig As IResourceConfigurationData) As IP2ResourceConfigurationDetailedAnalysis Implements IIP2ResourceConfigurationAnalyzer.PerformDetailedAnalysis
            ValidateCanAnalyze(resource, projectConfig, deviceConfig)
            Dim storePath As String = Nothing
            ' The path only supplies the file and folder names shown in the change details.
            resource.TryGetComponentRequestAbsoluteUri("Read" + If(projectConfig, deviceConfig).Context, storePath)

            Dim details As ChangeInfo = Nothing
            Dim hasChanges = CheckForChanges(storePath, DirectCast(projectConfig, BinaryResourceConfigurationData)?.BinaryData, DirectCast(deviceConfig, BinaryResourceConfigurationData)?.BinaryData, details)
            Return New IP2ResourceConfigurationDetailedAnalysis(resource, projectConfig, deviceConfig, hasChanges, details)
        End Function


        ''' <summary>
        ''' Cases are tested in order: device-only data, project-only data, differing lengths, then
        ''' CRC equality; every branch assigns info.
        ''' </summary>
        Private Function CheckForChanges(storePath As String, projectConfig As Byte(), deviceConfig As Byte(), ByRef info As ChangeInfo) As Boolean

            ' Trim / from begining of store path
            storePath = storePath.Trim("/"c)

            Dim hasChanges As Boolean
            ' For example, "/a/b/store.bin" trims to "a/b/store.bin", giving filename "store.bin";
            ' removing it leaves "a/b/", and TrimEnd yields folder "a/b".
            Dim filename As String = Path.GetFileName(storePath)
            Dim folder As String = storePath.Replace(filename, [String].Empty).TrimEnd("/"c)

            If projectConfig Is Nothing AndAlso deviceConfig IsNot Nothing Then
                ' Project file is missing
                Dim detail As New ChangeDetail(filename, folder, "Unexpected data", [String].Empty, String.Format("{0} Bytes", deviceConfig.Length))
                ' The device holds data the project lacks, so Read is the single suggested action,
                ' and only the device side shows a size such as "512 Bytes".
                info = New ChangeInfo("Unexpected data", {detail}, {ChangeSynchronizationAction.Read})
                hasChanges = True

            ElseIf projectConfig IsNot Nothing AndAlso deviceConfig Is Nothing Then
                ' Device file is missing
                Dim detail As New ChangeDetail(filename, folder, "Data missing", String.Format("{0} Bytes", projectConfig.Length), [String].Empty)
                ' This creates a one-element array holding the enum's default value, not an empty
                ' array.
                info = New ChangeInfo("Data missing", {detail}, New ChangeSynchronizationAction(0) {})
                hasChanges = True


            ElseIf projectConfig.Length <> deviceConfig.Length Then
                ' Lenght mismatch
                Dim detail As New ChangeDetail(filename, folder, "Data mismatch", String.Format("{0} Bytes", projectConfig.Length), String.Format("{0} Bytes", deviceConfig.Length))
                ' Nothing in an enum array becomes the enum's default value, so the array has two
                ' entries.
                info = New ChangeInfo("Data mismatch", {detail}, {ChangeSynchronizationAction.Read, Nothing})
                hasChanges = True

            Else
                ' Data matches on leght, try CRC
                Using crc = New CRC32()

                    Dim hashProject As Byte() = crc.ComputeHash(projectConfig)

                    Dim hashDevice As Byte() = crc.ComputeHash(deviceConfig)

                    ' Only the first four bytes of each hash are compared, read in the machine's
                    ' byte order by BitConverter.
                    Dim crcproject As Integer = BitConverter.ToInt32(hashProject, 0)
                    Dim crcdevice As Integer = BitConverter.ToInt32(hashDevice, 0)

                    If crcproject <> crcdevice Then
                        ' CRC mismatch
                        Dim detail As New ChangeDetail(filename, folder, "Data mismatch", String.Format("CRC={0:X4}", crcproject), String.Format("CRC={0:X4}", crcdevice))
                        info = New ChangeInfo("Data mismatch", {detail}, {ChangeSynchronizationAction.Read, Nothing})
                        hasChanges = True

                    Else
                        ' Data matches, no need to check details for this one
                        info = New ChangeInfo("No differences found")
                        hasChanges = False
                    End If

                End Using

            End If
            Return hasChanges
        End Function

    End Class
End Namespace
