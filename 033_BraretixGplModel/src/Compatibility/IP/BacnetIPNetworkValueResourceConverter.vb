' Converts network-value resources between two configuration models and runs in both directions:
' from BacnetIPNetworkValueResource to BacnetExternalPointResource, and from
' BacnetExternalPointResource back to BacnetIPNetworkValueResource. ConvertResourceTo picks the
' direction from the source instance and the requested target type. Each direction creates an
' inactive target at the same index and classifies the source as read or write with an overloaded
' IsConfiguredHasRead. It then fills the target field by field inside a SuspendEvents/BeginUpdate
' bracket and saves it. Local broadcast writers have no network-value counterpart, so they are
' tagged with an Integer.MinValue operation that the shared DeleteUponInvalidConversion later
' removes.
Imports NLog

Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet

Imports Braretix.Network.Data.Bacnet.Services

Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Platforms

Namespace Compatibility.IP
    ''' <summary>
    ''' Holds no fields, so every call works only from its arguments and the project's resource
    ''' manager.
    ''' </summary>
    Public Class BacnetIPNetworkValueResourceConverter
        Implements IResourceConverter
#Region "IResourceConverter Members"

        ''' <summary>
        ''' Select Case True runs the first branch whose condition holds. IsAssignableFrom accepts
        ''' the named target type itself or any type derived from it. Any other source and target
        ''' pairing throws. The result can be Nothing when the chosen helper declines to create a
        ''' resource.
        ''' </summary>
        Public Function ConvertResourceTo(fromResource As AdvancedConfigurableResource, toRessourceType As Type, project As Project, platform As Platform) As AdvancedConfigurableResource Implements IResourceConverter.ConvertResourceTo
            Dim toResource As AdvancedConfigurableResource = Nothing

            Select Case True
                Case TypeOf fromResource Is Configuration.IP.BacnetIPNetworkValueResource AndAlso GetType(Configuration.Bacnet.BacnetExternalPointResource).IsAssignableFrom(toRessourceType)
                    toResource = ConvertNetworkValueToBacnet(TryCast(fromResource, Configuration.IP.BacnetIPNetworkValueResource), project, platform)

                Case TypeOf fromResource Is Configuration.Bacnet.BacnetExternalPointResource AndAlso GetType(Configuration.IP.BacnetIPNetworkValueResource).IsAssignableFrom(toRessourceType)
                    toResource = ConvertNetworkValueFromBacnet(TryCast(fromResource, Configuration.Bacnet.BacnetExternalPointResource), project, platform)

                Case Else
                    Throw New Exception(String.Format("Unsupported conversion from {0} to {1}", fromResource.[GetType]().FullName, toRessourceType.FullName))
            End Select

            Return toResource
        End Function

#End Region

