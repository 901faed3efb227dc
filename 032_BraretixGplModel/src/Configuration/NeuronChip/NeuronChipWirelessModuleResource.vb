' Models a wireless module resource whose module type and button count decide which inputs it
' exposes. It keeps one child wireless input resource for each input that needs one, and hands the
' input list to the WirelessModule blocks that use it. Serialization writes the three property raw
' values as hex strings. Deserialization keeps the SerializationInfo until InternalSetupResource
' has applied the property formats, then restores the values, rebuilds and saves. Later changes to
' type or button count rebuild through ValueChanged handlers, and during an update the push to
' blocks waits until EndUpdate.
Imports System.ComponentModel
Imports Braretix.Extensions
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Unbound

Namespace Configuration.NeuronChip
    <Serializable, Description("Wireless Module"), LegacyTypeSupported(ResourceType.WirelessModule)> _
    Public Class NeuronChipWirelessModuleResource
        Inherits ConfigurableResource

#Region " Constructors "

        ''' <summary>
        ''' Only passes the index on; property formats and default values are applied later in
        ''' InternalSetupResource.
        ''' </summary>
        Public Sub New(ByVal index As Integer)
            MyBase.New(index)
        End Sub

        ''' <summary>
        ''' The info is kept rather than read here because the property formats are only applied in
        ''' InternalSetupResource. While it is kept, OnResourceUsersInserted also skips sending
        ''' content to blocks.
        ''' </summary>
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.m_SerializedData = info
        End Sub

#End Region

#Region " Properties "

        ''' <summary>
        ''' These are NonSerialized because GetObjectData writes their raw bytes by hand. Only type
        ''' and button count are WithEvents, so changing the module ID never rebuilds the inputs.
        ''' </summary>
        <NonSerialized> Private m_ModuleID As New UnboundConfigurationProperty()
        <NonSerialized> Private WithEvents m_ModuleType As New UnboundConfigurationProperty()
        <NonSerialized> Private WithEvents m_NumberOfButtons As New UnboundConfigurationProperty()
        ''' <summary>
        ''' Derived list of inputs that BuildConfiguration clears and refills, and that is handed to
        ''' each WirelessModule block through BuildContent.
        ''' </summary>
        <NonSerialized> Private m_CurrentInputConfiguration As New List(Of WirelessInputInfo)

        Public ReadOnly Property ModuleID() As UnboundConfigurationProperty
            Get
                Return Me.m_ModuleID
            End Get
        End Property

        Public ReadOnly Property ModuleType() As UnboundConfigurationProperty
            Get
                Return Me.m_ModuleType
            End Get
        End Property

        Public ReadOnly Property NumberOfButtons() As UnboundConfigurationProperty
            Get
                Return Me.m_NumberOfButtons
            End Get
        End Property

        ''' <summary>
        ''' While True, ModulePropertiesChanged ignores value changes, so property values can be set
        ''' without rebuilding the inputs.
        ''' </summary>
        Public Property Loading() As Boolean
            Get
                Return Me.m_Loading
            End Get
            Set(ByVal value As Boolean)
                Me.m_Loading = value
            End Set
        End Property

#End Region

#Region " Methods "

        ''' <summary>
        ''' The keys MID, MTYPE and NOB must match the ones InternalSetupResource reads back with
        ''' GetString.
        ''' </summary>
        Protected Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.GetObjectData(info, context)

            info.AddValue("MID", NeuronChipSerializer.ConvertByteArrayToHexString(Me.m_ModuleID.RawValue))
            info.AddValue("MTYPE", NeuronChipSerializer.ConvertByteArrayToHexString(Me.m_ModuleType.RawValue))
            info.AddValue("NOB", NeuronChipSerializer.ConvertByteArrayToHexString(Me.m_NumberOfButtons.RawValue))
        End Sub

        ''' <summary>
        ''' Formats are set first so that raw bytes restored or defaults assigned afterwards are
        ''' read in the right format. There are three cases: deserialized data, a brand new
        ''' resource, or an existing one.
        ''' </summary>
        Protected Overrides Sub InternalSetupResource()
            Me.m_ModuleType.ChangeFormat(New TypeFormatInfo(Lon.Drf.NodeType.Enumeration))
            Me.m_ModuleID.ChangeFormat(New TypeFormatInfo("SNVT_str_asc"))
            Me.m_NumberOfButtons.ChangeFormat(New TypeFormatInfo("SNVT_count_inc"))

            If Me.m_SerializedData IsNot Nothing Then
                ' Restoring type before button count raises ValueChanged with half-restored
                ' values, so the Loading flag holds off the rebuild until all three are set.
                Me.m_Loading = True
                Me.m_ModuleID.RawValue = NeuronChipSerializer.ConvertHexStringToByteArray(Me.m_SerializedData.GetString("MID"))
                Me.m_ModuleType.RawValue = NeuronChipSerializer.ConvertHexStringToByteArray(Me.m_SerializedData.GetString("MTYPE"))
                Me.m_NumberOfButtons.RawValue = NeuronChipSerializer.ConvertHexStringToByteArray(Me.m_SerializedData.GetString("NOB"))

                ' The stashed info is cleared before rebuilding so that later user insertions push
                ' content to blocks. Children are matched by input type here rather than by name,
                ' and Save commits the restored values.
                Me.m_SerializedData = Nothing
                Me.m_Loading = False
                Me.BuildConfiguration(True)
                Me.Save()
            Else
                ' Assigning the defaults can raise ValueChanged on type and button count, which
                ' rebuilds the inputs through ModulePropertiesChanged because Loading is False.
                If Me.IsNew = True Then
                    ' Set default value.
                    Me.m_NumberOfButtons.Value = 1
                    Me.m_ModuleType.Value = WirelessModuleType.Temp
                    Me.m_ModuleID.Value = "00000000"
                    Me.Save()
                Else
                    ' Existing children are matched to the input list by name.
                    Me.BuildConfiguration(False)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Set only around the restore of serialized values, or from outside through the Loading
        ''' property.
        ''' </summary>
        <NonSerialized> Private m_Loading As Boolean

        Public Overrides Sub ReadConfigurationFromDevice(platform As Platforms.Platform)
            ' Do nothing for now.
        End Sub

        ''' <summary>
        ''' Relations are committed first, then each property in turn; Cancel below follows the same
        ''' order.
        ''' </summary>
        Public Overrides Sub Save()
            Me.SaveRelations()

            Me.m_ModuleType.Save()
            Me.m_ModuleID.Save()
            Me.m_NumberOfButtons.Save()
        End Sub

        Public Overrides Sub Cancel()
            Me.CancelRelations()

            Me.m_ModuleType.Cancel()
            Me.m_ModuleID.Cancel()
            Me.m_NumberOfButtons.Cancel()
        End Sub

        ''' <summary>
        ''' Only runs when the device is online, and passes the whole resource manager, so the COM
        ''' input configuration written covers more than this module.
        ''' </summary>
        Protected Overrides Sub InternalConfigureDevice(ByVal platform As Platforms.Platform)
            If platform.DeviceIsOnline = True Then
                NeuronChipComInputConfigurator.WriteComInputsConfiguration(Me.ResourceManager, platform)
            End If
        End Sub

