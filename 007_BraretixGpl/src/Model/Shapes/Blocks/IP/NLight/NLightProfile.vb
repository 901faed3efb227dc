' Defines two gateway blocks, NLightProfile and NLightDevice, and the build and send tasks that
' check and synchronize nLight resources. Each block binds to one limited resource through its
' "Index" property. It keeps a static hidden "Number" output and rebuilds per-object BACnet ports
' from that resource whenever UpdateContent runs. DeattachFromResource releases the resource and
' strips those ports back to the static ones. The channel build task warns when 'First bridge' and
' specific-bridge channels are mixed. The synchronization tasks run the nLight configuration
' synchronizer and recompile only when an in-sync index has changed.
Imports System.ComponentModel
Imports System.Drawing
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP.NLight
Imports Braretix.Gpl.Model.Shapes.Blocks.IP.NLight
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Shared.Collections
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.CustomEnumerations

Namespace Model.Shapes.Blocks.IP.NLight
    <Serializable>
    <SinglePlatformRequirement("IP")>
    <SinglePlatformRequirement("Template:NLightProfile")>
    <ContextualHelp(2003)>
    Public Class NLightProfile
        Inherits Block

        Implements ISelfResourceManageable, ILimitedResource, IResourceDrivenContent

        <NonSerialized>
        Private m_ResourceManagementEnabled As Boolean = True
        <NonSerialized>
        Private m_StaticInputPortCount As Integer
        <NonSerialized>
        Private m_StaticOutputPortCount As Integer

        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                ' Uses the bound resource's own display name only while the block sits in a
                ' document and a resource is assigned; otherwise it falls back to the generic
                ' display name of the resource type.
                If Document IsNot Nothing AndAlso IndexProperty.Resource IsNot Nothing Then
                    Return CType(IndexProperty.Resource, NLightProfileResource).GetDefaultNameToDisplay()
                Else
                    Return ResourceManager.GetResourceDisplayName(GetType(NLightProfileResource))
                End If
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As Image
            Return GetBlockImage("nLight")
        End Function

        Public Overrides ReadOnly Property Category As BlockCategory
            Get
                Return BlockCategory.Gateway
            End Get
        End Property

        Public ReadOnly Property IndexProperty As LimitedResourceProperty Implements ILimitedResource.IndexProperty
            Get
                ' Lookup of the LimitedResourceProperty added in CreateProperties under the same
                ' "Index" key.
                Return Properties("Index")
            End Get
        End Property

        Public Property Index As Integer Implements ILimitedResource.Index
            Get
                ' CInt conversion of the stored property value; UpdateContent treats -1 as an
                ' index that must not be overwritten.
                Return CInt(IndexProperty.Value)
            End Get
            Set(value As Integer)
                IndexProperty.Value = value
            End Set
        End Property

        Public ReadOnly Property ResourceType As Type Implements ILimitedResource.ResourceType
            Get
                Return GetType(NLightProfileResource)
            End Get
        End Property

        Private Property ResourceManagementEnabled As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
            Get
                Return m_ResourceManagementEnabled
            End Get
            Set(value As Boolean)
                m_ResourceManagementEnabled = value
            End Set
        End Property

        Public ReadOnly Property UseDynamicPortCreation As Boolean Implements IDynamicIOBlock.UseDynamicPortCreation
            Get
                Return True
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property NumberOutput As OutputPort
            Get
                ' Hidden static port created in CreatePorts; it is the one output kept when the
                ' dynamic ports are removed.
                Return CType(OutputPorts("Number"), OutputPort)
            End Get
        End Property


        Public Sub New()
            ' Builds the static port before the width is set, so the static counts are known
            ' before any resource content arrives.
            CreatePorts()
            Me.Width = 144
        End Sub


        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
            ' Port counts are not serialized, so the deserialization path rebuilds the static port
            ' and recounts them the same way the default constructor does.
            CreatePorts()
        End Sub

        Protected Overrides Sub CreateProperties()
            MyBase.CreateProperties()
            ' AutoAssign is off, so the block gets no resource index on its own; the resource is
            ' bound from outside and then pushed in through UpdateContent.
            Properties.Add(New LimitedResourceProperty("Index", Me.ResourceType) With {
                           .AutoAssign = False
                           })
        End Sub

        Private Sub CreatePorts()
            OutputPorts.Add(New OutputPort(Me, "Number", PortType.Digital))
            NumberOutput.Visible = False

            ' Recorded after the Number output is added, so the output boundary includes it and
            ' RemoveDynamicPorts never removes it.
            m_StaticInputPortCount = InputPorts.Count
            m_StaticOutputPortCount = OutputPorts.Count
        End Sub

        Public Overrides Function Clone() As Shape
            ' A fresh instance already carries the static port and counts; only the shape
            ' properties are copied, not the dynamic ports.
            Dim res = New NLightProfile()
            MyBase.CopyShapeProperties(res)
            Return res
        End Function

        Private Sub DeattachFromResource(resource As ConfigurableResource) Implements IResourceDrivenContent.DeattachFromResource
            ' Releases the resource first, then strips the dynamic ports so only the static Number
            ' output remains.
            Me.IndexProperty.ReleaseResource()

            ' Removes the dynamic ports.
            RemoveDynamicPorts()
        End Sub

        Public Sub UpdateContent(resource As ConfigurableResource) Implements IResourceDrivenContent.UpdateContent
            ' Backup state only once, otherwise content resize will fail
            Dim backupState = New BlockState(Me, BlockStateOptions.InputsOutputs Or BlockStateOptions.Links Or BlockStateOptions.PortVisibility)

            ' An index of -1 is left as is; only a different, assigned index is aligned to the
            ' resource's one before the ports are rebuilt.
            If Me.Index <> -1 AndAlso Me.Index <> resource.Index Then
                'This action (setting the property's value) will raise an event (CallPropertyChangedAction) in the action pool.
                'This event will trigger the OnPropertyChanged() method.
                Me.Index = resource.Index
            End If
            ' Removes the dynamic ports and create the new ones.
            RemoveDynamicPorts()

            If resource IsNot Nothing Then
                CreateDynamicPorts(CType(resource, NLightProfileResource))
            End If

            ' Restoring after the rebuild reapplies the links and port visibility captured before
            ' the ports were removed.
            backupState.Restore(Me)
        End Sub

        Private Sub RemoveDynamicPorts()
            ' Removes all the dynamic ports.
            If InputPorts.Count > 0 Then InputPorts.RemoveRange(m_StaticInputPortCount, InputPorts.Count - m_StaticInputPortCount)
            If OutputPorts.Count > 1 Then OutputPorts.RemoveRange(m_StaticOutputPortCount, OutputPorts.Count - m_StaticOutputPortCount)
        End Sub

        Private Sub CreateDynamicPorts(resource As NLightProfileResource)
            Dim objects = New List(Of NLightBacnetObjectResource)(resource.GetObjects())
            ' Sorting by object index keeps the port order stable, whatever order GetObjects
            ' returns.
            objects.Sort(Function(first, second) first.Index.CompareTo(second.Index))

            For Each gObj In objects
                ' Only value objects (AnalogValue, BinaryValue) are writable, so only they get an
                ' input port named after the object.
                If gObj.ObjectType = ObjectType.AnalogValue OrElse gObj.ObjectType = ObjectType.BinaryValue Then
                    InputPorts.Add(New InputPort(Me, gObj.ShortObjectName.Value, PortType.Digital))
                End If

                ' Create the output port.
                OutputPorts.Add(New OutputPort(Me, gObj.ShortObjectName.Value, PortType.Digital))

                ' Binary objects get a Boolean format on their main output; analog ones keep the
                ' default format.
                If gObj.ObjectType = ObjectType.BinaryInput OrElse gObj.ObjectType = ObjectType.BinaryValue Then OutputPorts(gObj.ShortObjectName.Value).Format = New BooleanFormat()

                ' Create the general Out of Service, Update (only for values), Fault & Reliability (only for inputs) output ports.
                OutputPorts.Add(New OutputPort(Me, gObj.ShortObjectName.Value & ".OutOfService", PortType.Digital) With {
                                    .Visible = False})

                ' Worked example: an AnalogValue named "L1" yields input "L1" and outputs "L1",
                ' "L1.OutOfService" and "L1.Update"; a BinaryInput "S1" yields outputs "S1"
                ' (Boolean), "S1.OutOfService", "S1.Fault" and "S1.Reliability". Every companion
                ' port starts hidden.
                If gObj.ObjectType = ObjectType.AnalogValue OrElse gObj.ObjectType = ObjectType.BinaryValue Then OutputPorts.Add(New OutputPort(Me, gObj.ShortObjectName.Value & ".Update", PortType.Digital) With {
                                                                                                                                          .Visible = False})
                If gObj.ObjectType = ObjectType.AnalogInput OrElse gObj.ObjectType = ObjectType.BinaryInput Then
                    OutputPorts.Add(New OutputPort(Me, gObj.ShortObjectName.Value & ".Fault", PortType.Digital) With {
                                        .Visible = False
                                        })
                    OutputPorts.Add(New OutputPort(Me, gObj.ShortObjectName.Value & ".Reliability", PortType.Digital) With {
                                        .Visible = False,
                                        .Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Reliability")
                                        })
                End If

            Next


        End Sub

        Protected Overrides Sub OnPortFormatChanged(e As PortFormatChangedEventArgs)
            MyBase.OnPortFormatChanged(e)

            ' Synchronize the profile resource object format with the output port format.
            If TypeOf e.Port Is OutputPort Then
                Dim profileResource = CType(IndexProperty.Resource, NLightProfileResource)
                If profileResource IsNot Nothing Then

                    ' The object is looked up by the port's name; when no object matches, or no
                    ' resource is bound, nothing is written.
                    Dim obj As NLightBacnetObjectResource = profileResource.GetObject(e.Port.Name)

                    If obj IsNot Nothing Then
                        ' Storing the format on the object resource makes it available the next
                        ' time CreateDynamicPorts rebuilds the ports.
                        obj.ResourceFormat = e.NewFormat
                    End If

                End If
            End If
        End Sub

    End Class

    <Serializable>
    <SinglePlatformRequirement("IP")>
    <SinglePlatformRequirement("Template:NLightDevice")>
    <ContextualHelp(9)>
    Public Class NLightDevice
        Inherits Block
        Implements ISelfResourceManageable, ILimitedResource, IResourceDrivenContent

        <NonSerialized>
        Private m_ResourceManagementEnabled As Boolean = True
        <NonSerialized>
        Private m_StaticInputPortCount As Integer
        <NonSerialized>
        Private m_StaticOutputPortCount As Integer
        <NonSerialized>
        Private m_BackupState As BlockState = Nothing

        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                ' Shows the device resource's display name when bound inside a document, otherwise
                ' the generic device resource name.
                If Document IsNot Nothing AndAlso IndexProperty.Resource IsNot Nothing Then
                    Return CType(IndexProperty.Resource, NLightDeviceResource).GetDefaultNameToDisplay()
                Else
                    Return ResourceManager.GetResourceDisplayName(GetType(NLightDeviceResource))
                End If
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As Image
            Return GetBlockImage("nLight")
        End Function

        Public Overrides ReadOnly Property Category As BlockCategory
            Get
                Return BlockCategory.Gateway
            End Get
        End Property

        Public ReadOnly Property IndexProperty As LimitedResourceProperty Implements ILimitedResource.IndexProperty
            Get
                ' Returns the "Index" property added in CreateProperties, which holds the bound
                ' device resource.
                Return Properties("Index")
            End Get
        End Property

        Public Property Index As Integer Implements ILimitedResource.Index
            Get
                Return CInt(IndexProperty.Value)
            End Get
            Set(value As Integer)
                IndexProperty.Value = value
            End Set
        End Property

        Public ReadOnly Property ResourceType As Type Implements ILimitedResource.ResourceType
            Get
                Return GetType(NLightDeviceResource)
            End Get
        End Property

        Private Property ResourceManagementEnabled As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
            Get
                Return m_ResourceManagementEnabled
            End Get
            Set(value As Boolean)
                m_ResourceManagementEnabled = value
            End Set
        End Property

        Public ReadOnly Property UseDynamicPortCreation As Boolean Implements IDynamicIOBlock.UseDynamicPortCreation
            Get
                Return True
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property NumberOutput As OutputPort
            Get
                Return CType(OutputPorts("Number"), OutputPort)
            End Get
        End Property

        Public Sub New()
            CreatePorts()
            ' Builds the static Number port, which also fixes the static port counts, before the
            ' width is set.
            Me.Width = 144
        End Sub


        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
            ' The static port and counts are rebuilt here because they are not part of the
            ' serialized state.
            CreatePorts()
        End Sub

        Protected Overrides Sub CreateProperties()
            MyBase.CreateProperties()
            ' AutoAssign is off, so the device index is set only through Index or UpdateContent.
            Properties.Add(New LimitedResourceProperty("Index", Me.ResourceType) With {
                           .AutoAssign = False
                           })
        End Sub

        Private Sub CreatePorts()
            ' The Number output is hidden and counted as static, so stripping the dynamic ports
            ' leaves it in place.
            OutputPorts.Add(New OutputPort(Me, "Number", PortType.Digital))
            NumberOutput.Visible = False

            m_StaticInputPortCount = InputPorts.Count
            m_StaticOutputPortCount = OutputPorts.Count
        End Sub

        Public Overrides Function Clone() As Shape
            ' Relies on the default constructor for the static port; the base class copies the
            ' shape properties.
            Dim res = New NLightDevice()
            MyBase.CopyShapeProperties(res)
            Return res
        End Function

        Private Sub DeattachFromResource(resource As ConfigurableResource) Implements IResourceDrivenContent.DeattachFromResource
            ' Keeps the block state so that the next update can restore the ports and connections.
            m_BackupState = New BlockState(Me, BlockStateOptions.InputsOutputs Or BlockStateOptions.Links Or BlockStateOptions.PortVisibility)

            ' Releasing happens after the snapshot, so the snapshot still holds every dynamic port
            ' and link.
            IndexProperty.ReleaseResource()

            ' Removes the dynamic ports.
            RemoveDynamicPorts()
        End Sub

        Public Sub UpdateContent(resource As ConfigurableResource) Implements IResourceDrivenContent.UpdateContent
            Dim backupState As BlockState
            ' A detached block holds only the static Number output, with no inputs; only in that
            ' state is the detach-time snapshot reused, so links lost when the ports were stripped
            ' can be restored. Otherwise the current state is captured.
            If m_BackupState IsNot Nothing AndAlso Me.InputPorts.Count = 0 AndAlso Me.OutputPorts.Count = 1 Then
                'Restoring will rebuild the connections kept by the backup.
                backupState = m_BackupState
            Else
                backupState = New BlockState(Me, BlockStateOptions.InputsOutputs Or BlockStateOptions.Links Or BlockStateOptions.PortVisibility)
            End If
            ' Cleared right away so a detach-time snapshot is used at most once.
            m_BackupState = Nothing

            ' Keeps an unassigned index (-1) untouched and aligns only a differing assigned index
            ' with the resource.
            If Me.Index <> -1 AndAlso Me.Index <> resource.Index Then
                'This action (setting the property's value) will raise an event (CallPropertyChangedAction) in the action pool.
                'This event will trigger the OnPropertyChanged() method.
                Me.Index = resource.Index
            End If
            ' Removes the dynamic ports and create the new ones.
            RemoveDynamicPorts()

            If resource IsNot Nothing Then
                CreateDynamicPorts(CType(resource, NLightDeviceResource))
            End If

            ' Reapplies the links and port visibility of the chosen snapshot to the rebuilt ports.
            backupState.Restore(Me)
        End Sub

        Private Sub RemoveDynamicPorts()
            ' Removes all the dynamic ports.
            If InputPorts.Count > 0 Then InputPorts.RemoveRange(m_StaticInputPortCount, InputPorts.Count - m_StaticInputPortCount)
            ' Only ports past the static counts are removed, so the Number output always survives.
            If OutputPorts.Count > 1 Then OutputPorts.RemoveRange(m_StaticOutputPortCount, OutputPorts.Count - m_StaticOutputPortCount)
        End Sub

        Private Sub CreateDynamicPorts(resource As NLightDeviceResource)
            Dim objects = New List(Of NLightBacnetObjectResource)(resource.GetObjects())
            ' Ports follow the objects' index order, independent of the order GetObjects returns
            ' them in.
            objects.Sort(Function(first, second) first.Index.CompareTo(second.Index))

            For Each gObj In objects
                If gObj.ObjectType = ObjectType.AnalogValue OrElse gObj.ObjectType = ObjectType.BinaryValue Then
                    InputPorts.Add(New InputPort(Me, gObj.ShortObjectName.Value, PortType.Digital))
                End If

                ' Create the output port.
                OutputPorts.Add(New OutputPort(Me, gObj.ShortObjectName.Value, PortType.Digital))

                If gObj.ObjectType = ObjectType.BinaryInput OrElse gObj.ObjectType = ObjectType.BinaryValue Then
                    OutputPorts(gObj.ShortObjectName.Value).Format = New BooleanFormat()
                ElseIf gObj.ObjectType = ObjectType.MultiStateInput Then
                    ' Among multi-state inputs, only the BatteryStatus feature gets a named
                    ' enumeration format; other features keep the default format.
                    Select Case gObj.Feature
                        Case NLightFeature.BatteryStatus
                            OutputPorts(gObj.ShortObjectName.Value).Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("nLight.Device.BatteryStatus")
                    End Select
                End If

                ' Create the general Out of Service, Update (only for values), Fault & Reliability (only for inputs) output ports.
                OutputPorts.Add(New OutputPort(Me, gObj.ShortObjectName.Value & ".OutOfService", PortType.Digital) With {
                                    .Visible = False})

                If gObj.ObjectType = ObjectType.AnalogValue OrElse gObj.ObjectType = ObjectType.BinaryValue Then OutputPorts.Add(New OutputPort(Me, gObj.ShortObjectName.Value & ".Update", PortType.Digital) With {
                                                                                                                                          .Visible = False})
                ' Multi-state inputs are treated like the other input objects and also get hidden
                ' Fault and Reliability ports.
                If gObj.ObjectType = ObjectType.AnalogInput OrElse gObj.ObjectType = ObjectType.BinaryInput OrElse gObj.ObjectType = ObjectType.MultiStateInput Then
                    OutputPorts.Add(New OutputPort(Me, gObj.ShortObjectName.Value & ".Fault", PortType.Digital) With {
                                        .Visible = False
                                        })
                    OutputPorts.Add(New OutputPort(Me, gObj.ShortObjectName.Value & ".Reliability", PortType.Digital) With {
                                        .Visible = False,
                                        .Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Reliability")
                                        })
                End If

            Next

        End Sub

        Protected Overrides Sub OnPortFormatChanged(e As PortFormatChangedEventArgs)
            MyBase.OnPortFormatChanged(e)

            ' Synchronize the device resource object format with the output port format.
            If TypeOf e.Port Is OutputPort Then
                Dim deviceResource = CType(IndexProperty.Resource, NLightDeviceResource)
                If deviceResource IsNot Nothing Then

                    Dim obj As NLightBacnetObjectResource = deviceResource.GetObject(e.Port.Name)

                    If obj IsNot Nothing Then
                        ' Writes the port's new format to the matching object, if one exists for
                        ' this port name.
                        obj.ResourceFormat = e.NewFormat
                    End If

                End If
            End If
        End Sub

    End Class