#Region "Network Value IP -> Bacnet"

        ''' <summary>
        ''' Returns Nothing if the resource manager creates no external point at the source's index.
        ''' Otherwise the new point is always returned, even when copying failed part way.
        ''' </summary>
        Public Function ConvertNetworkValueToBacnet(fromResource As Configuration.IP.BacnetIPNetworkValueResource, project As Project, platform As Platform) As Configuration.Bacnet.BacnetExternalPointResource
            Dim resource As Configuration.Bacnet.BacnetExternalPointResource = DirectCast(project.ResourceManager.CreateInactiveResource(GetType(Configuration.Bacnet.BacnetExternalPointResource), fromResource.Index), Configuration.Bacnet.BacnetExternalPointResource)
            If resource Is Nothing Then
                Return Nothing
            End If

            ' The suspend/begin pair opens here and closes in reverse order further down, so a
            ' mid-copy failure still leaves the resource ended, saved and with events resumed.
            resource.SuspendEvents()
            resource.BeginUpdate()

            LogManager.GetLogger("PlatformTraceSource").Info("Copying resource '{0}' into resource '{1}'.", fromResource.GetDefaultNameToDisplay(), resource.GetDefaultNameToDisplay())

            ' An exception is logged, not rethrown, so the caller receives a resource holding
            ' whatever fields were assigned before the failure.
            Try
                If IsConfiguredHasRead(fromResource) Then
                    ConfigureNetworkValueHasReadToBacnet(fromResource, resource)
                Else
                    ConfigureNetworkValueHasWriteToBacnet(fromResource, resource)
                End If
            Catch ex As Exception
                LogManager.GetLogger("PlatformTraceSource").[Error](String.Format("Unable to copy resource '{0}' into resource '{1}'.", fromResource.GetDefaultNameToDisplay(), resource.GetDefaultNameToDisplay()), ex)
            End Try

            resource.EndUpdate()
            resource.Save()
            resource.ResumeEvents()

            Return resource
        End Function

        ''' <summary>
        ''' Only the two read operations count as reads. Every other operation value is converted as
        ''' a writer, including the Integer.MinValue marker.
        ''' </summary>
        Private Function IsConfiguredHasRead(resource As Configuration.IP.BacnetIPNetworkValueResource) As Boolean
            Select Case resource.Operation.Value
                Case Configuration.IP.BacnetIPNetworkValueOperation.ReadLocalProperty,
                     Configuration.IP.BacnetIPNetworkValueOperation.ReadRemoteProperty
                    Return True
                Case Else
                    Return False
            End Select
        End Function

        ''' <summary>
        ''' Builds a reader point. The device ID comes from the local BACnet service when the source
        ''' uses the local device, and from the target's device instance otherwise.
        ''' </summary>
        Private Sub ConfigureNetworkValueHasReadToBacnet(fromResource As Configuration.IP.BacnetIPNetworkValueResource, toResource As Configuration.Bacnet.BacnetExternalPointResource)
            ' The BACnet service belongs to the destination platform's device, and its
            ' DeviceInstance stands in for "this device" in both local-device cases below.
            Dim bacnetService As IBacnetService = DirectCast(toResource.DevicePlatform.Device, INetworkObject).GetService(Of IBacnetService)()

            toResource.NetworkPointMode.Value = Configuration.Bacnet.ExternalPointMode.Reader
            toResource.BindingType.Value = Configuration.Bacnet.ExternalPointBindingType.BACnetPointValue

            If fromResource.IsUsingLocalDevice Then
                toResource.UseCurrentDevice.Value = True
                toResource.DeviceID.Value = bacnetService.DeviceInstance
            Else
                toResource.DeviceID.Value = fromResource.Target.Value.DeviceInstance.Value
            End If

            ' The object type and instance are packed into one UInt32 through ObjectIdentifier.
            ' The reverse conversion unpacks them with GetObjectIdentifier.
            Dim objectID As New ObjectIdentifier(fromResource.Target.Value.ObjectType.Value, fromResource.Target.Value.ObjectInstance.Value)

            toResource.ObjectID.Value = objectID.ToUInt32()
            toResource.PropertyID.Value = fromResource.Target.Value.PropertyIdentifier.Value

            ' Read methods map to access types as follows: SubscribeCOV becomes a confirmed or
            ' unconfirmed COV subscription, ReceiveBroadcast becomes ReceiveBroadcastCOV, and
            ' anything else is treated as polling with ReadProperty.
            If fromResource.ReadMethod.Value = Configuration.IP.BacnetIPNetworkValueReadMethod.SubscribeCOV Then
                If fromResource.ConfirmedCov.Value Then
                    toResource.AccessType.Value = Configuration.Bacnet.ExternalPointAccessType.ConfirmedCOVSubscription
                Else
                    toResource.AccessType.Value = Configuration.Bacnet.ExternalPointAccessType.UnconfirmedCOVSubscription
                End If

                ' MaxReceiveTime goes into PollTime and CovSubscriptionTime into ServiceTime.
                ' Units are copied before each value so that value and unit stay a matching pair.
                toResource.PollTime.SetBaseUnits(fromResource.MaxReceiveTime.BaseUnits)
                toResource.PollTime.BaseValue = fromResource.MaxReceiveTime.BaseValue

                toResource.ServiceTime.SetBaseUnits(fromResource.CovSubscriptionTime.BaseUnits)
                toResource.ServiceTime.BaseValue = fromResource.CovSubscriptionTime.BaseValue
            ElseIf fromResource.ReadMethod.Value = Configuration.IP.BacnetIPNetworkValueReadMethod.ReceiveBroadcast Then
                toResource.AccessType.Value = Configuration.Bacnet.ExternalPointAccessType.ReceiveBroadcastCOV
                ' Without UseAnyDevices, the device ID chosen above stays in place, so the
                ' broadcast is tied to that one device.
                If fromResource.UseAnyDevices.Value Then
                    toResource.UseCurrentDevice.Value = True
                    toResource.DeviceID.Value = bacnetService.DeviceInstance
                End If
            Else ' Poll
                toResource.AccessType.Value = Configuration.Bacnet.ExternalPointAccessType.ReadProperty
                toResource.PollTime.SetBaseUnits(fromResource.UpdateInterval.BaseUnits)
                toResource.PollTime.BaseValue = fromResource.UpdateInterval.BaseValue
            End If

            toResource.DefaultValue.Value = fromResource.DefaultValue.Value()

            ' Add default behavior for Direction
            If fromResource.IsUsingLocalDevice AndAlso fromResource.Direction = Configuration.IP.BacnetIPNetworkValueDirection.Read Then
                toResource.AccessType.Value = Configuration.Bacnet.ExternalPointAccessType.ReadProperty
                toResource.PollTime.BaseValue = 5
            End If
        End Sub

        ''' <summary>
        ''' Every writer gets WriteProperty access, whatever the source operation. The poll time is
        ''' always copied from UpdateInterval.
        ''' </summary>
        Private Sub ConfigureNetworkValueHasWriteToBacnet(fromResource As Configuration.IP.BacnetIPNetworkValueResource, toResource As Configuration.Bacnet.BacnetExternalPointResource)
            Dim bacnetService As IBacnetService = DirectCast(toResource.DevicePlatform.Device, INetworkObject).GetService(Of IBacnetService)()

            toResource.NetworkPointMode.Value = Configuration.Bacnet.ExternalPointMode.Writer
            toResource.BindingType.Value = Configuration.Bacnet.ExternalPointBindingType.BACnetPointValue
            toResource.AccessType.Value = Configuration.Bacnet.ExternalPointAccessType.WriteProperty

            If fromResource.IsUsingLocalDevice Then
                toResource.UseCurrentDevice.Value = True
                toResource.DeviceID.Value = bacnetService.DeviceInstance
            Else
                toResource.DeviceID.Value = fromResource.Target.Value.DeviceInstance.Value
            End If

            toResource.PollTime.SetBaseUnits(fromResource.UpdateInterval.BaseUnits)
            toResource.PollTime.BaseValue = fromResource.UpdateInterval.BaseValue

            Dim objectID As New ObjectIdentifier(fromResource.Target.Value.ObjectType.Value, fromResource.Target.Value.ObjectInstance.Value)

            toResource.ObjectID.Value = objectID.ToUInt32()
            toResource.PropertyID.Value = fromResource.Target.Value.PropertyIdentifier.Value

            ' Add default behavior for Direction
            If fromResource.IsUsingLocalDevice AndAlso fromResource.Direction = Configuration.IP.BacnetIPNetworkValueDirection.Write Then
                toResource.PollTime.BaseValue = 5
            End If
        End Sub