#End Region

#Region " Module wiring management "

        ''' <summary>
        ''' Writes the value as a single byte into the first field of every child input's COM input
        ''' configuration. CByte throws OverflowException for values outside 0 to 255.
        ''' </summary>
        Friend Sub AssignModuleSelectToInputs(ByVal moduleSelect As Integer)
            For Each relation In GetRelationsAsSource(GetType(NeuronChipWirelessInputResource))
                Dim resource As NeuronChipWirelessInputResource = relation.ToResource

                resource.ComInputConfig.RootFieldNode.Nodes(0).RawValue = {CByte(moduleSelect)}
            Next
        End Sub

#End Region

#Region " General methods "

        ' Converts a string value of a module Id to a byte array.
        Public Shared Function ConvertModuleIdToBytes(ByVal moduleId As String) As Byte()
            ' Reads four pairs of hex digits, so "0A1B2C3D" gives {&H0A, &H1B, &H2C, &H3D}. Input
            ' shorter than 8 characters throws ArgumentOutOfRangeException, anything past 8
            ' characters is ignored, and non-hex text throws FormatException.
            Return {Convert.ToByte(moduleId.Substring(0, 2), 16), Convert.ToByte(moduleId.Substring(2, 2), 16), Convert.ToByte(moduleId.Substring(4, 2), 16), Convert.ToByte(moduleId.Substring(6, 2), 16)}
        End Function

