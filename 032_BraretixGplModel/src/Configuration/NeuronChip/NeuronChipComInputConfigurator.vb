' Builds one byte image of the wireless communication setup and writes it to the device as a file
' transfer. First, each wireless module gets a consecutive module select number starting at 2. The
' image then holds, in order: module ids (the fixed smart sensor id, then fourteen wireless
' slots), one type byte for each of those fifteen modules, five smart sensor output configurations
' and fourteen wireless input configurations, with empty slots padded. Output and input
' configurations are adjusted to the project's measurement system just before their raw bytes are
' copied.
Imports Braretix.Gpl.Info.ModuleSpecifications
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Configuration.NeuronChip
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Drf


Namespace Configuration.NeuronChip


    Friend Class NeuronChipComInputConfigurator

        ''' <summary>
        ''' Fixed slot counts: the image always has this many wireless id, type and input entries,
        ''' and this many output entries, however many resources exist.
        ''' </summary>
        Private Const NumberOfWirelessModules As Integer = 14
        Private Const NumberOfSmartSensorOutputs As Integer = 5
        ''' <summary>
        ''' Written into each wireless id slot that has no module.
        ''' </summary>
        Public Const NullModuleId As String = "00000000"
        Private Const SmartSensorModuleType As Integer = 1
        Private Const UnknownModuleType As Integer = 0
        Private Const OffsetLearnedModules As Integer = 4
        Private Const SmartSensorModuleId As String = "00000001"

        ''' <summary>
        ''' Writes the com input configuration of the smart sensor
        ''' </summary>
        ''' <param name="resourceManager">The resource manager.</param>
        ''' <param name="platform">CAUTION: the parameter is of type Platform and not PlatformInfo because the config is different. Previously the big platform was conresponding to the big PlatformInfo and same for the small platform. But now the biog platform is the Platform of the big PlatformInfo and the small PlatformInfo. A same resource manager allows to configure the big platform and the small platform.</param>
        Public Shared Sub WriteComInputsConfiguration(ByVal resourceManager As ResourceManager, ByVal platform As Platform)

            'write the file
            Dim logger = NLog.LogManager.GetLogger("PlatformTraceSource")

            logger.Info(My.Resources.Model_Strings.NeuronChipComInputConfigurator_WriteComInputsConfiguration_SendConfig)

            Dim wirelessModules As List(Of ResourceUsageInfo) = resourceManager.GetResources(GetType(NeuronChipWirelessModuleResource), True)
            Dim smartSensorModule As NeuronChipSmartSensorModuleResource = CType(resourceManager.GetResourceInfo(GetType(NeuronChipSmartSensorModuleResource), 0), NeuronChipSmartSensorModuleResource)

            '2 because module 0 is learn and 1 is smart sensor
            Dim currentAvailableModuleSelect As Integer = 2
            ' Numbers follow the order GetResources returns; e.g. three modules receive 2, 3 and
            ' 4.
            For Each resUsageInfo In wirelessModules
                Dim resource = CType(resUsageInfo, NeuronChipWirelessModuleResource)
                resource.AssignModuleSelectToInputs(currentAvailableModuleSelect)
                currentAvailableModuleSelect += 1
            Next

            Dim rawData As New List(Of Byte)

            Dim moduleIdList As New List(Of Byte)

            ' The smart sensor id always fills the first id slot, ahead of the wireless modules.
            moduleIdList.AddRange(NeuronChipWirelessModuleResource.ConvertModuleIdToBytes(SmartSensorModuleId))

            ' Slot i takes the i-th module in list order, and slots with no module get
            ' NullModuleId, so the id section's length does not depend on the module count.
            For i = 0 To NumberOfWirelessModules - 1
                If wirelessModules.Count > i Then
                    moduleIdList.AddRange(NeuronChipWirelessModuleResource.ConvertModuleIdToBytes(CStr(CType(CType(wirelessModules(i), NeuronChipWirelessModuleResource).ModuleID, ConfigurationProperty).Value)))
                Else
                    moduleIdList.AddRange(NeuronChipWirelessModuleResource.ConvertModuleIdToBytes(NullModuleId))
                End If
            Next
            moduleIdList.Add(SmartSensorModuleType)
            ' Type bytes follow the same slot order as the ids, with UnknownModuleType for empty
            ' slots; CByte throws OverflowException if a type value exceeds 255.
            For i = 0 To NumberOfWirelessModules - 1
                If wirelessModules.Count > i Then
                    moduleIdList.Add(CByte(CType(CType(wirelessModules(i), NeuronChipWirelessModuleResource).ModuleType, ConfigurationProperty).Value))
                Else
                    moduleIdList.Add(UnknownModuleType)
                End If
            Next
            rawData.AddRange(moduleIdList)

            ' Eight zero bytes stand in for each missing output or input configuration.
            Dim emptyData As Byte() = New Byte(7) {}

            Dim smartSensorOutputs As List(Of ResourceUsageInfo) = resourceManager.GetResources(GetType(NeuronChipSmartSensorOutputResource), True)
            ' Slots are matched by resource Index, not list position, and the first match wins;
            ' e.g. outputs with Index 0 and 3 fill those slots while 1, 2 and 4 get zeros.
            For i = 0 To NumberOfSmartSensorOutputs - 1
                Dim foundOutputConfig As NeuronChipSmartSensorOutputResource = Nothing
                For Each res As NeuronChipSmartSensorOutputResource In smartSensorOutputs
                    If res.Index = i Then
                        foundOutputConfig = res
                        Exit For
                    End If
                Next
                If foundOutputConfig IsNot Nothing Then
                    ' When field 1 holds 1 or 2, field 7 is set to 1 for a US project and 0
                    ' otherwise. This edits the resource's own configuration and must come before
                    ' reading RawValue so the written bytes include it.
                    If CType(CType(foundOutputConfig.ComInputConfig, ConfigurationProperty).RootFieldNode.Nodes(1), EnumTreeNode).NumericValue = 1 Or CType(CType(foundOutputConfig.ComInputConfig, ConfigurationProperty).RootFieldNode.Nodes(1), EnumTreeNode).NumericValue = 2 Then
                        If resourceManager.Project.MeasurementSystem = MeasurementSystem.US Then
                            CType(foundOutputConfig.ComInputConfig, ConfigurationProperty).RootFieldNode.Nodes(7).Value = 1
                        Else
                            CType(foundOutputConfig.ComInputConfig, ConfigurationProperty).RootFieldNode.Nodes(7).Value = 0
                        End If
                    End If
                    rawData.AddRange(CType(foundOutputConfig.ComInputConfig, ConfigurationProperty).RawValue)
                Else
                    rawData.AddRange(emptyData)
                End If
            Next

            Dim wirelessInputs As List(Of ResourceUsageInfo) = resourceManager.GetResources(GetType(NeuronChipWirelessInputResource), True)
            ' Same Index lookup and measurement-system adjustment as the outputs, over all
            ' fourteen wireless input slots.
            For i = 0 To NumberOfWirelessModules - 1
                Dim foundInputConfig As NeuronChipWirelessInputResource = Nothing
                For Each res As NeuronChipWirelessInputResource In wirelessInputs
                    If res.Index = i Then
                        foundInputConfig = res
                        Exit For
                    End If
                Next
                If foundInputConfig IsNot Nothing Then
                    If CType(CType(foundInputConfig.ComInputConfig, ConfigurationProperty).RootFieldNode.Nodes(1), EnumTreeNode).NumericValue = 1 Or CType(CType(foundInputConfig.ComInputConfig, ConfigurationProperty).RootFieldNode.Nodes(1), EnumTreeNode).NumericValue = 2 Then
                        If resourceManager.Project.MeasurementSystem = MeasurementSystem.US Then
                            CType(foundInputConfig.ComInputConfig, ConfigurationProperty).RootFieldNode.Nodes(7).Value = 1
                        Else
                            CType(foundInputConfig.ComInputConfig, ConfigurationProperty).RootFieldNode.Nodes(7).Value = 0
                        End If
                    End If
                    rawData.AddRange(CType(foundInputConfig.ComInputConfig, ConfigurationProperty).RawValue)
                Else
                    rawData.AddRange(emptyData)
                End If
            Next

            Dim transfer As New FileTransfer()
            transfer.Data = rawData.ToArray()
            transfer.FileIndex = 4
            transfer.StartPosition = 4
            ' A failed write, including a device that is not a LonDevice failing the cast, is
            ' logged and rethrown unchanged; success is logged only after WriteFtpFile returns.
            Try
                CType(platform.Device, LonDevice).WriteFtpFile(transfer)
                logger.Info(My.Resources.Model_Strings.NeuronChipComInputConfigurator_WriteComInputsConfiguration_Succeeded)
            Catch ex As Exception
                logger.[Error](My.Resources.Model_Strings.NeuronChipComInputConfigurator_WriteComInputsConfiguration_Failed)
                Throw
            End Try
        End Sub

    End Class
End Namespace
