Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.ShortStack
Imports Braretix.Network.Data.Lon
Imports System.ComponentModel
Imports Braretix.Shared.Tools
Imports Braretix.Network.Data

Namespace Configuration.ShortStack

    ''' <summary>
    ''' Represents a ShortStack platform resource.
    ''' </summary>
    <Serializable()> _
    <PlatformResource(GetType(ShortStackPlatform))> _
    Public MustInherit Class ShortStackResource
        Inherits BinaryConfigurableResource
        Implements IPointInfoProvider

#Region "Private Fields"

        ''' <summary>
        ''' This field is not serialized, so a deserialized resource starts with Nothing. The
        ''' property getter creates an empty list on first access. The read and write paths check
        ''' the field itself and skip all configuration property work while it is Nothing.
        ''' </summary>
        <NonSerialized()> _
        Private m_ConfigurationPropertyBindings As List(Of ConfigurationPropertyBindingInfo)

#End Region


#Region "Overridden Properties"

        ''' <summary>
        ''' Gets the configuration endianness of this resource.
        ''' </summary>
        Public Overrides ReadOnly Property ConfigurationEndianness As Endianness
            Get
                ' This applies to the binary file data only. Configuration properties take
                ' their value's bytes as its nodes hold them, in the device's order.
                Return Endianness.LittleEndian
            End Get
        End Property

#End Region

#Region "Public Properties"

        ' Configuration Daisy chain properties

        ''' <summary>
        ''' Gets the list of configuration property bindings.
        ''' </summary>
        ''' <remarks>There is no EditorAttribute here because using the default String editor will display invalid text.</remarks>
        Public ReadOnly Property ConfigurationPropertyBindings As List(Of ConfigurationPropertyBindingInfo)
            Get
                If Me.m_ConfigurationPropertyBindings Is Nothing Then
                    Me.m_ConfigurationPropertyBindings = New List(Of ConfigurationPropertyBindingInfo)
                End If

                Return Me.m_ConfigurationPropertyBindings
            End Get
        End Property

#End Region

#Region "Constructors"

        Protected Sub New(ByVal index As Integer)
            MyBase.New(index)
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the <see cref="ShortStackResource" /> class.
        ''' </summary>
        ''' <param name="info">The serialization info object.</param>
        ''' <param name="context">The streaming context.</param>
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)

        End Sub

#End Region

