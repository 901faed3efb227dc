' Converts VAV actuator configuration between the IP form and the BACnet and ShortStack forms. In
' the IP form, the setpoint command and the position feedback are two separate resources; in the
' BACnet and ShortStack forms, both live in one resource. ConvertResourceTo first requires the
' platform to support the VAV requirement, then picks a converter from the source's runtime type
' together with the requested target type. Every target is created inactive at index 0 and filled
' field by field with CopyTo. A Command resource maps to the setpoint half of the combined
' resource and a Position resource to its position half. Only the command side carries
' DefaultValue, and ShortStack mappings carry COV settings but no object name or unit.
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.Model.Configuration.ShortStack

Namespace Compatibility.IP

    Public Class BacnetIPVavActuatorResourceConverter
        Implements IResourceConverter

        Public Function ConvertResourceTo(fromResource As Configuration.AdvancedConfigurableResource, toRessourceType As Type, project As Project, platform As Platform) As Configuration.AdvancedConfigurableResource Implements IResourceConverter.ConvertResourceTo
            ' A platform without the VAV requirement gets Nothing for every pair, including pairs
            ' that would otherwise throw as unsupported.
            If Not platform.SupportsRequirement("VAV") Then
                Return Nothing
            End If

            Dim toResource As Configuration.AdvancedConfigurableResource = Nothing

            ' Each case needs both a matching source type and a target type accepted by
            ' IsAssignableFrom, meaning the named type or a subclass of it. The first true case
            ' runs, so an IP source asking for a BACnet target never reaches the ShortStack case.
            Select Case True
                Case (TypeOf fromResource Is BacnetIPVavActuatorCommandResource OrElse TypeOf fromResource Is BacnetIPVavActuatorPositionResource) AndAlso GetType(BacnetVavActuatorResource).IsAssignableFrom(toRessourceType)
                    toResource = ConvertIPToBacnet(CType(fromResource, IPResource), toRessourceType, project, platform)
                Case (TypeOf fromResource Is BacnetIPVavActuatorCommandResource OrElse TypeOf fromResource Is BacnetIPVavActuatorPositionResource) AndAlso GetType(ShortStackVavActuatorResource).IsAssignableFrom(toRessourceType)
                    toResource = ConvertIPToShortStack(CType(fromResource, IPResource), toRessourceType, project, platform)
                Case TypeOf fromResource Is BacnetVavActuatorResource AndAlso (GetType(BacnetIPVavActuatorCommandResource).IsAssignableFrom(toRessourceType) OrElse GetType(BacnetIPVavActuatorPositionResource).IsAssignableFrom(toRessourceType))
                    toResource = ConvertBacnetToIP(CType(fromResource, BacnetVavActuatorResource), toRessourceType, project, platform)
                Case TypeOf fromResource Is ShortStackVavActuatorResource AndAlso (GetType(BacnetIPVavActuatorCommandResource).IsAssignableFrom(toRessourceType) OrElse GetType(BacnetIPVavActuatorPositionResource).IsAssignableFrom(toRessourceType))
                    toResource = ConvertShortStackToIP(CType(fromResource, ShortStackVavActuatorResource), toRessourceType, project, platform)
                ' Any other combination throws, for example an IP Command source asking for the IP
                ' Position type.
                Case Else
                    Throw New Exception(String.Format("Unsupported conversion from {0} to {1}", fromResource.GetType().FullName, toRessourceType.FullName))
            End Select

            Return toResource
        End Function

        ''' <summary>
        ''' The source type decides which half of the BACnet resource is filled. Any source that is
        ''' not a Command resource is cast as a Position resource, which the dispatch above
        ''' guarantees.
        ''' </summary>
        Private Function ConvertIPToBacnet(fromResource As IPResource, toResourceType As Type, project As Project, platform As Platform) As Configuration.AdvancedConfigurableResource
            If TypeOf fromResource Is BacnetIPVavActuatorCommandResource Then
                Dim fromResourceCommand = DirectCast(fromResource, BacnetIPVavActuatorCommandResource)
                ' Index 0 is passed instead of the source's index, so each converted actuator is
                ' created at index 0 of its new type.
                Dim toResource = DirectCast(project.ResourceManager.CreateInactiveResource(GetType(BacnetVavActuatorResource), 0), BacnetVavActuatorResource)

                ' **********************************************************************
                ' Hardware configuration
                ' **********************************************************************

                fromResourceCommand.DefaultValue.CopyTo(toResource.DefaultValue)

                ' **********************************************************************
                ' Binding configuration
                ' **********************************************************************

                fromResourceCommand.ObjectName.CopyTo(toResource.ActuatorSetpoint.ObjectName)
                ' The unit is copied in both directions.
                fromResourceCommand.ObjectUnit.CopyTo(toResource.ActuatorSetpoint.ObjectUnit)
                fromResourceCommand.CovPeriod.CopyTo(toResource.ActuatorSetpoint.CovPeriod)
                fromResourceCommand.CovMinSendTime.CopyTo(toResource.ActuatorSetpoint.CovMinSendTime)
                fromResourceCommand.CovIncrement.CopyTo(toResource.ActuatorSetpoint.CovIncrement)

                Return toResource
            Else
                ' A Position source copies no DefaultValue. Only the ActuatorPosition binding
                ' fields are filled, and the rest of the new resource keeps what
                ' CreateInactiveResource gave it.
                Dim fromResourcePosition = DirectCast(fromResource, BacnetIPVavActuatorPositionResource)
                Dim toResource = DirectCast(project.ResourceManager.CreateInactiveResource(GetType(BacnetVavActuatorResource), 0), BacnetVavActuatorResource)

                ' **********************************************************************
                ' Binding configuration
                ' **********************************************************************

                fromResourcePosition.ObjectName.CopyTo(toResource.ActuatorPosition.ObjectName)
                fromResourcePosition.ObjectUnit.CopyTo(toResource.ActuatorPosition.ObjectUnit)
                fromResourcePosition.CovPeriod.CopyTo(toResource.ActuatorPosition.CovPeriod)
                fromResourcePosition.CovMinSendTime.CopyTo(toResource.ActuatorPosition.CovMinSendTime)
                fromResourcePosition.CovIncrement.CopyTo(toResource.ActuatorPosition.CovIncrement)

                Return toResource
            End If
        End Function

        ''' <summary>
        ''' The ShortStack target is created once, before the branch, and the source type decides
        ''' which suffixed fields it fills: Command fields for a command source, Position fields for
        ''' a position source. Object name and unit are not carried over.
        ''' </summary>
        Private Function ConvertIPToShortStack(fromResource As IPResource, toResourceType As Type, project As Project, platform As Platform) As Configuration.AdvancedConfigurableResource
            Dim toResource = DirectCast(project.ResourceManager.CreateInactiveResource(GetType(ShortStackVavActuatorResource), 0), ShortStackVavActuatorResource)

            If TypeOf fromResource Is BacnetIPVavActuatorCommandResource Then
                Dim fromResourceCommand = DirectCast(fromResource, BacnetIPVavActuatorCommandResource)

                ' **********************************************************************
                ' Hardware configuration
                ' **********************************************************************

                fromResourceCommand.DefaultValue.CopyTo(toResource.DefaultValue)

                ' **********************************************************************
                ' Binding configuration
                ' **********************************************************************

                fromResourceCommand.CovMinSendTime.CopyTo(toResource.CovMinSendTimeCommand)
                fromResourceCommand.CovPeriod.CopyTo(toResource.CovPeriodCommand)
                fromResourceCommand.CovIncrement.CopyTo(toResource.CovIncrementCommand)
            Else
                ' The position branch fills only the three Position-suffixed COV fields and leaves
                ' the command fields and DefaultValue as created.
                Dim fromResourcePosition = DirectCast(fromResource, BacnetIPVavActuatorPositionResource)

                fromResourcePosition.CovMinSendTime.CopyTo(toResource.CovMinSendTimePosition)
                fromResourcePosition.CovPeriod.CopyTo(toResource.CovPeriodPosition)
                fromResourcePosition.CovIncrement.CopyTo(toResource.CovIncrementPosition)
            End If

            Return toResource
        End Function

        ''' <summary>
        ''' Here the requested target type, not the source, picks the half. The setpoint half is
        ''' read when the target is the Command type or derives from it, and the position half
        ''' otherwise, so turning one BACnet resource into both IP resources takes two calls.
        ''' </summary>
        Private Function ConvertBacnetToIP(fromResource As BacnetVavActuatorResource, toResourceType As Type, project As Project, platform As Platform) As Configuration.AdvancedConfigurableResource
            If GetType(BacnetIPVavActuatorCommandResource).IsAssignableFrom(toResourceType) Then
                Dim toResource = DirectCast(project.ResourceManager.CreateInactiveResource(GetType(BacnetIPVavActuatorCommandResource), 0), BacnetIPVavActuatorCommandResource)

                ' **********************************************************************
                ' Hardware configuration
                ' **********************************************************************

                fromResource.DefaultValue.CopyTo(toResource.DefaultValue)

                ' **********************************************************************
                ' Binding configuration
                ' **********************************************************************

                fromResource.ActuatorSetpoint.ObjectName.CopyTo(toResource.ObjectName)
                fromResource.ActuatorSetpoint.ObjectUnit.CopyTo(toResource.ObjectUnit)
                fromResource.ActuatorSetpoint.CovPeriod.CopyTo(toResource.CovPeriod)
                fromResource.ActuatorSetpoint.CovMinSendTime.CopyTo(toResource.CovMinSendTime)
                fromResource.ActuatorSetpoint.CovIncrement.CopyTo(toResource.CovIncrement)

                Return toResource
            Else
                ' The Position target gets no DefaultValue, because the source's DefaultValue is
                ' only carried into a Command resource.
                Dim toResource = DirectCast(project.ResourceManager.CreateInactiveResource(GetType(BacnetIPVavActuatorPositionResource), 0), BacnetIPVavActuatorPositionResource)

                ' **********************************************************************
                ' Binding configuration
                ' **********************************************************************

                fromResource.ActuatorPosition.ObjectName.CopyTo(toResource.ObjectName)
                fromResource.ActuatorPosition.ObjectUnit.CopyTo(toResource.ObjectUnit)
                fromResource.ActuatorPosition.CovPeriod.CopyTo(toResource.CovPeriod)
                fromResource.ActuatorPosition.CovMinSendTime.CopyTo(toResource.CovMinSendTime)
                fromResource.ActuatorPosition.CovIncrement.CopyTo(toResource.CovIncrement)

                Return toResource
            End If
        End Function

        ''' <summary>
        ''' Reverses the IP-to-ShortStack mapping and, like the BACnet path, chooses the half from
        ''' the requested target type.
        ''' </summary>
        Private Function ConvertShortStackToIP(fromResource As ShortStackVavActuatorResource, toResourceType As Type, project As Project, platform As Platform) As Configuration.AdvancedConfigurableResource

            If GetType(BacnetIPVavActuatorCommandResource).IsAssignableFrom(toResourceType) Then
                Dim toResource = DirectCast(project.ResourceManager.CreateInactiveResource(GetType(BacnetIPVavActuatorCommandResource), 0), BacnetIPVavActuatorCommandResource)

                ' SetupResource runs on the source after the target is created and before any
                ' source value is read; the position branch repeats the same order.
                fromResource.SetupResource()

                ' **********************************************************************
                ' Hardware configuration
                ' **********************************************************************

                fromResource.DefaultValue.CopyTo(toResource.DefaultValue)

                ' **********************************************************************
                ' Binding configuration
                ' **********************************************************************

                fromResource.CovPeriodCommand.CopyTo(toResource.CovPeriod)
                fromResource.CovMinSendTimeCommand.CopyTo(toResource.CovMinSendTime)
                fromResource.CovIncrementCommand.CopyTo(toResource.CovIncrement)

                Return toResource
            Else
                Dim toResource = DirectCast(project.ResourceManager.CreateInactiveResource(GetType(BacnetIPVavActuatorPositionResource), 0), BacnetIPVavActuatorPositionResource)

                fromResource.SetupResource()

                ' **********************************************************************
                ' Binding configuration
                ' **********************************************************************

                fromResource.CovPeriodPosition.CopyTo(toResource.CovPeriod)
                fromResource.CovMinSendTimePosition.CopyTo(toResource.CovMinSendTime)
                fromResource.CovIncrementPosition.CopyTo(toResource.CovIncrement)

                Return toResource
            End If
        End Function
    End Class
End Namespace