End Namespace

Namespace Model.Compilation.Tasks.IP.NLight
    ''' <summary>
    ''' Build step that only reports warnings about nLight channel gateway settings; it never fails
    ''' the build.
    ''' </summary>
    Public Class NLightChannelBuildTask
        Inherits BuildTask

        Public Sub New(platform As Platforms.Platform)
            MyBase.New(platform)
        End Sub

        Public Overrides Function Run(project As Project, compiler As IProjectCompiler, masterDocument As IDrawingDocument) As Boolean
            ' Takes every NLightChannelResource from the project's resource manager.
            Dim nlightMacResources As List(Of NLightChannelResource) = project.ResourceManager.GetResources(Of NLightChannelResource)(True)

            ' Throw a warning if some nLight channels are using "First bridge" while others are using specific bridges.
            Dim firstBridgeChannels = nlightMacResources.Where(Function(r) CInt(r.ChannelMode.Value) = 0 AndAlso r.GatewayType.Value = NLightChannelGatewayType.First).ToList()
            ' Both groups only include channels whose ChannelMode value is 0; other modes are
            ' never checked.
            Dim specificBridgeChannels = nlightMacResources.Where(Function(r) CInt(r.ChannelMode.Value) = 0 AndAlso r.GatewayType.Value = NLightChannelGatewayType.SpecificBridge).ToList()
            ' A warning is raised only when both groups are non-empty, and then once for each
            ' 'First bridge' channel; specific-bridge channels get none.
            If firstBridgeChannels.Count <> 0 AndAlso specificBridgeChannels.Count <> 0 Then
                For Each c In firstBridgeChannels
                    compiler.GenerateCompilationError(c, Nothing, "The combination of nLight 'First bridge' and 'Specific' devices may lead to unexpected behaviors. Consider using only specific devices.", ErrorSeverity.Warning)
                Next
            End If

            ' Always returns True, so the warnings never stop the build.
            Return True
        End Function
    End Class
