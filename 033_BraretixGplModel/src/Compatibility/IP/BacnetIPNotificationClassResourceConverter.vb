' Converts notification class configuration in both directions between the BACnet/IP resource
' model and the generic BACnet model. ConvertResourceTo picks a direction from the source's
' runtime type and the requested target type. Each direction creates an inactive resource at the
' source's index and suspends its events inside a BeginUpdate/EndUpdate bracket. It then copies
' the name, the three transition priorities, the acknowledgement flags and every recipient's days,
' times, process, confirmation mode and transition flags, then saves. The friend helper class maps
' recipient addressing between IP text plus port and MAC address elements. Copy errors are logged
' and swallowed, so a partly filled resource is still saved and returned.
Imports System.Net
Imports System.Text.RegularExpressions

Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Shared.Properties

Namespace Compatibility.IP

    ''' <summary>
    ''' BACnet/IP notification class resource converter
    ''' </summary>
    Public Class BacnetIPNotificationClassResourceConverter
        Implements IResourceConverter

        ''' <inheritdoc/>
        Public Function ConvertResourceTo(ByVal fromResource As AdvancedConfigurableResource, ByVal toRessourceType As Type, ByVal project As Project, ByVal platform As Platform) As AdvancedConfigurableResource Implements IResourceConverter.ConvertResourceTo
            ' Select Case True tests each Case as a boolean in order, and the first true one runs.
            ' IsAssignableFrom lets the requested type be the named class or a base of it. For
            ' example, a BACnet/IP source with target BacnetNotificationClassResource takes the
            ' first branch.
            Select Case True
                Case TypeOf fromResource Is BacnetIPNotificationClassResource AndAlso GetType(BacnetNotificationClassResource).IsAssignableFrom(toRessourceType)
                    Return Me.ConvertNotificationClassToBacnet(DirectCast(fromResource, BacnetIPNotificationClassResource), project, platform)
                Case TypeOf fromResource Is BacnetNotificationClassResource AndAlso GetType(BacnetIPNotificationClassResource).IsAssignableFrom(toRessourceType)
                    Return Me.ConvertNotificationClassFromBacnet(DirectCast(fromResource, BacnetNotificationClassResource), project, platform)
                Case Else
                    ' Every other pairing throws. A Nothing source also lands here, because TypeOf
                    ' Nothing is False, and fromResource.GetType() then raises
                    ' NullReferenceException.
                    Throw New Exception(String.Format("Unsupported conversion from {0} to {1}", fromResource.GetType().FullName, toRessourceType.FullName))
            End Select
        End Function

        ''' <summary>
        ''' Convert a BACnet/IP notification class resource to a BACnet notification class resource.
        ''' </summary>
        ''' <param name="fromResource">BACnet/IP notification class resource to copy from.</param>
        ''' <param name="project">Project</param>
        ''' <param name="platform">Platform to use for new resource.</param>
        ''' <returns>New BACnet notification class resource</returns>
        Public Function ConvertNotificationClassToBacnet(ByVal fromResource As BacnetIPNotificationClassResource, ByVal project As Project, ByVal platform As Platform) As BacnetNotificationClassResource
            ' Indexes at or past the device platform's resource count are skipped. For example,
            ' with a limit of 8, index 8 returns Nothing. The limit comes from
            ' project.DevicePlatform, not from the platform argument.
            If fromResource.Index >= project.DevicePlatform.GetMaximumNumberOfResource(GetType(BacnetNotificationClassResource)) Then
                Return Nothing
            End If

            ' The new resource keeps the source's index, so references by class number stay valid
            ' after conversion.
            Dim toResource As BacnetNotificationClassResource = DirectCast(project.ResourceManager.CreateInactiveResource(GetType(BacnetNotificationClassResource), fromResource.Index), BacnetNotificationClassResource)
            If toResource Is Nothing Then
                Return Nothing
            End If

            ' Events stay suspended and the update stays open during all writes. Because both Try
            ' blocks catch everything, EndUpdate, Save and ResumeEvents below always run once this
            ' point is reached.
            toResource.SuspendEvents()
            toResource.BeginUpdate()

            NLog.LogManager.GetLogger("PlatformTraceSource").Info("Copying resource '{0}' into resource '{1}'.", fromResource.GetDefaultNameToDisplay(), toResource.GetDefaultNameToDisplay())

            ' An exception here stops the remaining copying, but the resource is still saved with
            ' whatever was written so far.
            Try
                toResource.ObjectName.Value = fromResource.ObjectName.Value

                ' Priority elements 0, 1 and 2 hold to-normal, to-fault and to-off-normal. The
                ' reverse method reads the same positions, so a round trip keeps each value in
                ' place.
                DirectCast(toResource.Priority.Elements(0), ObjectProperty).Value = fromResource.ToNormalPriority.Value
                DirectCast(toResource.Priority.Elements(1), ObjectProperty).Value = fromResource.ToFaultPriority.Value
                DirectCast(toResource.Priority.Elements(2), ObjectProperty).Value = fromResource.ToOffNormalPriority.Value
                ' Bits 5, 6 and 7 carry to-normal, to-fault and to-off-normal. The same positions
                ' are used for EventTransitionBits below and in the reverse method.
                toResource.AckRequired.Bits(5).Value = fromResource.AckRequired.Value.ToNormal.Value
                toResource.AckRequired.Bits(6).Value = fromResource.AckRequired.Value.ToFault.Value
                toResource.AckRequired.Bits(7).Value = fromResource.AckRequired.Value.ToOffNormal.Value

                ' Destinations are emptied first, so the target holds only recipients copied from
                ' this source.
                toResource.Destinations.Clear()

                ' eltIndex is incremented before the check, making it one-based. With a maximum of
                ' 3 and five recipients, three are copied and the loop exits on the fourth; the
                ' rest are dropped without logging.
                Dim eltIndex As Integer = 0
                For Each fromRecipient As BacnetIPNotificationRecipient In fromResource.Recipients.Value
                    eltIndex += 1
                    If eltIndex > toResource.Destinations.MaximumNumberOfElements Then
                        Exit For
                    End If
                    ' Each recipient has its own Try. A failure midway leaves this destination
                    ' partly filled, and it is still added below.
                    Dim toRecipient As BacnetDestinationProperty = New BacnetDestinationProperty(toResource, fromRecipient.Name.Value)
                    Try
                        toRecipient.DestinationName.Value = fromRecipient.Name.Value
                        ' ValidDays uses bit 1 for Sunday and bits 7 down to 2 for Monday through
                        ' Saturday. The reverse method applies the same mapping.
                        toRecipient.ValidDays.Bits(1).Value = fromRecipient.DayOfWeek.Value.Sunday.Value
                        toRecipient.ValidDays.Bits(7).Value = fromRecipient.DayOfWeek.Value.Monday.Value
                        toRecipient.ValidDays.Bits(6).Value = fromRecipient.DayOfWeek.Value.Tuesday.Value
                        toRecipient.ValidDays.Bits(5).Value = fromRecipient.DayOfWeek.Value.Wednesday.Value
                        toRecipient.ValidDays.Bits(4).Value = fromRecipient.DayOfWeek.Value.Thursday.Value
                        toRecipient.ValidDays.Bits(3).Value = fromRecipient.DayOfWeek.Value.Friday.Value
                        toRecipient.ValidDays.Bits(2).Value = fromRecipient.DayOfWeek.Value.Saturday.Value
                        ' The pattern accepts 24-hour H:MM or HH:MM. "7:05" gives hour 7, minute
                        ' 5. "24:00" or "7:5" fails to match, and FromTime then keeps whatever the
                        ' new destination started with.
                        Dim fromMatch As Match = Regex.Match(fromRecipient.StartTime.Value, "^(?<HH>0?[0-9]|1[0-9]|2[0-3]):(?<MM>[0-5][0-9])$")
                        If fromMatch.Success Then
                            toRecipient.FromTime.Hour.Value = CType(fromMatch.Groups("HH").Value, Integer)
                            toRecipient.FromTime.Minute.Value = CType(fromMatch.Groups("MM").Value, Integer)
                            toRecipient.FromTime.Second.Value = 0
                        End If
                        Dim toMatch As Match = Regex.Match(fromRecipient.EndTime.Value, "^(?<HH>0?[0-9]|1[0-9]|2[0-3]):(?<MM>[0-5][0-9])$")
                        If toMatch.Success Then
                            toRecipient.ToTime.Hour.Value = CType(toMatch.Groups("HH").Value, Integer)
                            toRecipient.ToTime.Minute.Value = CType(toMatch.Groups("MM").Value, Integer)
                            ' The end second is set to 59 so the whole end minute is included. For
                            ' example, "17:30" becomes 17:30:59, and the reverse conversion drops
                            ' the seconds again.
                            toRecipient.ToTime.Second.Value = 59
                        End If
                        toRecipient.ProcessIdentifier.Value = fromRecipient.ProcessIdentifier.Value
                        ' Only Confirmed maps to True; any other notification type value yields
                        ' unconfirmed.
                        toRecipient.IssueConfirmedNotifications.Value = (fromRecipient.NotificationType.Value = BacnetIPNotificationType.Confirmed)
                        toRecipient.EventTransitionBits.Bits(5).Value = fromRecipient.TransitionEnable.Value.ToNormal.Value
                        toRecipient.EventTransitionBits.Bits(6).Value = fromRecipient.TransitionEnable.Value.ToFault.Value
                        toRecipient.EventTransitionBits.Bits(7).Value = fromRecipient.TransitionEnable.Value.ToOffNormal.Value
                        ' Addressing is mapped by the helper, which also decides MAC length from
                        ' the recipient type and address type.
                        BacnetIPRecipientConversionHelper.CopyRecipientPropertiesToBacnet(fromRecipient.Recipient.Value, toRecipient.Recipient)
                    Catch ex As Exception
                        NLog.LogManager.GetLogger("PlatformTraceSource").Error(String.Format("Unable to copy all destination '{0}' properties.", fromRecipient.Name.Value), ex)
                    End Try
                    ' The destination is added even when its inner copy failed.
                    toResource.Destinations.Add(toRecipient)
                Next

            Catch ex As Exception
                NLog.LogManager.GetLogger("PlatformTraceSource").Error(String.Format("Unable to copy all resource '{0}' properties.", fromResource.GetDefaultNameToDisplay()), ex)
            End Try

            ' The update is closed before Save, and events resume only after the save.
            toResource.EndUpdate()
            toResource.Save()
            toResource.ResumeEvents()

            Return toResource
        End Function

        ''' <summary>
        ''' Convert a BACnet/IP notification class resource from a BACnet notification class resource.
        ''' </summary>
        ''' <param name="fromResource">BACnet notification class resource to copy from.</param>
        ''' <param name="project">Project</param>
        ''' <param name="platform">Platform to use for new resource.</param>
        ''' <returns>New BACnet/IP notification class resource</returns>
        Public Function ConvertNotificationClassFromBacnet(ByVal fromResource As BacnetNotificationClassResource, ByVal project As Project, ByVal platform As Platform) As BacnetIPNotificationClassResource
            ' A source with no destinations produces no BACnet/IP resource. Instead, each alarm
            ' provider whose notification class equals this index is detached, so none is left
            ' pointing at a class that will not be created.
            If fromResource.Destinations.Elements.Count = 0 Then
                Dim bacnetAlarmProviders As List(Of IBacnetIPAlarmProvider) = project.ResourceManager.GetResources(Of IBacnetIPAlarmProvider)(True)
                For Each bacnetAlarmProvider As IBacnetIPAlarmProvider In bacnetAlarmProviders
                    If bacnetAlarmProvider.AlarmProperty IsNot Nothing _
                        AndAlso bacnetAlarmProvider.AlarmProperty.Value IsNot Nothing _
                        AndAlso bacnetAlarmProvider.AlarmProperty.Value.NotificationClass.Value = fromResource.Index Then

                        ' The value -1 makes the provider's class number no longer match this
                        ' index.
                        bacnetAlarmProvider.AlarmProperty.Value.NotificationClass.Value = -1
                        ' Only providers that are also configurable resources are saved; others
                        ' keep the change in memory only.
                        If TypeOf bacnetAlarmProvider Is AdvancedConfigurableResource Then
                            DirectCast(bacnetAlarmProvider, AdvancedConfigurableResource).Save()
                        End If
                    End If
                Next
                Return Nothing
            End If

            ' Unlike the opposite direction, no platform count limit is checked here.
            Dim toResource As BacnetIPNotificationClassResource = DirectCast(project.ResourceManager.CreateInactiveResource(GetType(BacnetIPNotificationClassResource), fromResource.Index), BacnetIPNotificationClassResource)
            If toResource Is Nothing Then
                Return Nothing
            End If

            toResource.SuspendEvents()
            toResource.BeginUpdate()

            NLog.LogManager.GetLogger("PlatformTraceSource").Info("Copying resource '{0}' into resource '{1}'.", fromResource.GetDefaultNameToDisplay(), toResource.GetDefaultNameToDisplay())

            Try
                toResource.ObjectName.Value = fromResource.ObjectName.Value

                ' Element values are converted with CType. Non-numeric content throws, and the
                ' outer Try catches it, leaving later fields uncopied.
                toResource.ToNormalPriority.Value = CType(DirectCast(fromResource.Priority.Elements(0), ObjectProperty).Value, Integer)
                toResource.ToFaultPriority.Value = CType(DirectCast(fromResource.Priority.Elements(1), ObjectProperty).Value, Integer)
                toResource.ToOffNormalPriority.Value = CType(DirectCast(fromResource.Priority.Elements(2), ObjectProperty).Value, Integer)
                toResource.AckRequired.Value.ToNormal.Value = fromResource.AckRequired.Bits(5).Value
                toResource.AckRequired.Value.ToFault.Value = fromResource.AckRequired.Bits(6).Value
                toResource.AckRequired.Value.ToOffNormal.Value = fromResource.AckRequired.Bits(7).Value

                toResource.Recipients.Value.Clear()

                ' Here toRecipient is the source destination and fromRecipient is the new
                ' BACnet/IP target. No element limit is applied in this direction.
                For Each toRecipient As BacnetDestinationProperty In fromResource.Destinations.Elements
                    Dim fromRecipient As New BacnetIPNotificationRecipient()
                    Try
                        fromRecipient.Name.Value = toRecipient.DestinationName.Value
                        fromRecipient.DayOfWeek.Value.Sunday.Value = toRecipient.ValidDays.Bits(1).Value
                        fromRecipient.DayOfWeek.Value.Monday.Value = toRecipient.ValidDays.Bits(7).Value
                        fromRecipient.DayOfWeek.Value.Tuesday.Value = toRecipient.ValidDays.Bits(6).Value
                        fromRecipient.DayOfWeek.Value.Wednesday.Value = toRecipient.ValidDays.Bits(5).Value
                        fromRecipient.DayOfWeek.Value.Thursday.Value = toRecipient.ValidDays.Bits(4).Value
                        fromRecipient.DayOfWeek.Value.Friday.Value = toRecipient.ValidDays.Bits(3).Value
                        fromRecipient.DayOfWeek.Value.Saturday.Value = toRecipient.ValidDays.Bits(2).Value
                        ' Hour and minute are converted to Integer first because the D2 format
                        ' specifier applies only to integral types. Hour 7 and minute 5 give
                        ' "07:05", which the forward pattern accepts. Seconds are discarded.
                        fromRecipient.StartTime.Value = String.Format("{0:D2}:{1:D2}", CType(toRecipient.FromTime.Hour.Value, Integer), CType(toRecipient.FromTime.Minute.Value, Integer))
                        fromRecipient.EndTime.Value = String.Format("{0:D2}:{1:D2}", CType(toRecipient.ToTime.Hour.Value, Integer), CType(toRecipient.ToTime.Minute.Value, Integer))
                        fromRecipient.ProcessIdentifier.Value = CType(toRecipient.ProcessIdentifier.Value, Integer)
                        ' The boolean flag selects one of the two notification types; there is no
                        ' third outcome.
                        fromRecipient.NotificationType.Value = If(toRecipient.IssueConfirmedNotifications.Value, BacnetIPNotificationType.Confirmed, BacnetIPNotificationType.Unconfirmed)
                        fromRecipient.TransitionEnable.Value.ToNormal.Value = toRecipient.EventTransitionBits.Bits(5).Value
                        fromRecipient.TransitionEnable.Value.ToFault.Value = toRecipient.EventTransitionBits.Bits(6).Value
                        fromRecipient.TransitionEnable.Value.ToOffNormal.Value = toRecipient.EventTransitionBits.Bits(7).Value
                        ' Address fields are filled by the helper into the recipient's nested
                        ' value.
                        BacnetIPRecipientConversionHelper.CopyRecipientPropertiesFromBacnet(toRecipient.Recipient, fromRecipient.Recipient.Value)
                    Catch ex As Exception
                        NLog.LogManager.GetLogger("PlatformTraceSource").Error(String.Format("Unable to copy all destination '{0}' properties.", toRecipient.DestinationName.Value), ex)
                    End Try
                    ' The recipient is added even when its inner copy failed.
                    toResource.Recipients.Value.Add(fromRecipient)
                Next

            Catch ex As Exception
                NLog.LogManager.GetLogger("PlatformTraceSource").Error(String.Format("Unable to copy all resource '{0}' properties.", fromResource.GetDefaultNameToDisplay()), ex)
            End Try

            toResource.EndUpdate()
            toResource.Save()
            toResource.ResumeEvents()

            Return toResource
        End Function

    End Class

    ''' <summary>
    ''' Shared routines that map a recipient's address between IP text with a separate port and a
    ''' length-prefixed list of MAC address elements, in both directions.
    ''' </summary>
    Friend Class BacnetIPRecipientConversionHelper

        Public Shared Sub CopyRecipientPropertiesFromBacnet(ByVal fromRecipient As BacnetRecipientProperty, ByVal toRecipient As BacnetIPRecipient)
            toRecipient.RecipientType.Value = fromRecipient.Type.Value
            toRecipient.DeviceInstance.Value = CType(fromRecipient.DeviceObjectInstance.Value, Integer)
            toRecipient.NetworkNumber.Value = CType(fromRecipient.Network.Value, Integer)
            ' A MAC length above 1 means IP; 1 or less means MS/TP, including length 0 used for
            ' broadcasts. For example, length 6 gives IP, length 1 gives MS/TP with element 0, and
            ' length 0 gives MS/TP with address 0.
            toRecipient.AddressType.Value = If(fromRecipient.MacAddressLength.Value > 1, BacnetIPRecipientAddressType.IP, BacnetIPRecipientAddressType.MSTP)
            toRecipient.MSTPAddress.Value = If(fromRecipient.MacAddressLength.Value = 1, DirectCast(fromRecipient.MacAddress.Elements(0), ObjectProperty).Value, 0)
            If fromRecipient.MacAddressLength.Value > 1 Then
                ' Only elements 0 to 3 form the IPv4 address, and the byte-array constructor
                ' renders it as dotted text. Elements 4 and 5 are not read, because the port comes
                ' from MacAddressPort.
                toRecipient.IPAddress.Value = New IPAddress({DirectCast(fromRecipient.MacAddress.Elements(0), ObjectProperty).Value,
                                                                 DirectCast(fromRecipient.MacAddress.Elements(1), ObjectProperty).Value,
                                                                 DirectCast(fromRecipient.MacAddress.Elements(2), ObjectProperty).Value,
                                                                 DirectCast(fromRecipient.MacAddress.Elements(3), ObjectProperty).Value}).ToString()
            End If
            ' The port is copied whatever the address type.
            toRecipient.IPPort.Value = CType(fromRecipient.MacAddressPort.Value, Integer)
        End Sub

        Public Shared Sub CopyRecipientPropertiesToBacnet(ByVal fromRecipient As BacnetIPRecipient, ByVal toRecipient As BacnetRecipientProperty)
            ' Numeric fields are widened to Double for the BACnet property values.
            toRecipient.Type.Value = fromRecipient.RecipientType.Value
            toRecipient.DeviceObjectInstance.Value = CType(fromRecipient.DeviceInstance.Value, Double)
            toRecipient.Network.Value = CType(fromRecipient.NetworkNumber.Value, Double)
            ' The port is written for every recipient type, broadcasts included.
            toRecipient.MacAddressPort.Value = CType(fromRecipient.IPPort.Value, Double)
            ' Broadcast types clear the MAC length. Local broadcast forces network 0 and global
            ' broadcast forces 65535, overriding the number copied above. Remote broadcast keeps
            ' the copied network.
            Select Case toRecipient.Type.Value
                Case BacnetRecipientType.localBroadcast
                    toRecipient.MacAddressLength.Value = 0
                    toRecipient.Network.Value = 0
                Case BacnetRecipientType.globalBroadcast
                    toRecipient.MacAddressLength.Value = 0
                    toRecipient.Network.Value = UShort.MaxValue
                Case BacnetRecipientType.remoteBroadcast
                    toRecipient.MacAddressLength.Value = 0
                Case Else
                    ' Non-broadcast recipients are addressed by AddressType. MS/TP gives length 1
                    ' with a single element. IP gives length 6 with four address elements written,
                    ' while elements 4 and 5 stay as they were.
                    Select Case fromRecipient.AddressType.Value
                        Case BacnetIPRecipientAddressType.MSTP
                            toRecipient.MacAddressLength.Value = 1
                            DirectCast(toRecipient.MacAddress.Elements(0), ObjectProperty).Value = fromRecipient.MSTPAddress.Value
                        Case BacnetIPRecipientAddressType.IP
                            toRecipient.MacAddressLength.Value = 6
                            Dim address As IPAddress = Nothing
                            ' If the IP text fails to parse, the length is still 6 but the
                            ' elements are left untouched.
                            If IPAddress.TryParse(fromRecipient.IPAddress.Value, address) Then
                                ' GetAddressBytes(0) indexes the returned array, and each call
                                ' builds a new array. Only the first four bytes are taken, so an
                                ' IPv6 string that parses contributes just its first four bytes.
                                DirectCast(toRecipient.MacAddress.Elements(0), ObjectProperty).Value = address.GetAddressBytes(0)
                                DirectCast(toRecipient.MacAddress.Elements(1), ObjectProperty).Value = address.GetAddressBytes(1)
                                DirectCast(toRecipient.MacAddress.Elements(2), ObjectProperty).Value = address.GetAddressBytes(2)
                                DirectCast(toRecipient.MacAddress.Elements(3), ObjectProperty).Value = address.GetAddressBytes(3)
                            End If
                    End Select
            End Select
        End Sub

    End Class

End Namespace