#Region "Overridden Methods"

        ''' <summary>
        ''' Gets the configuration data from the specified platform.
        ''' </summary>
        Protected Overrides Function GetConfigurationDataFromDevice(ByVal platform As Platforms.Platform) As IResourceConfigurationData
            ' Set an empty default array just in case we fail at writing anything
            Dim nConfigData As Byte()
            ' This zero-length array is returned whenever a check below skips the read: no
            ' attribute, no template entry, a device version below the minimum (ignored in debug
            ' builds), or unmet requirements. The read offset is FileOffset + ElementLength *
            ' Index + OffsetBefore, e.g. 100 + 12 * 3 + 2 = 138, and TotalLength bytes are read
            ' from there.
            ReDim nConfigData(-1)


            ' Find the ILonService
            Dim nLonService As ILonService = CType(platform.Device, INetworkObject).GetService(Of ILonService)()


            ' Check if the resource actually has a ConfigurationInfoAttribute
            If Me.GetType().IsDefined(GetType(ResourceConfigurationInfoAttribute), True) Then
                ' Retrieve the resource configuration info
                Dim nResourceConfigurationInfo As ResourceConfigurationInfoAttribute = CType(Me.GetType().GetCustomAttributes(GetType(ResourceConfigurationInfoAttribute), True)(0), ResourceConfigurationInfoAttribute)

                ' Get the MemoryMapComponent
                Dim nMemoryMapComponent As Platforms.Common.DeviceTemplates.MemoryMapComponent = CType(CType(platform, Platforms.ShortStack.ShortStackPlatform).DeviceTemplate.GetComponent(GetType(Platforms.Common.DeviceTemplates.MemoryMapComponent)), Platforms.Common.DeviceTemplates.MemoryMapComponent)

                ' Retrieve the device template configuration entry                
                Dim nMemoryMapEntry As Platforms.Common.DeviceTemplates.MemoryMapEntry = nMemoryMapComponent.GetEntry(nResourceConfigurationInfo.ComponentName)

                ' If it is null, the entry simply is not defined for the current template...
                If nMemoryMapEntry IsNot Nothing Then

                    ' If it is not null, we can proceed.
                    ' Make sure the device supports this resource (we are running a compatible firmware)
                    If (Platforms.Platform.IsDebugVersion OrElse (platform.DeviceVersion >= nMemoryMapEntry.MinimumVersion)) Then

                        ' Verify the requirements
                        If platform.SupportsRequirements(nMemoryMapEntry.Requirements) Then
                            ' Calculate offset
                            Dim nFileOffset As Integer = nMemoryMapEntry.FileOffset + (nMemoryMapEntry.ElementLength * Me.Index) + nMemoryMapEntry.OffsetBefore

                            ' Read the full buffer
                            nConfigData = nLonService.ReadFtpFile(nMemoryMapEntry.FileId, nFileOffset, nMemoryMapEntry.TotalLength)

                        End If

                    End If
                End If
            End If


            Return New BinaryResourceConfigurationData(nConfigData)
        End Function

        ''' <summary>
        ''' Configures a device.
        ''' </summary>
        ''' <param name="platform">The platform containing the device.</param>
        ''' <remarks>The default implementation proceeds to write the configuration 
        ''' data to the configuration file port contained in the specified platform. 
        ''' The override simply forwards the call to <see cref="BinaryConfigurableResource.InternalConfigureDevice"/>.</remarks>
        Protected Overrides Sub InternalConfigureDevice(ByVal platform As Platforms.Platform)
            ' Call the finalise method before writing the config to the device.
            MyBase.InternalConfigureDevice(platform)

            ' We need to call it in this order because the configuration properties must be written before...
            Me.WriteConfigurationProperties(CType(platform, ShortStackPlatform))
        End Sub

        ''' <summary>
        ''' Writes the configuration data to the device.
        ''' </summary>
        ''' <param name="platform">The platform referencing the targeted device.</param>
        ''' <param name="data">The configuration data to be written.</param>
        ''' <exception cref="ArgumentException">If <paramref name="data"/> does not match expectations.</exception>
        Protected Overrides Sub WriteConfigurationDataToDevice(ByVal platform As Platforms.Platform, ByVal data As IResourceConfigurationData)
            ' Find the ILonService
            Dim nLonService As ILonService = CType(platform.Device, INetworkObject).GetService(Of ILonService)()

            ' Cast data
            Dim nBinaryData As IBinaryResourceConfigurationData = TryCast(data, IBinaryResourceConfigurationData)

            ' Check cast result
            If nBinaryData Is Nothing Then
                ' Only IBinaryResourceConfigurationData is accepted, and this is checked before
                ' any file access. Past this check, OnSuccessfulConfigurationWrite runs whether or
                ' not the template checks let the write happen.
                Throw New ArgumentException(String.Format("Incompatible data type. Expected: {0}, Actual: {1}.", GetType(IBinaryResourceConfigurationData).Name, data.GetType().Name))
            End If


            ' Check if the resource actually has a ConfigurationInfoAttribute
            If Me.GetType().IsDefined(GetType(ResourceConfigurationInfoAttribute), True) Then
                ' Retrieve the resource configuration info
                Dim nResourceConfigurationInfo As ResourceConfigurationInfoAttribute = CType(Me.GetType().GetCustomAttributes(GetType(ResourceConfigurationInfoAttribute), True)(0), ResourceConfigurationInfoAttribute)

                ' Get the MemoryMapComponent
                Dim nMemoryMapComponent As Platforms.Common.DeviceTemplates.MemoryMapComponent = CType(CType(platform, Platforms.ShortStack.ShortStackPlatform).DeviceTemplate.GetComponent(GetType(Platforms.Common.DeviceTemplates.MemoryMapComponent)), Platforms.Common.DeviceTemplates.MemoryMapComponent)

                ' Retrieve the device template configuration entry                
                Dim nMemoryMapEntry As Platforms.Common.DeviceTemplates.MemoryMapEntry = nMemoryMapComponent.GetEntry(nResourceConfigurationInfo.ComponentName)

                ' If it is null, the entry simply is not defined for the current template...
                If nMemoryMapEntry IsNot Nothing Then

                    ' If it is not null, we can proceed.
                    ' Make sure the device supports this resource (we are running a compatible firmware)
                    If (Platforms.Platform.IsDebugVersion OrElse (platform.DeviceVersion >= nMemoryMapEntry.MinimumVersion)) Then

                        ' Verify the requirements
                        If platform.SupportsRequirements(nMemoryMapEntry.Requirements) Then
                            ' Calculate offset
                            Dim nFileOffset As Integer = nMemoryMapEntry.FileOffset + (nMemoryMapEntry.ElementLength * Me.Index) + nMemoryMapEntry.OffsetBefore

                            ' Write the data to the ftp file
                            nLonService.WriteFtpFile(nMemoryMapEntry.FileId, nFileOffset, nBinaryData.BinaryData)

                        End If

                    End If
                End If
            End If

            ' Notify that the configuration was successfully written.
            Me.OnSuccessfulConfigurationWrite(platform)
        End Sub