#End Region

#Region " Measurement system management "

        ''' <summary>
        ''' Returns True as soon as one child has 1 or 2 in its second configuration field and a
        ''' value in its eighth field that differs from the given system. With no children, or no
        ''' match, it returns False.
        ''' </summary>
        Public Function MeasurementSystemChanged(ByVal measurementSystem As MeasurementSystem) As Boolean
            For Each relation In Me.GetRelationsAsSource(GetType(NeuronChipWirelessInputResource))
                Dim wirelessInput As NeuronChipWirelessInputResource = relation.ToResource

                If (DirectCast(wirelessInput.ComInputConfig.RootFieldNode.Nodes(1), Lon.Drf.EnumTreeNode).NumericValue = 1 Or DirectCast(wirelessInput.ComInputConfig.RootFieldNode.Nodes(1), Lon.Drf.EnumTreeNode).NumericValue = 2) AndAlso wirelessInput.ComInputConfig.RootFieldNode.Nodes(7).Value <> measurementSystem Then
                    Return True
                End If
            Next

            Return False
        End Function

#End Region

#Region " Validation methods "

        ''' <summary>
        ''' Checks run in this order: length, then hex format, then the reserved ID. An empty string
        ''' passes all three. Padding means short forms count as the reserved ID too, so "1" becomes
        ''' "00000001" and is rejected.
        ''' </summary>
        Public Sub ValidateModuleId(ByVal value As String)
            If value.Length > 8 Then
                Throw New ArgumentException(My.Resources.Model_Strings.NeuronChipWirelessModuleResource_ValidateModuleId_LengthExceeded)
            End If

            If Me.IsValidHexValue(value) = False Then
                Throw New ArgumentException(My.Resources.Model_Strings.NeuronChipWirelessModuleResource_ValidateModuleId_WrongFormat)
            End If

            'validate for the reserved moduleId = "00000001"
            If value.PadLeft(8, "0"c) = "00000001" Then
                Throw New ArgumentException(My.Resources.Model_Strings.NeuronChipWirelessModuleResource_ValidateModuleId_ReservedId)
            End If
        End Sub

        ''' <summary>
        ''' The empty string is accepted up front because Convert.ToInt32 would throw on it. Up to
        ''' eight hex digits parse, since values above 7FFFFFFF are read as negative numbers, so any
        ''' 8-digit hex ID passes.
        ''' </summary>
        Private Function IsValidHexValue(ByVal value As String) As Boolean
            If value.Length = 0 Then
                Return True
            End If

            Try
                Convert.ToInt32(value, 16)
            Catch ex As Exception
                Return False
            End Try

            Return True
        End Function

#End Region

#Region " Configuration building "

        ''' <summary>
        ''' Not Nothing only between deserialization and InternalSetupResource.
        ''' </summary>
        <NonSerialized> Private m_SerializedData As System.Runtime.Serialization.SerializationInfo

        ''' <summary>
        ''' Records that a rebuild happened inside BeginUpdate/EndUpdate, so EndUpdate can send the
        ''' configuration to blocks once.
        ''' </summary>
        <NonSerialized> Private m_HasChangedDuringUpdate As Boolean

        ''' <summary>
        ''' Entries are added in a fixed order: Temp, Setpoint, RH, Digital, Override, buttons,
        ''' FanSpeed, Lux. For example, TempRHSetpointOverride gives Temp, Setpoint, RH and then
        ''' Override linked to Temp. Every type that adds Override is also in the first case list,
        ''' so tempInput is set whenever it becomes a LinkedInput.
        ''' </summary>
        Private Sub BuildConfiguration(ByVal acquireResourcesFromSubResources As Boolean)
            Dim tempInput As WirelessInputInfo = Nothing

            Me.m_CurrentInputConfiguration.Clear()

            Select Case Me.ModuleType.Value
                Case WirelessModuleType.AirDuctTemp, WirelessModuleType.CableTemp, WirelessModuleType.ContactTemp, WirelessModuleType.OutdoorTemp, WirelessModuleType.Temp, WirelessModuleType.TempRH, _
                    WirelessModuleType.TempRHSetpoint, WirelessModuleType.TempRHSetpointOverride, WirelessModuleType.TempRHSetpointSlideSwitch, WirelessModuleType.TempSetpoint, WirelessModuleType.TempSetpointOverride, _
                    WirelessModuleType.TempSetpointOverrideFanSpeed, WirelessModuleType.TempSetpointSlideSwitch
                    tempInput = New WirelessInputInfo(WirelessModuleInputType.Temp.ToString(), WirelessModuleInputType.Temp)
                    Me.m_CurrentInputConfiguration.Add(tempInput)
            End Select

            Select Case Me.ModuleType.Value
                Case WirelessModuleType.TempRHSetpoint, WirelessModuleType.TempRHSetpointOverride, WirelessModuleType.TempRHSetpointSlideSwitch, WirelessModuleType.TempSetpoint, WirelessModuleType.TempSetpointOverride, _
                    WirelessModuleType.TempSetpointOverrideFanSpeed, WirelessModuleType.TempSetpointSlideSwitch
                    Me.m_CurrentInputConfiguration.Add(New WirelessInputInfo(WirelessModuleInputType.Setpoint.ToString(), WirelessModuleInputType.Setpoint))
            End Select

            Select Case Me.ModuleType.Value
                Case WirelessModuleType.TempRH, WirelessModuleType.TempRHSetpoint, WirelessModuleType.TempRHSetpointOverride, WirelessModuleType.TempRHSetpointSlideSwitch
                    Me.m_CurrentInputConfiguration.Add(New WirelessInputInfo(WirelessModuleInputType.RH.ToString(), WirelessModuleInputType.RH))
            End Select

            Select Case Me.ModuleType.Value
                Case WirelessModuleType.DigitalInputSensor, WirelessModuleType.MotionDetector360, WirelessModuleType.WindowContact
                    Me.m_CurrentInputConfiguration.Add(New WirelessInputInfo(WirelessModuleInputType.Digital.ToString(), WirelessModuleInputType.Digital))
            End Select

            Select Case Me.ModuleType.Value
                Case WirelessModuleType.TempRHSetpointOverride, WirelessModuleType.TempSetpointOverride, WirelessModuleType.TempSetpointOverrideFanSpeed, _
                    WirelessModuleType.TempRHSetpointSlideSwitch, WirelessModuleType.TempSetpointSlideSwitch
                    Me.m_CurrentInputConfiguration.Add(New WirelessInputInfo(WirelessModuleInputType.Override.ToString(), WirelessModuleInputType.Override) With {.LinkedInput = tempInput})
            End Select

            If Me.ModuleType.Value = WirelessModuleType.UniversalSwitch Then
                ' With 2 buttons the list gets Button1, Pulse1, Button2, Pulse2, each pulse linked
                ' to the button before it. A count of 0 adds nothing.
                For i As Integer = 0 To Me.NumberOfButtons.Value - 1
                    Dim digitalInput As WirelessInputInfo = New WirelessInputInfo("Button" + (i + 1).ToString(), WirelessModuleInputType.Digital)

                    Me.m_CurrentInputConfiguration.Add(digitalInput)
                    Dim pulseInput = New WirelessInputInfo("Pulse" + (i + 1).ToString(), WirelessModuleInputType.Pulse) With {.LinkedInput = digitalInput}
                    Me.m_CurrentInputConfiguration.Add(pulseInput)
                Next
            End If

            If Me.ModuleType.Value = WirelessModuleType.TempSetpointOverrideFanSpeed Then
                Me.m_CurrentInputConfiguration.Add(New WirelessInputInfo(WirelessModuleInputType.FanSpeed.ToString(), WirelessModuleInputType.FanSpeed))
            End If

            If Me.ModuleType.Value = WirelessModuleType.OutdoorLightSensor Then
                Me.m_CurrentInputConfiguration.Add(New WirelessInputInfo(WirelessModuleInputType.Lux.ToString(), WirelessModuleInputType.Lux))
            End If

            ' From serialized data, children are paired by input type; otherwise by name, which
            ' also deletes unmatched children and creates missing ones.
            If acquireResourcesFromSubResources Then
                Me.AcquireResourcesFromSubResources()
            Else
                Me.AcquireResources()
            End If

            ' Inside an update, only the flag is set and EndUpdate sends the configuration.
            If Me.InUpdate = False Then
                Me.SendConfigurationToBlocks()
            Else
                Me.m_HasChangedDuringUpdate = True
            End If
        End Sub

        ''' <summary>
        ''' Users that are not WirelessModule blocks are skipped.
        ''' </summary>
        Private Sub SendConfigurationToBlocks()
            For Each user In Me.ResourceUsers
                If TypeOf user.User Is WirelessModule Then
                    DirectCast(user.User, WirelessModule).BuildContent(Me.m_CurrentInputConfiguration)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Children are matched to entries by name, because created children are named after their
        ''' entry. Children no entry claims are deleted, then missing ones are created. For example,
        ''' switching from Temp to TempRH keeps the "Temp" child and creates "RH".
        ''' </summary>
        Private Sub AcquireResources()
            If Me.ResourceManager Is Nothing Then
                Return
            End If

            Dim inputs As New List(Of NeuronChipWirelessInputResource)

            For Each relation In Me.GetRelationsAsSource(GetType(NeuronChipWirelessInputResource))
                inputs.Add(relation.ToResource)
            Next

            For Each wirelessInput In Me.m_CurrentInputConfiguration
                If wirelessInput.RequiresResource = True Then
                    Dim resource As NeuronChipWirelessInputResource

                    resource = Me.GetWirelessInputResource(wirelessInput.InputName)

                    If resource IsNot Nothing Then
                        wirelessInput.Resource = resource
                        ' If two children share a name, only the first is claimed and the other is
                        ' deleted below.
                        inputs.Remove(resource)
                    End If
                End If
            Next

            For Each resource In inputs
                resource.Delete()
            Next

            For Each wirelessInput In Me.m_CurrentInputConfiguration
                If wirelessInput.Resource IsNot Nothing Then
                    ' The override flag is cleared on every entry before it is set again. Override
                    ' entries come after Temp in the list, so the linked child is cleared first.
                    wirelessInput.Resource.IsOverrideUsed = False
                End If

                ' A new child is tied to this module by a SingleOwnership relation, then given the
                ' entry's name so the next name-based rebuild finds it.
                If wirelessInput.RequiresResource = True AndAlso wirelessInput.Resource Is Nothing Then
                    wirelessInput.Resource = DirectCast(Me.ResourceManager.CreateNextResource(GetType(NeuronChipWirelessInputResource), Nothing), NeuronChipWirelessInputResource)
                    Me.ResourceManager.AddRelation(Me, wirelessInput.Resource, ResourceRelationshipType.SingleOwnership)
                    wirelessInput.Resource.Name = wirelessInput.InputName
                    wirelessInput.Resource.InputType = wirelessInput.InputType
                ElseIf wirelessInput.InputType = WirelessModuleInputType.Override AndAlso wirelessInput.LinkedInput.Resource IsNot Nothing Then
                    wirelessInput.LinkedInput.Resource.IsOverrideUsed = True
                End If
            Next
        End Sub

        ''' <summary>
        ''' Each child is paired with the first unclaimed entry of the same input type; nothing is
        ''' created or deleted here, and IsOverrideUsed is never cleared. Override entries are only
        ''' examined while the current child is still unpaired, and they set the flag once their
        ''' linked entry has a resource.
        ''' </summary>
        Private Sub AcquireResourcesFromSubResources()
            Dim usedConfigs As New List(Of WirelessInputInfo)
            Dim usedInputs As New List(Of NeuronChipWirelessInputResource)

            For Each relation In Me.GetRelationsAsSource(GetType(NeuronChipWirelessInputResource))
                For Each wirelessInput In Me.m_CurrentInputConfiguration
                    If usedConfigs.Contains(wirelessInput) = False AndAlso usedInputs.Contains(DirectCast(relation.ToResource, NeuronChipWirelessInputResource)) = False Then
                        If wirelessInput.RequiresResource = True Then
                            If wirelessInput.InputType = DirectCast(relation.ToResource, NeuronChipWirelessInputResource).InputType Then
                                wirelessInput.Resource = relation.ToResource
                                usedConfigs.Add(wirelessInput)
                                usedInputs.Add(relation.ToResource)
                            End If
                        ElseIf wirelessInput.InputType = WirelessModuleInputType.Override AndAlso wirelessInput.LinkedInput.Resource IsNot Nothing Then
                            wirelessInput.LinkedInput.Resource.IsOverrideUsed = True
                        End If
                    End If
                Next
            Next
        End Sub

        ''' <summary>
        ''' When a block starts using this resource it receives the current inputs and the block
        ''' format is copied. This is skipped while serialized data is pending, because the input
        ''' list has not been built yet.
        ''' </summary>
        Protected Overrides Sub OnResourceUsersInserted(ByVal sender As Object, ByVal e As Braretix.[Shared].Collections.PowerListEventArgs(Of ResourceUserInfo))
            MyBase.OnResourceUsersInserted(sender, e)

            If Me.m_SerializedData Is Nothing Then
                Dim user = e.Element

                If TypeOf user.User Is WirelessModule Then
                    DirectCast(user.User, WirelessModule).BuildContent(Me.m_CurrentInputConfiguration)
                    Me.CopyBlockFormat(user.User)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Returns the first child with that index, or Nothing.
        ''' </summary>
        Public Function GetWirelessInputResource(index As Integer) As NeuronChipWirelessInputResource
            For Each relation In Me.GetRelationsAsSource(GetType(NeuronChipWirelessInputResource))
                If relation.ToResource.Index = index Then Return relation.ToResource
            Next

            Return Nothing
        End Function

        ''' <summary>
        ''' Returns the first child with that name, or Nothing. AcquireResources depends on this
        ''' lookup.
        ''' </summary>
        Public Function GetWirelessInputResource(name As String) As NeuronChipWirelessInputResource
            For Each relation In Me.GetRelationsAsSource(GetType(NeuronChipWirelessInputResource))
                If relation.ToResource.Name = name Then
                    Return relation.ToResource
                End If
            Next

            Return Nothing
        End Function


        ''' <summary>
        ''' Every block is emptied and its index property released before the base deletion. The
        ''' loop runs from the end so it still works if releasing removes the user from
        ''' ResourceUsers. Any user that is not a WirelessModule throws InvalidCastException.
        ''' </summary>
        Public Overrides Sub Delete()
            For index As Integer = Me.ResourceUsers.Count - 1 To 0 Step -1
                DirectCast(Me.ResourceUsers(index).User, WirelessModule).BuildContent(New List(Of WirelessInputInfo))
                DirectCast(Me.ResourceUsers(index).User, WirelessModule).IndexProperty.ReleaseResource()
            Next

            MyBase.Delete()
        End Sub

        ''' <summary>
        ''' Changes to the module ID do not reach this handler, so only type and button count
        ''' rebuild the inputs.
        ''' </summary>
        Private Sub ModulePropertiesChanged(ByVal sender As Object, ByVal e As EventArgs) Handles m_ModuleType.ValueChanged, m_NumberOfButtons.ValueChanged
            If Me.m_Loading = False Then
                Me.BuildConfiguration(False)
            End If
        End Sub

        ''' <summary>
        ''' The base update ends first, then any deferred configuration is sent once. The flag is
        ''' cleared either way.
        ''' </summary>
        Public Overrides Sub EndUpdate()
            MyBase.EndUpdate()

            If Me.m_HasChangedDuringUpdate = True Then
                Me.SendConfigurationToBlocks()
            End If

            Me.m_HasChangedDuringUpdate = False
        End Sub

#End Region

#Region " RF Configuration "

        ''' <summary>
        ''' Other modules still holding the default "00000000" are skipped, so that ID is never
        ''' reported as taken. The comparison uses Object.Equals, so values must match exactly.
        ''' </summary>
        Public Function IsModuleIdAlreadyAssigned(moduleId As String) As Boolean
            For Each resource As NeuronChipWirelessModuleResource In Me.ResourceManager.GetResources(GetType(NeuronChipWirelessModuleResource), True)
                If resource IsNot Me Then
                    If Equals(resource.ModuleID.Value, "00000000") Then Continue For
                    If Equals(resource.ModuleID.Value, moduleId) Then Return True
                End If
            Next

            Return False
        End Function

#End Region

#Region " Notifications "

        Protected Overrides Sub OnPropertyChanged(ByVal e As PropertyChangedEventArgs)
            MyBase.OnPropertyChanged(e)

            'when the name is changed, all child inputs are notified that their names changed as well
            'to avoid any conflict. 
            'there are no specific conditions for this changes, so name changed is enough
            If e.PropertyName = "Name" Then
                For Each relation In Me.GetRelationsAsSource(GetType(NeuronChipWirelessInputResource))
                    ' Old and new value are both the current name, so children are told to
                    ' re-check rather than being given a new value.
                    relation.ToResource.NotifyPropertyChanged(New PropertyChangedEventArgs(relation.ToResource, NameOf(NeuronChipWirelessInputResource.Name), relation.ToResource.Name, relation.ToResource.Name))
                Next
            End If
        End Sub

        ''' <summary>
        ''' The empty body means removing the last user triggers nothing in this class.
        ''' </summary>
        Protected Overrides Sub ManageLastUserRemoved(user As ResourceUserInfo)
            ' Do nothing for now...
        End Sub

        ''' <summary>
        ''' The new port format goes to the child whose name equals the port's name; ports with no
        ''' such child change nothing.
        ''' </summary>
        Protected Overrides Sub OnResourceUserPortFormatChanged(e As PortFormatChangedEventArgs)
            For Each relation In Me.GetRelationsAsSource(GetType(NeuronChipWirelessInputResource))
                If relation.ToResource.Name = e.Port.Name Then
                    relation.ToResource.ResourceFormat = e.NewFormat
                End If
            Next
        End Sub

#End Region

#Region " Copy configuration "

        ''' <summary>
        ''' Only a target of the same type is changed. Type is copied before ID and button count, so
        ''' the target's ValueChanged handlers may rebuild its inputs as the values arrive, and Save
        ''' then commits them.
        ''' </summary>
        Public Overrides Sub CopyTo(ByVal resource As ConfigurableResource)
            Dim targetResource As NeuronChipWirelessModuleResource

            targetResource = TryCast(resource, NeuronChipWirelessModuleResource)

            If targetResource IsNot Nothing Then
                targetResource.ModuleType.RawValue = Me.ModuleType.RawValue
                targetResource.ModuleID.RawValue = Me.ModuleID.RawValue
                targetResource.NumberOfButtons.RawValue = Me.NumberOfButtons.RawValue

                targetResource.Save()
            End If
        End Sub

#End Region

    End Class
End Namespace