#End Region

#Region "Network Value Bacnet -> IP"

        ''' <summary>
        ''' A point whose binding type is still Unassigned produces no network value, and no
        ''' inactive resource is created for it.
        ''' </summary>
        Public Function ConvertNetworkValueFromBacnet(fromResource As Configuration.Bacnet.BacnetExternalPointResource, project As Project, platform As Platform) As Configuration.IP.BacnetIPNetworkValueResource
            If fromResource.BindingType.Value = Configuration.Bacnet.ExternalPointBindingType.Unassigned Then
                Return Nothing
            End If

            Dim resource As Configuration.IP.BacnetIPNetworkValueResource = DirectCast(project.ResourceManager.CreateInactiveResource(GetType(Configuration.IP.BacnetIPNetworkValueResource), fromResource.Index), Configuration.IP.BacnetIPNetworkValueResource)
            If resource Is Nothing Then
                Return Nothing
            End If

            resource.SuspendEvents()
            resource.BeginUpdate()

            LogManager.GetLogger("PlatformTraceSource").Info("Copying resource '{0}' into resource '{1}'.", fromResource.GetDefaultNameToDisplay(), resource.GetDefaultNameToDisplay())

            Try
                ' Overload resolution picks the external-point version of IsConfiguredHasRead here
                ' because fromResource is a BacnetExternalPointResource.
                If IsConfiguredHasRead(fromResource) Then
                    ConfigureNetworkValueHasReadFromBacnet(fromResource, resource)
                Else
                    ' Only the writer path needs the project, because a broadcast writer
                    ' reconfigures another resource in it.
                    ConfigureNetworkValueHasWriteFromBacnet(fromResource, resource, project)
                End If
            Catch ex As Exception
                LogManager.GetLogger("PlatformTraceSource").[Error](String.Format("Unable to copy resource '{0}' into resource '{1}'.", fromResource.GetDefaultNameToDisplay(), resource.GetDefaultNameToDisplay()), ex)
            End Try

            ' This is the same close-out order as the IP to BACnet direction, and it runs whether
            ' or not the copy above threw.
            resource.EndUpdate()
            resource.Save()
            resource.ResumeEvents()

            Return resource
        End Function

        ''' <summary>
        ''' The five read or subscribe access types count as reads. Every other access type, such as
        ''' WriteProperty or either SendBroadcastCOV, takes the writer path.
        ''' </summary>
        Private Function IsConfiguredHasRead(resource As Configuration.Bacnet.BacnetExternalPointResource) As Boolean
            Select Case resource.AccessType.Value
                Case Configuration.Bacnet.ExternalPointAccessType.ReadPropertyMultiple,
                     Configuration.Bacnet.ExternalPointAccessType.ReadProperty,
                     Configuration.Bacnet.ExternalPointAccessType.ConfirmedCOVSubscription,
                     Configuration.Bacnet.ExternalPointAccessType.UnconfirmedCOVSubscription,
                     Configuration.Bacnet.ExternalPointAccessType.ReceiveBroadcastCOV
                    Return True
                Case Else
                    Return False
            End Select
        End Function

        ''' <summary>
        ''' The target address is copied first in every case. The operation and read method are then
        ''' derived from the access type and the local-device flag.
        ''' </summary>
        Private Sub ConfigureNetworkValueHasReadFromBacnet(fromResource As Configuration.Bacnet.BacnetExternalPointResource, toResource As Configuration.IP.BacnetIPNetworkValueResource)
            toResource.Target.Value.DeviceInstance.Value = CInt(fromResource.DeviceID.Value)
            toResource.Target.Value.ObjectType.Value = fromResource.GetObjectIdentifier().ObjectType
            toResource.Target.Value.ObjectInstance.Value = fromResource.GetObjectIdentifier().InstanceId
            toResource.Target.Value.PropertyIdentifier.Value = fromResource.PropertyID.Value

            ' A local point becomes ReadLocalProperty unless it receives broadcasts, and then
            ' returns at once. That early return skips the DefaultValue copy at the end of this
            ' method.
            If fromResource.UseCurrentDevice.Value AndAlso fromResource.AccessType.Value <> Configuration.Bacnet.ExternalPointAccessType.ReceiveBroadcastCOV Then
                toResource.Operation.Value = Configuration.IP.BacnetIPNetworkValueOperation.ReadLocalProperty
                Return
            Else
                toResource.Operation.Value = Configuration.IP.BacnetIPNetworkValueOperation.ReadRemoteProperty

                ' A ReadProperty or ReadPropertyMultiple point on PresentValue is turned into a
                ' confirmed COV subscription, while any other property is polled. Either way,
                ' PollTime becomes UpdateInterval.
                If fromResource.AccessType.Value = Configuration.Bacnet.ExternalPointAccessType.ReadPropertyMultiple OrElse fromResource.AccessType.Value = Configuration.Bacnet.ExternalPointAccessType.ReadProperty Then
                    If fromResource.PropertyID.Value = PropertyIdentifier.PresentValue Then
                        toResource.ReadMethod.Value = Configuration.IP.BacnetIPNetworkValueReadMethod.SubscribeCOV
                        toResource.ConfirmedCov.Value = True
                    Else
                        toResource.ReadMethod.Value = Configuration.IP.BacnetIPNetworkValueReadMethod.Poll
                    End If

                    toResource.UpdateInterval.SetBaseUnits(fromResource.PollTime.BaseUnits)
                    toResource.UpdateInterval.BaseValue = fromResource.PollTime.BaseValue
                ElseIf fromResource.AccessType.Value = Configuration.Bacnet.ExternalPointAccessType.ConfirmedCOVSubscription OrElse fromResource.AccessType.Value = Configuration.Bacnet.ExternalPointAccessType.UnconfirmedCOVSubscription Then
                    toResource.ReadMethod.Value = Configuration.IP.BacnetIPNetworkValueReadMethod.SubscribeCOV
                    ' True for ConfirmedCOVSubscription and False for UnconfirmedCOVSubscription,
                    ' the only two values that can reach this branch.
                    toResource.ConfirmedCov.Value = fromResource.AccessType.Value <> Configuration.Bacnet.ExternalPointAccessType.UnconfirmedCOVSubscription
                    toResource.MaxReceiveTime.SetBaseUnits(fromResource.PollTime.BaseUnits)
                    toResource.MaxReceiveTime.BaseValue = fromResource.PollTime.BaseValue
                    toResource.CovSubscriptionTime.SetBaseUnits(fromResource.ServiceTime.BaseUnits)
                    toResource.CovSubscriptionTime.BaseValue = fromResource.ServiceTime.BaseValue
                ElseIf fromResource.AccessType.Value = Configuration.Bacnet.ExternalPointAccessType.ReceiveBroadcastCOV Then
                    toResource.ReadMethod.Value = Configuration.IP.BacnetIPNetworkValueReadMethod.ReceiveBroadcast
                    ' This is the inverse of the IP to BACnet mapping, where UseAnyDevices set
                    ' UseCurrentDevice.
                    If fromResource.UseCurrentDevice.Value Then
                        toResource.UseAnyDevices.Value = True
                    End If
                End If
            End If

            ' CSng narrows the external point's default value to Single for the network value.
            ' Remote reads and local broadcast receivers reach this line.
            toResource.DefaultValue.Value = CSng(fromResource.DefaultValue.Value())
        End Sub

        ''' <summary>
        ''' Writes to the current device either flag a broadcast or become WriteLocalProperty.
        ''' Writes to other devices become WriteRemoteProperty and also carry the poll time as
        ''' UpdateInterval.
        ''' </summary>
        Private Sub ConfigureNetworkValueHasWriteFromBacnet(fromResource As Configuration.Bacnet.BacnetExternalPointResource, toResource As Configuration.IP.BacnetIPNetworkValueResource, project As Project)
            If fromResource.UseCurrentDevice.Value Then
                If fromResource.AccessType.Value = Configuration.Bacnet.ExternalPointAccessType.SendLocalBroadcastCOV OrElse fromResource.AccessType.Value = Configuration.Bacnet.ExternalPointAccessType.SendGlobalBroadcastCOV Then
                    ' Broadcast sends are recorded on the local object that the point names, not
                    ' on the network value.
                    ConfigureTargetResourceBroadcastMode(fromResource, project)
                    ' FastSetValue stores Integer.MinValue, which matches none of the named
                    ' operations. DeleteUponInvalidConversion checks for exactly this value to
                    ' remove the resource.
                    toResource.Operation.FastSetValue(Integer.MinValue)
                Else
                    toResource.Operation.Value = Configuration.IP.BacnetIPNetworkValueOperation.WriteLocalProperty
                End If
            Else
                toResource.Operation.Value = Configuration.IP.BacnetIPNetworkValueOperation.WriteRemoteProperty
                toResource.UpdateInterval.SetBaseUnits(fromResource.PollTime.BaseUnits)
                toResource.UpdateInterval.BaseValue = fromResource.PollTime.BaseValue
            End If

            ' The target fields are filled for every writer, including the ones marked for
            ' deletion above.
            toResource.Target.Value.DeviceInstance.Value = CInt(fromResource.DeviceID.Value)
            toResource.Target.Value.ObjectType.Value = fromResource.GetObjectIdentifier().ObjectType
            toResource.Target.Value.ObjectInstance.Value = fromResource.GetObjectIdentifier().InstanceId
            toResource.Target.Value.PropertyIdentifier.Value = fromResource.PropertyID.Value
        End Sub

        ''' <summary>
        ''' Finds the local IP resource behind the point's object identifier and sets its
        ''' BroadcastMode to Local or Global, depending on the send access type. If no resource is
        ''' found, it only logs a warning.
        ''' </summary>
        Private Sub ConfigureTargetResourceBroadcastMode(fromResource As Configuration.Bacnet.BacnetExternalPointResource, project As Project)
            Dim objectID As ObjectIdentifier = fromResource.GetObjectIdentifier()
            If objectID Is Nothing Then
                Return
            End If

            Dim objectType As Type = objectID.GetAssociatedStandardObjectType()
            ' The BACnet instance is treated as one-based and the resource index as zero-based.
            ' The log below adds the 1 back.
            Dim instance As Integer = objectID.InstanceId - 1

            Dim targetResource As Configuration.ResourceUsageInfo = Nothing
            Dim broadcastMode As Configuration.IP.BacnetIPNetworkValueBroadcastMode
            If fromResource.AccessType.Value = Configuration.Bacnet.ExternalPointAccessType.SendLocalBroadcastCOV Then
                broadcastMode = Configuration.IP.BacnetIPNetworkValueBroadcastMode.Local
            Else
                broadcastMode = Configuration.IP.BacnetIPNetworkValueBroadcastMode.Global
            End If

            Select Case True
                Case objectType Is GetType(AnalogInput) OrElse objectType Is GetType(BinaryInput) OrElse objectType Is GetType(MultiStateInput)
                    ' Input instances of 200 and above, and of 100 and above, are remapped before
                    ' lookup. For example, InstanceId 206 gives 205 and then 28 + 5 = 33,
                    ' InstanceId 106 gives 105 and then 16 + 5 = 21, and InstanceId 50 stays 49.
                    If instance >= 200 Then
                        instance = 28 + (instance - 200)
                    ElseIf instance >= 100 Then
                        instance = 16 + (instance - 100)
                    End If

                    ' A BACnet hardware input resource info is created at the remapped index only
                    ' to pass to the IO converter. The converter's returned index is what the IP
                    ' resource is looked up by.
                    Dim bacnetHardwareInput As Configuration.ResourceUsageInfo = DirectCast(Activator.CreateInstance(GetType(Configuration.Bacnet.BacnetHardwareInputResource), instance), Configuration.ResourceUsageInfo)
                    Dim converter As New BacnetIPIOResourceConverter()
                    instance = converter.ConvertInputIndexToModuleBasedIndex(bacnetHardwareInput, project)

                    Dim hardwareInput As Configuration.IP.BacnetIPHardwareInputResource = DirectCast(project.ResourceManager.GetResourceInfo(GetType(Configuration.IP.BacnetIPHardwareInputResource), instance, True), Configuration.IP.BacnetIPHardwareInputResource)
                    If hardwareInput IsNot Nothing Then
                        hardwareInput.BroadcastMode.Value = broadcastMode
                        ' The broadcast mode is saved on its own because this resource lies
                        ' outside the BeginUpdate/Save bracket of the resource being converted.
                        hardwareInput.BroadcastMode.Save()

                        targetResource = hardwareInput
                    End If

                Case objectType Is GetType(AnalogOutput) OrElse objectType Is GetType(BinaryOutput) OrElse objectType Is GetType(MultiStateOutput)
                    ' Outputs use their own offsets. For example, InstanceId 201 gives 200 and
                    ' then 24 + 0 = 24, and InstanceId 103 gives 102 and then 12 + 2 = 14.
                    If instance >= 200 Then
                        instance = 24 + (instance - 200)
                    ElseIf instance >= 100 Then
                        instance = 12 + (instance - 100)
                    End If

                    Dim bacnetHardwareOutput As Configuration.ResourceUsageInfo = DirectCast(Activator.CreateInstance(GetType(Configuration.Bacnet.BacnetHardwareOutputResource), instance), Configuration.ResourceUsageInfo)
                    Dim converter As New BacnetIPIOResourceConverter()
                    instance = converter.ConvertOutputIndexToModuleBasedIndex(bacnetHardwareOutput, project)

                    Dim hardwareOutput As Configuration.IP.BacnetIPHardwareOutputResource = DirectCast(project.ResourceManager.GetResourceInfo(GetType(Configuration.IP.BacnetIPHardwareOutputResource), instance, True), Configuration.IP.BacnetIPHardwareOutputResource)
                    If hardwareOutput IsNot Nothing Then
                        hardwareOutput.BroadcastMode.Value = broadcastMode
                        hardwareOutput.BroadcastMode.Save()

                        targetResource = hardwareOutput
                    End If
                ' Value objects and loops skip any remapping and look up the IP resource directly
                ' at InstanceId minus one.
                Case objectType Is GetType(BinaryValue)
                    Dim binaryValueResource As Configuration.IP.BacnetIPBinaryValueResource = DirectCast(project.ResourceManager.GetResourceInfo(GetType(Configuration.IP.BacnetIPBinaryValueResource), instance, True), Configuration.IP.BacnetIPBinaryValueResource)
                    If binaryValueResource IsNot Nothing Then
                        binaryValueResource.BroadcastMode.Value = broadcastMode
                        binaryValueResource.BroadcastMode.Save()

                        targetResource = binaryValueResource
                    End If

                Case objectType Is GetType(MultiStateValue)
                    Dim multiStateValueResource As Configuration.IP.BacnetIPMultiStateValueResource = DirectCast(project.ResourceManager.GetResourceInfo(GetType(Configuration.IP.BacnetIPMultiStateValueResource), instance, True), Configuration.IP.BacnetIPMultiStateValueResource)
                    If multiStateValueResource IsNot Nothing Then
                        multiStateValueResource.BroadcastMode.Value = broadcastMode
                        multiStateValueResource.BroadcastMode.Save()

                        targetResource = multiStateValueResource
                    End If

                Case objectType Is GetType(AnalogValue)
                    Dim analogValueResource As Configuration.IP.BacnetIPAnalogValueResource = DirectCast(project.ResourceManager.GetResourceInfo(GetType(Configuration.IP.BacnetIPAnalogValueResource), instance, True), Configuration.IP.BacnetIPAnalogValueResource)
                    If analogValueResource IsNot Nothing Then
                        analogValueResource.BroadcastMode.Value = broadcastMode
                        analogValueResource.BroadcastMode.Save()

                        targetResource = analogValueResource
                    End If

                ' Loop is bracketed because it is a Visual Basic keyword. A loop object maps to
                ' the PID resource.
                Case objectType Is GetType([Loop])
                    Dim pid As Configuration.IP.BacnetIPPidResource = DirectCast(project.ResourceManager.GetResourceInfo(GetType(Configuration.IP.BacnetIPPidResource), instance, True), Configuration.IP.BacnetIPPidResource)
                    If pid IsNot Nothing Then
                        pid.BroadcastMode.Value = broadcastMode
                        pid.BroadcastMode.Save()

                        targetResource = pid
                    End If
            End Select

            ' An object type matching no case, or a lookup returning Nothing, leaves
            ' targetResource empty. For input and output objects, the number logged is the
            ' remapped index plus one, so it can differ from the original InstanceId.
            If targetResource Is Nothing Then
                LogManager.GetLogger("PlatformTraceSource").Warn(String.Format("Unable to configure broadcast mode on object '{0} {1}'.", objectType.Name, instance + 1))
            Else
                LogManager.GetLogger("PlatformTraceSource").Info(String.Format("Enabled broadcast mode on resource '{0}'.", targetResource.Name))
            End If

        End Sub

#End Region


        ''' <summary>
        ''' Removes a converted network value whose operation holds the Integer.MinValue marker set
        ''' for local broadcast writers. Any other object, or any network value with a real
        ''' operation, is left untouched.
        ''' </summary>
        Public Shared Sub DeleteUponInvalidConversion(obj As [Object])
            Select Case True
                Case TypeOf obj Is Configuration.IP.BacnetIPNetworkValueResource
                    Dim networkValueResource As Configuration.IP.BacnetIPNetworkValueResource = DirectCast(obj, Configuration.IP.BacnetIPNetworkValueResource)

                    If networkValueResource.Operation.Value = CType(Integer.MinValue, Configuration.IP.BacnetIPNetworkValueOperation) Then
                        ' The name is read before Delete so that it can still be logged
                        ' afterwards.
                        Dim deletedResourceName As String = networkValueResource.Name()
                        networkValueResource.Delete()

                        LogManager.GetLogger("PlatformTraceSource").Info(String.Format("Resource '{0}' deleted upon conversion.", deletedResourceName))
                    End If

            End Select
        End Sub

    End Class
End Namespace
