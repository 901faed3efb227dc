' Converts between a BACnet IP device resource and two standard BACnet resources, a real-time
' clock resource and an automatic time sync resource. ConvertResourceTo picks one of four
' conversion functions from the source instance's type and the requested target type, and throws
' for any other pairing. The real-time clock conversions, in both directions, only create a fresh
' inactive resource of the target type and copy nothing. The time sync conversions create an
' inactive target, suspend its events, and copy interval settings and recipient lists inside a try
' block that only logs failures. They then save the target and resume its events, so a partly
' copied target is still saved and returned.
Imports System.Linq
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties
Imports NLog

Namespace Compatibility.IP
    ''' <summary>
    ''' Handle certain resource conversions between BACnet IP and standard BACnet.
    ''' </summary>
    Public Class BacnetIPDeviceResourceConverter
        Implements IResourceConverter

#Region " Methods "

        ''' <summary>
        ''' Convert the given resource into another resource type.
        ''' </summary>
        ''' <param name="fromResource">The resource to convert.</param>
        ''' <param name="toRessourceType">The type of resource to generate.</param>
        ''' <param name="project">The real-time project.</param>
        ''' <param name="platform">The platform used by the project.</param>
        ''' <returns>The converted resource.</returns>
        Public Function ConvertResourceTo(ByVal fromResource As AdvancedConfigurableResource, ByVal toRessourceType As Type, ByVal project As Project, ByVal platform As Platform) As AdvancedConfigurableResource Implements IResourceConverter.ConvertResourceTo
            ' Select Case True takes the first Case whose condition is True.
            ' GetType(X).IsAssignableFrom(toRessourceType) matches when the requested type is X or
            ' derives from X.
            Select Case True
                Case TypeOf fromResource Is BacnetIPDeviceResource AndAlso GetType(BacnetRealTimeClockResource).IsAssignableFrom(toRessourceType)
                    Return Me.ConvertDeviceToBacnet(CType(fromResource, BacnetIPDeviceResource), project, platform)
                Case TypeOf fromResource Is BacnetRealTimeClockResource AndAlso GetType(BacnetIPDeviceResource).IsAssignableFrom(toRessourceType)
                    Return Me.ConvertDeviceFromBacnet(CType(fromResource, BacnetRealTimeClockResource), project, platform)
                Case TypeOf fromResource Is BacnetIPDeviceResource AndAlso GetType(BacnetAutomaticTimeSyncResource).IsAssignableFrom(toRessourceType)
                    ' A platform without the "TimeSyncService" requirement gets Nothing rather
                    ' than an exception, so callers must handle a missing result.
                    If (Not platform.SupportsRequirement("TimeSyncService"))
                        Return Nothing
                    End If
                    ' A device with no direct and no UTC recipients also yields Nothing, so no
                    ' empty automatic time sync resource is created. The reverse direction makes
                    ' no such check.
                    If (CType(fromResource, BacnetIPDeviceResource).TimeSyncRecipients.Value.Count = 0 AndAlso
                        CType(fromResource, BacnetIPDeviceResource).UtcTimeSyncRecipients.Value.Count = 0) Then
                        Return Nothing
                    End If
                    Return Me.ConvertDeviceToBacnetAutomaticTimeSync(CType(fromResource, BacnetIPDeviceResource), project, platform)
                Case TypeOf fromResource Is BacnetAutomaticTimeSyncResource AndAlso GetType(BacnetIPDeviceResource).IsAssignableFrom(toRessourceType)
                    Return Me.ConvertDeviceFromBacnetAutomaticTimeSync(CType(fromResource, BacnetAutomaticTimeSyncResource), project, platform)
                Case Else
                    ' Every other source and target pairing ends here, and the message carries
                    ' both full type names.
                    Throw New Exception(String.Format("Unsupported conversion from {0} to {1}", fromResource.GetType().FullName, toRessourceType.FullName))
            End Select
        End Function

        ''' <summary>
        ''' fromResource and platform are not read, so none of the device's settings reach the
        ''' returned clock resource.
        ''' </summary>
        Public Function ConvertDeviceToBacnet(ByVal fromResource As BacnetIPDeviceResource, ByVal project As Project, ByVal platform As Platform) As BacnetRealTimeClockResource
            Return CType(project.ResourceManager.CreateInactiveResource(GetType(BacnetRealTimeClockResource), 0), BacnetRealTimeClockResource)
        End Function

        Public Function ConvertDeviceToBacnetAutomaticTimeSync(ByVal fromResource As BacnetIPDeviceResource, ByVal project As Project, ByVal platform As Platform) As BacnetAutomaticTimeSyncResource
            Dim toResource = CType(project.ResourceManager.CreateInactiveResource(GetType(BacnetAutomaticTimeSyncResource), 0), BacnetAutomaticTimeSyncResource)
            ' CreateInactiveResource can yield Nothing. Returning at once keeps SuspendEvents,
            ' Save and ResumeEvents from running on a missing object.
            If (toResource Is Nothing) Then
                Return Nothing
            End If

            '1- Suspend event
            toResource.SuspendEvents()
            '2- Inform the user of which conversion was performed (log info)
            LogManager.GetLogger("PlatformTraceSource").Info("Copying resource '" & "Device" & "' into resource '" & "Automatic Time Sync" & "'.")

            ' Any exception in the copy is logged and swallowed. Save and ResumeEvents below still
            ' run, so the target keeps whatever was copied before the failure.
            Try
                '3- Copy all the little bits and properties.
                toResource.TimeSyncInterval.Value = fromResource.TimeSyncInterval.Value
                ' The property names differ between the two resource types, AlignInterval here and
                ' TimeSyncAlignInterval on the device, so each is mapped by hand.
                toResource.AlignInterval.Value = fromResource.TimeSyncAlignInterval.Value
                ' The offset is a Single on the device and a Double here. CDbl widens without
                ' loss, while the reverse CSng can round.
                toResource.IntervalOffset.Value = CDbl(fromResource.TimeSyncIntervalOffset.Value)

                ' Copy the first 5 recipients from "Device"."Direct time sync" to "Automatic time sync"
                Dim fromRecipients As List(Of BacnetIPRecipient) = fromResource.TimeSyncRecipients.Value.Take(5).ToList()
                ' Copy the first 5 recipients from "Device"."UTC time sync" to "Automatic time sync"
                Dim fromUtcRecipients As List(Of BacnetIPRecipient) = fromResource.UtcTimeSyncRecipients.Value.Take(5).ToList()

                ' Take(5) caps each list: a device with 7 direct recipients yields 5 entries, and
                ' the last 2 are dropped. Each recipient adds one entry to Recipients and one to
                ' RecipientNames at the same index, which the reverse conversion relies on.
                For Each fromRecipient As BacnetIPRecipient In fromRecipients
                    Dim toRecipient = New BacnetRecipientProperty(Nothing, String.Empty)
                    Dim toRecipientName = New StringProperty(Nothing, String.Empty) With {
                        .Value = fromRecipient.Name.Value
                    }
                    ' The helper copies the addressing data into the new BACnet property. The name
                    ' travels separately through the paired StringProperty.
                    BacnetIPRecipientConversionHelper.CopyRecipientPropertiesToBacnet(fromRecipient, toRecipient)
                    toResource.Recipients.Add(toRecipient)
                    toResource.RecipientNames.Add(toRecipientName)
                Next
                ' The UTC list follows the same cap and index pairing, filling UtcRecipients and
                ' UtcRecipientNames.
                For Each fromRecipient As BacnetIPRecipient In fromUtcRecipients
                    Dim toRecipient = New BacnetRecipientProperty(Nothing, String.Empty)
                    Dim toRecipientName = New StringProperty(Nothing, String.Empty) With {
                        .Value = fromRecipient.Name.Value
                    }
                    BacnetIPRecipientConversionHelper.CopyRecipientPropertiesToBacnet(fromRecipient, toRecipient)
                    toResource.UtcRecipients.Add(toRecipient)
                    toResource.UtcRecipientNames.Add(toRecipientName)
                Next

            Catch ex As Exception
                '4- Log warning about any property that could not be copied (use the exception)
                'Log the full-blown exception
                LogManager.GetLogger("PlatformTraceSource").Error(String.Format("Unable to copy resource '" & "Device" & "' into resource '" & "Automatic Time Sync" & "'.", New Object(-1) {}), ex)
            End Try

            '5- Save
            toResource.Save()
            '6- Resume events
            toResource.ResumeEvents()
            '7- Return predetermined resource
            Return toResource
        End Function

        ''' <summary>
        ''' As in ConvertDeviceToBacnet, nothing is copied from the clock resource, so the result
        ''' keeps the values CreateInactiveResource gives it.
        ''' </summary>
        Public Function ConvertDeviceFromBacnet(ByVal fromResource As BacnetRealTimeClockResource, ByVal project As Project, ByVal platform As Platform) As BacnetIPDeviceResource
            Return CType(project.ResourceManager.CreateInactiveResource(GetType(BacnetIPDeviceResource), 0), BacnetIPDeviceResource)
        End Function

        Public Function ConvertDeviceFromBacnetAutomaticTimeSync(ByVal fromResource As BacnetAutomaticTimeSyncResource, ByVal project As Project, ByVal platform As Platform) As BacnetIPDeviceResource
            Dim toResource = CType(project.ResourceManager.CreateInactiveResource(GetType(BacnetIPDeviceResource), 0), BacnetIPDeviceResource)
            ' A missing target ends the conversion before any events are suspended.
            If (toResource Is Nothing) Then
                Return Nothing
            End If

            '1- Suspend event
            toResource.SuspendEvents()
            '2- Inform the user of which conversion was performed (log info)
            LogManager.GetLogger("PlatformTraceSource").Info("Copying resource '" & "Automatic Time Sync" & "' into resource '" & "Device" & "'.")

            ' A failure partway through still leads to Save, so the device keeps every recipient
            ' added before the exception.
            Try
                '3- Copy all the little bits and properties.
                toResource.TimeSyncInterval.Value = fromResource.TimeSyncInterval.Value
                toResource.TimeSyncAlignInterval.Value = fromResource.AlignInterval.Value
                ' The Double to Single narrowing can lose precision on large or finely fractional
                ' offsets.
                toResource.TimeSyncIntervalOffset.Value = CSng(fromResource.IntervalOffset.Value)

                ' Copy the all the "Automatic time sync"."Direct recipients" to "Device"."Direct recipients"
                For i As Integer = 0 To fromResource.Recipients.Elements.Count - 1
                    ' Unlike the forward conversion, this loop has no cap of 5 and copies every
                    ' direct recipient. The loop bound comes from Recipients, and RecipientNames
                    ' is read at the same index, so a names list shorter than the recipients list
                    ' throws. The catch below handles that throw, and the recipients already added
                    ' are kept.
                    Dim toRecipient As BacnetIPRecipient = New BacnetIPRecipient()
                    BacnetIPRecipientConversionHelper.CopyRecipientPropertiesFromBacnet(CType(fromResource.Recipients.Elements(i), BacnetRecipientProperty), toRecipient)
                    ' The name is read through ObjectProperty and converted with CStr, so a
                    ' Nothing value becomes Nothing rather than an empty string.
                    toRecipient.Name.Value = CStr(CType(fromResource.RecipientNames.Elements(i), ObjectProperty).Value)
                    toResource.TimeSyncRecipients.Value.Add(toRecipient)
                Next

                ' Copy the all the "Automatic time sync"."UTC recipients" to "Device"."UTC recipients"
                For i As Integer = 0 To fromResource.UtcRecipients.Elements.Count - 1
                    ' UTC recipients follow the same index pairing with UtcRecipientNames, and
                    ' they are all copied with no cap.
                    Dim toUtcRecipient As BacnetIPRecipient = New BacnetIPRecipient()
                    BacnetIPRecipientConversionHelper.CopyRecipientPropertiesFromBacnet(CType(fromResource.UtcRecipients.Elements(i), BacnetRecipientProperty), toUtcRecipient)
                    toUtcRecipient.Name.Value = CStr(CType(fromResource.UtcRecipientNames.Elements(i), ObjectProperty).Value)
                    ' Recipients are appended to the new device's lists in source order, keeping
                    ' the order they had in the time sync resource.
                    toResource.UtcTimeSyncRecipients.Value.Add(toUtcRecipient)
                Next

            Catch ex As Exception
                '4- Log warning about any property that could not be copied (use the exception)
                'Log the full-blown exception
                LogManager.GetLogger("PlatformTraceSource").Error(String.Format("Unable to copy resource '" & "Automatic Time Sync" & "' into resource '" & "Device" & "'.", New Object(-1) {}), ex)
            End Try

            '5- Save
            toResource.Save()
            '6- Resume events
            toResource.ResumeEvents()
            '7- Return predetermined resource
            Return toResource
        End Function

#End Region

    End Class
End Namespace