#End Region

#Region "Public Methods"

        ' Configuration Daisy chain methods

        ''' <summary>
        ''' Writes the configuration properties to the specified platform.
        ''' </summary>
        ''' <param name="platform">The platform to write to.</param>
        Protected Overridable Sub WriteConfigurationProperties(ByVal platform As ShortStackPlatform)
            ' All bindings are resolved first and Write runs once for the batch. A missing
            ' configuration property throws before Write, so nothing from this call reaches the
            ' device.
            If Me.m_ConfigurationPropertyBindings IsNot Nothing Then
                Dim nLonService = CType(platform.Device, INetworkObject).GetService(Of ILonService)()

                Dim nCpManager = nLonService.CreateMultipleConfigurationPropertyManager()

                For Each nBinding In Me.m_ConfigurationPropertyBindings
                    If Me.IsConfigurationPropertyBindingValid(nBinding) Then
                        Dim nCp = CType(nLonService.GetObjectFromQuery(nBinding.ConfigurationPropertyQueryPath, False), ILonDataObject)

                        If nCp Is Nothing Then
                            Throw New InvalidOperationException("Unable to find the ConfigurationProperty using the query """ + nBinding.ConfigurationPropertyQueryPath + """.")
                        Else
                            ' The cast requires the bound ResourceProperty to be a
                            ' DrfConfigurationProperty. Its Format is applied before the raw value
                            ' is assigned.
                            Dim nFieldsEndianness = CType(nBinding.ResourceProperty, DrfConfigurationProperty).Format

                            nCp.ChangeFormat(nFieldsEndianness, True)

                            Me.SetConfigurationPropertyDataToWrite(nCp, nBinding.ResourceProperty)

                            nCpManager.AddConfigurationProperty(nCp)
                        End If
                    End If
                Next

                nCpManager.Write()
            End If
        End Sub

        ''' <summary>
        ''' Indicates whether or not the specified configuration property binding is valid / relevant.
        ''' </summary>
        ''' <param name="binding">The configuration property binding to evaluate.</param>
        ''' <returns>True if the binding should be written to the device. False otherwise.</returns>
        ''' <remarks>In order to change the default behaviour in a derived resource, simply override this method.</remarks>
        Public Overridable Function IsConfigurationPropertyBindingValid(ByVal binding As ConfigurationPropertyBindingInfo) As Boolean
            ' The default accepts every binding. Only the write path consults this; reads include
            ' all bindings.
            Return True
        End Function

        ''' <summary>
        ''' Sets the configuration property data to write.
        ''' </summary>
        Public Overridable Sub SetConfigurationPropertyDataToWrite(ByVal configurationProperty As IConfigurationProperty, ByVal resourceProperty As ResourceProperty)
            ' The value's bytes as its nodes hold them (the device's order, field by field), as
            ' ReadConfigurationFromDevice takes them back.
            CType(configurationProperty, ILonDataObject).RawValue = resourceProperty.GetBinaryData(Endianness.LittleEndian)
        End Sub

        ''' <summary>
        ''' Gets the configuration property binding info for the specified resource property.
        ''' </summary>
        ''' <param name="resourceProperty">The resource property to retrieve the info for.</param>
        ''' <returns>The configuration property binding info for the specified resource property if any. Nothing otherwise.</returns>
        Public Overridable Function GetConfigurationPropertyBindingInfo(ByVal resourceProperty As ResourceProperty) As ConfigurationPropertyBindingInfo
            ' This uses the property, so it creates the empty list when none exists. It matches by
            ' reference and returns the first hit.
            For Each nBindingInfo In Me.ConfigurationPropertyBindings
                If nBindingInfo.ResourceProperty Is resourceProperty Then
                    Return nBindingInfo
                End If
            Next

            Return Nothing
        End Function

        Public Overrides Sub ReadConfigurationFromDevice(ByVal platform As Platforms.Platform)
            ' The base file read runs before the configuration property values are applied.
            MyBase.ReadConfigurationFromDevice(platform)

            If Me.m_ConfigurationPropertyBindings IsNot Nothing Then
                Dim nLonService = CType(platform.Device, INetworkObject).GetService(Of ILonService)()

                ' This is keyed by data object, so two bindings resolving to the same instance
                ' make Add throw ArgumentException.
                Dim nDataObjectLookup As New Dictionary(Of ILonDataObject, ConfigurationPropertyBindingInfo)()

                Dim nCpManager = nLonService.CreateMultipleConfigurationPropertyManager()

                For Each nBinding In Me.m_ConfigurationPropertyBindings
                    Dim nCp = CType(nLonService.GetObjectFromQuery(nBinding.ConfigurationPropertyQueryPath, False), ILonDataObject)

                    If nCp Is Nothing Then
                        Throw New InvalidOperationException("Unable to find the ConfigurationProperty using the query """ + nBinding.ConfigurationPropertyQueryPath + """.")
                    Else
                        ' SCPTsndDelta structures are neither read nor updated, so their resource
                        ' property keeps its current value.
                        If nCp.RootFieldNode.IsStructure AndAlso String.Equals(CType(nCp, INetworkObject).Name, "SCPTsndDelta") Then
                            '' -> Cannot read struct !
                        Else
                            nDataObjectLookup.Add(nCp, nBinding)

                            nCpManager.AddConfigurationProperty(nCp)
                        End If
                    End If
                Next

                ' This is a single batch read. Values are copied into the resource properties only
                ' after it returns.
                nCpManager.Read(True)

                For Each nDataObject In nDataObjectLookup
                    nDataObject.Value.ResourceProperty.SetBinaryData(nDataObject.Key.RawValue, Endianness.LittleEndian, False)
                Next
            End If
        End Sub

#End Region

#Region " IPointInfoProvider Implementation "

        Public Function GetPointInformation() As PointInfo Implements IPointInfoProvider.GetPointInformation
            Dim nPointTypeIdArray() As PointTypeIdAttribute = DirectCast(Me.GetType().GetCustomAttributes(GetType(PointTypeIdAttribute), True), PointTypeIdAttribute())

            ' The id is 0 when the type has no PointTypeIdAttribute. With several attributes, the
            ' first returned is used.
            Dim nPointTypeId = 0
            If nPointTypeIdArray.Length >= 1 Then
                nPointTypeId = nPointTypeIdArray(0).PointTypeId
            End If

            ' Spaces are removed from the display name, e.g. "Room Sensor" becomes "RoomSensor".
            Return New PointInfo(ResourceManager.GetResourceDisplayName(Me.GetType()).Replace(" ", ""), Me.Name, nPointTypeId, Me.Index, Me.GetIndexToDisplay)
        End Function

#End Region

    End Class

End Namespace
