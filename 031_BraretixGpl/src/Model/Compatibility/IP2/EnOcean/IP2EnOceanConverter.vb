' Converts EnOcean device resources between the IP and IP2 configuration models, and turns a
' BACnet wireless module into an IP2 EnOcean device. ConvertResourceTo picks one of three public
' converters from the source instance type and the requested target type. Each converter first
' checks that the device profile is compatible with the platform and throws if not. It then asks
' the project's resource manager for an inactive resource of the target type at the source's
' index, and returns Nothing when none is created. The two EnOcean-to-EnOcean paths copy through
' AdvancedResourceCopyRule with named handlers that rebuild the point list, while the BACnet path
' sets each field by hand.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP.EnOcean
Imports Braretix.Gpl.Model.Configuration.IP2.EnOcean
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Network.Data
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties
Imports NLog

Namespace Model.Compatibility.IP2.EnOcean
    Public Class IP2EnOceanConverter
        Implements IResourceConverter

        Private Function ConvertResourceTo(fromResource As AdvancedConfigurableResource, toResourceType As Type, project As Project, platform As Platform) As AdvancedConfigurableResource Implements IResourceConverter.ConvertResourceTo
            Dim o As AdvancedConfigurableResource = Nothing

            ' Cases are tried in order and the first true one wins. Target checks use
            ' IsAssignableFrom, so a subclass of the named target type also matches. For example,
            ' an EnOceanDeviceResource source with IP2EnOceanDeviceResource as target takes the
            ' first branch.
            Select Case True
                Case TypeOf (fromResource) Is EnOceanDeviceResource AndAlso GetType(IP2EnOceanDeviceResource).IsAssignableFrom(toResourceType)
                    o = ConvertIPEnOceanDeviceToIP2EnOceanDevice(DirectCast(fromResource, EnOceanDeviceResource), project, platform)

                Case TypeOf (fromResource) Is BacnetWirelessModuleResource AndAlso GetType(IP2EnOceanDeviceResource).IsAssignableFrom(toResourceType)
                    o = ConvertBacnetWirelessModuleToIP2EnOceanDevice(DirectCast(fromResource, BacnetWirelessModuleResource), project, platform)

                Case TypeOf (fromResource) Is IP2EnOceanDeviceResource AndAlso GetType(EnOceanDeviceResource).IsAssignableFrom(toResourceType)
                    o = ConvertIP2EnOceanDeviceToIPEnOceanDevice(DirectCast(fromResource, IP2EnOceanDeviceResource), project, platform)

                ' Any other pairing, including a BACnet module to an IP EnOcean device, throws
                ' with both full type names in the message.
                Case Else
                    Throw New Exception(String.Format("Unsupported conversion from {0} to {1}", fromResource.GetType().FullName, toResourceType.FullName))
            End Select

            ' o can be Nothing here when the chosen converter could not create the inactive
            ' resource.
            Return o
        End Function

        Public Function ConvertIPEnOceanDeviceToIP2EnOceanDevice(fromResource As EnOceanDeviceResource, project As Project, platform As Platform) As EnOceanDeviceResource
            ' The compatibility check runs before anything is created, so an unsupported profile
            ' throws without adding a resource to the project.
            If EnOceanDeviceProfileManager.GetDeviceInfo(fromResource.DeviceType.Value).IsPlatformCompatible(platform) = False Then
                Throw New Exception(String.Format("Not supported by {0}!", platform.Device.Name))
            End If

            Dim convertedResource = DirectCast(project.ResourceManager.CreateInactiveResource(GetType(IP2EnOceanDeviceResource), fromResource.Index), IP2EnOceanDeviceResource)
            If convertedResource Is Nothing Then
                Return Nothing
            End If

            Dim copyRules = New AdvancedResourceCopyRuleHandlerCollection(Of EnOceanDeviceResource, IP2EnOceanDeviceResource)()
            ' Handlers are registered by name and handed to CopyResource below. This one gathers
            ' the resource reference of every point now in the target and passes them to the
            ' helper to clear.
            copyRules.AddHandler("ClearPointsResourceReferences", Sub(fromRes, toRes) IP2ResourceReferenceConverterHelper.ClearResourceReferences(toRes.Points.Value.Select(Function(p) p.ResourceReference.Value).ToArray()))
            copyRules.AddHandler("FixPointsTypeAndValues", Sub(fromRes, toRes)
                                                               ' clear list
                                                               Dim points = toRes.Points.Value.ToList()
                                                               ' ToList takes a snapshot first, so the points
                                                               ' survive the Clear and the loop does not enumerate
                                                               ' the collection it is changing.
                                                               toRes.Points.Value.Clear()

                                                               'copy points using conversion rules
                                                               For Each p In points
                                                                   ' Each point is rebuilt as a fresh IP2EnOceanPoint;
                                                                   ' the old point only serves as the source of units
                                                                   ' and values.
                                                                   Dim newPoint = New Configuration.IP2.EnOcean.IP2EnOceanPoint()
                                                                   For Each [property] In p.Properties
                                                                       Dim propWithUnits = TryCast([property], IPropertyWithUnits)
                                                                       If propWithUnits IsNot Nothing Then
                                                                           ' Matching is by property name, so every
                                                                           ' unit-bearing property of the old point needs a
                                                                           ' same-named property on the new point that also
                                                                           ' implements IPropertyWithUnits; otherwise the cast
                                                                           ' or the SetBaseUnits call throws.
                                                                           Dim newPropWithUnits = DirectCast(newPoint.Properties.FirstOrDefault(Function(x) x.Name = [property].Name), IPropertyWithUnits)
                                                                           newPropWithUnits.SetBaseUnits(propWithUnits.BaseUnits)
                                                                           newPropWithUnits.Units = propWithUnits.Units
                                                                           newPropWithUnits.FreezeUnits = propWithUnits.FreezeUnits
                                                                       End If
                                                                   Next

                                                                   ' Base units, units and the freeze flag are already
                                                                   ' set on the new point before CopyTo copies the
                                                                   ' values across.
                                                                   p.CopyTo(newPoint)
                                                                   toRes.Points.Value.Add(newPoint)
                                                               Next

                                                               ' Save is called once, after all rebuilt points are
                                                               ' added back, not once per point.
                                                               toRes.Points.Value.Save()
                                                           End Sub)

            AdvancedResourceCopyRule.CopyResource(fromResource, convertedResource, False, copyRules)


            Return convertedResource
        End Function

        Public Function ConvertBacnetWirelessModuleToIP2EnOceanDevice(fromResource As BacnetWirelessModuleResource, project As Project, platform As Platform) As IP2EnOceanDeviceResource
            ' The module's numeric ModuleType is turned into a RORG profile identifier, which
            ' serves both for the compatibility check and as the new DeviceType set below.
            Dim deviceProfileId = EnOceanDeviceProfileManager.GetRORGProfileIdentifier(CInt(fromResource.ModuleType.Value))
            If EnOceanDeviceProfileManager.GetDeviceInfo(deviceProfileId).IsPlatformCompatible(platform) = False Then
                Throw New Exception(String.Format("Not supported by {0}!", platform.Device.Name))
            End If

            ' Create an inactive resource with the same index as the original module.
            Dim convertedResource = DirectCast(project.ResourceManager.CreateInactiveResource(GetType(IP2EnOceanDeviceResource), fromResource.Index), IP2EnOceanDeviceResource)
            If convertedResource Is Nothing Then
                Return Nothing
            End If
            ' Events stay suspended while the fields are filled and are resumed only after Save,
            ' whether or not the copy inside the Try succeeded.
            convertedResource.SuspendEvents()

            LogManager.GetLogger("PlatformTraceSource").Info("Copying resource 'Bacnet Wireless Module' into project.")

            Try
                ' Copy the properties from input resource to converted resource.
                convertedResource.Name = fromResource.Name
                convertedResource.Description = fromResource.Description
                convertedResource.DeviceId.Value = fromResource.ModuleId.Value
                convertedResource.DeviceType.Value = deviceProfileId
                ' CInt rounds a fractional value to the nearest integer, with ties going to the
                ' even value, so 2.5 becomes 2 and 3.5 becomes 4. A value outside the Integer
                ' range throws OverflowException, which the Catch below logs.
                convertedResource.MaxReceiveTime.Value = CInt(fromResource.MaxReceiveTime.Value)
                ' RepeatTime is copied only when the target reports it as displayable for
                ' operation; otherwise it keeps the value the new resource was created with.
                If convertedResource.RepeatTime.IsOperationDisplayable Then
                    convertedResource.RepeatTime.Value = CInt(fromResource.RepeatTime.Value)
                End If
            Catch ex As Exception
                LogManager.GetLogger("PlatformTraceSource").Error(String.Format("Unable to copy resource 'Bacnet Wireless Module' into project."), ex)
            End Try

            convertedResource.Save()
            convertedResource.ResumeEvents()

            Return convertedResource
        End Function

        Public Function ConvertIP2EnOceanDeviceToIPEnOceanDevice(fromResource As Configuration.IP2.EnOcean.IP2EnOceanDeviceResource, project As Project, platform As Platform) As EnOceanDeviceResource
            If EnOceanDeviceProfileManager.GetDeviceInfo(fromResource.DeviceType.Value).IsPlatformCompatible(platform) = False Then
                Throw New Exception(String.Format("Not supported by {0}!", platform.Device.Name))
            End If

            Dim convertedResource = DirectCast(project.ResourceManager.CreateInactiveResource(GetType(EnOceanDeviceResource), fromResource.Index), EnOceanDeviceResource)
            If convertedResource Is Nothing Then
                Return Nothing
            End If

            ' Unlike the IP-to-IP2 path, only the point rebuild handler is registered here; no
            ' resource references are cleared.
            Dim copyRules = New AdvancedResourceCopyRuleHandlerCollection(Of IP2EnOceanDeviceResource, EnOceanDeviceResource)()
            copyRules.AddHandler("FixPointsTypeAndValues", Sub(fromRes, toRes)
                                                               ' clear list
                                                               Dim points = toRes.Points.Value.ToList()
                                                               ' As in the other direction, the snapshot keeps the
                                                               ' old points across Clear, and each one is replaced
                                                               ' by a new EnOceanPoint carrying the same unit
                                                               ' settings and values.
                                                               toRes.Points.Value.Clear()

                                                               'copy points using conversion rules
                                                               For Each p In points
                                                                   Dim newPoint = New EnOceanPoint()
                                                                   For Each [property] In p.Properties
                                                                       Dim propWithUnits = TryCast([property], IPropertyWithUnits)
                                                                       If propWithUnits IsNot Nothing Then
                                                                           ' The same name-matching rule applies: a
                                                                           ' unit-bearing property missing on EnOceanPoint, or
                                                                           ' one there without IPropertyWithUnits, makes this
                                                                           ' line or the next throw.
                                                                           Dim newPropWithUnits = DirectCast(newPoint.Properties.FirstOrDefault(Function(x) x.Name = [property].Name), IPropertyWithUnits)
                                                                           newPropWithUnits.SetBaseUnits(propWithUnits.BaseUnits)
                                                                           newPropWithUnits.Units = propWithUnits.Units
                                                                           newPropWithUnits.FreezeUnits = propWithUnits.FreezeUnits
                                                                       End If
                                                                   Next

                                                                   p.CopyTo(newPoint)
                                                                   toRes.Points.Value.Add(newPoint)
                                                               Next

                                                               toRes.Points.Value.Save()
                                                           End Sub)

            AdvancedResourceCopyRule.CopyResource(fromResource, convertedResource, False, copyRules)

            Return convertedResource
        End Function
    End Class
End Namespace