End Namespace

Namespace Model.Compilation.Tasks.IP.NLight
    ''' <summary>
    ''' Build step that synchronizes the project's nLight configuration with the connected device.
    ''' </summary>
    Public Class NLightSynchronizationBuildTask
        Inherits BuildTask

        Public Sub New(platform As Platforms.Platform)
            MyBase.New(platform)
        End Sub

        Public Overrides Function Run(project As Project, compiler As IProjectCompiler, masterDocument As IDrawingDocument) As Boolean
            ' Skips synchronization when no device is set or the device is offline, and still
            ' reports success.
            If Me.Platform.Device Is Nothing OrElse Not Me.Platform.DeviceIsOnline Then Return True

            'Example of nLight's in sync notion:
            '  A nLight gateway device resource is in-sync with the physical device if and only if its 'index' property is the device's 'index' (addressing). 
            Dim nlightSync As New Gpl.Configuration.Synchronization.IP.NLight.NLightConfigurationSynchronizer(CType(Me.Platform, Platforms.IP.IPPlatform), project)
            ' The synchronizer needs the IP platform, so the platform is cast to IPPlatform; a
            ' platform of another type makes this cast fail.
            nlightSync.SynchronizeConfiguration()

            Return True
        End Function
    End Class

    ''' <summary>
    ''' Send step that synchronizes nLight resources after sending and recompiles only when their
    ''' in-sync indexes change.
    ''' </summary>
    Public Class NLightSynchronizationSendTask
        Inherits SendTask

        Public Sub New(platform As Platforms.Platform)
            MyBase.New(platform)
        End Sub

        Public Overrides Sub Run(output As CompilationOutput, project As Project)
            Dim resourceToIndexMap As New Dictionary(Of ResourceUsageInfo, Integer)
            ' Snapshot before synchronizing: each nLight resource maps to its index when in sync,
            ' or to -1 when it is not.
            For Each r In project.ResourceManager.GetResources(Of INLightResource)(True).Cast(Of ResourceUsageInfo)()
                Dim index As Integer = -1
                If CType(r, INLightResource).InSyncStatusProperty.Value = NLightConfigurationInSyncStatus.InSync Then index = r.Index
                resourceToIndexMap(r) = index
            Next

            ' With no nLight resources, neither synchronization nor recompilation happens.
            If resourceToIndexMap.Count = 0 Then Return

            'Example of nLight's in sync notion:
            '  A nLight gateway device resource is in-sync with the physical device if and only if its 'index' property is the device's 'index' (addressing). 
            Dim nlightSync As New Gpl.Configuration.Synchronization.IP.NLight.NLightConfigurationSynchronizer(CType(Me.Platform, Platforms.IP.IPPlatform), project)
            nlightSync.SynchronizeConfiguration()

            Dim hasChanged As Boolean = False
            ' Compares the same in-sync index rule against the snapshot. Example: a resource with
            ' index 3 that was not in sync stored -1; if it is in sync now, 3 differs from -1 and
            ' a recompile is triggered.
            For Each kvp In resourceToIndexMap
                Dim index As Integer = -1
                If CType(kvp.Key, INLightResource).InSyncStatusProperty.Value = NLightConfigurationInSyncStatus.InSync Then index = kvp.Key.Index
                If index <> kvp.Value Then
                    hasChanged = True
                    ' One difference is enough to decide, so the scan stops at the first one.
                    Exit For
                End If
            Next

            ' When nothing changed, no recompile happens.
            If hasChanged Then
                ' Re-compile the project only if some synchronized nLight resources have been updated.
                output.ProjectCompiler.CompileProject(project)
            End If
        End Sub
    End Class
End Namespace
