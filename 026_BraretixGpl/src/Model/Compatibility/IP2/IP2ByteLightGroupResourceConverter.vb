' Converts byte-light group resources between the IP2 model and the IP model, in either direction.
' ConvertResourceTo chooses a direction from the source instance and the requested target type.
' Each direction creates an inactive target resource at an index shifted by 20000. It then copies
' the properties through the rule-based copier, with an "Alarm" handler that puts in a new alarm
' of the target model's type before copying into it. ConvertFromIP subtracts the same offset that
' ConvertToIP adds, so a round trip keeps the index: IP2 index 5 becomes IP index 20005, then 5
' again.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP.ByteLight
Imports Braretix.Gpl.Model.Configuration.IP2.ByteLight
Imports Braretix.Gpl.Model.Platforms

Namespace Model.Compatibility.IP2

    Public Class IP2ByteLightGroupResourceConverter
        Implements IResourceConverter

        Public Function ConvertResourceTo(fromResource As AdvancedConfigurableResource, toRessourceType As Type, project As Project, platform As Platform) As AdvancedConfigurableResource Implements IResourceConverter.ConvertResourceTo
#Disable Warning BC42016 ' Conversion de "Enum" en "Boolean".
            ' Select Case True runs the first Case whose condition is True. Each condition checks
            ' both the source's runtime type and the target type.
            Select Case True
                Case TypeOf fromResource Is IP2ByteLightGroupResource AndAlso GetType(ByteLightGroupResource).IsAssignableFrom(toRessourceType)
                    Return ConvertToIP(CType(fromResource, IP2ByteLightGroupResource), toRessourceType, project, platform)
                Case TypeOf fromResource Is ByteLightGroupResource AndAlso GetType(IP2ByteLightGroupResource).IsAssignableFrom(toRessourceType)
                    Return ConvertFromIP(CType(fromResource, ByteLightGroupResource), toRessourceType, project, platform)

            End Select
#Enable Warning BC42016 ' Conversion de "Enum" en "Boolean".

            ' Reached when neither direction matches, such as an IP2-to-IP2 request or an
            ' unrelated resource type.
            Throw New Exception($"Unsupported conversion from {fromResource.GetType().FullName} to {toRessourceType.FullName}")
        End Function

        Private Function ConvertToIP(fromResource As IP2ByteLightGroupResource, toResourceType As Type, project As Project, platform As Platform) As AdvancedConfigurableResource
            Dim res = CType(project.ResourceManager.CreateInactiveResource(GetType(ByteLightGroupResource), fromResource.Index + 20000), ByteLightGroupResource)
            ' If the resource manager creates no resource, Nothing goes back to the caller instead
            ' of an exception.
            If res Is Nothing Then Return Nothing

            Dim ruleHandlers = New AdvancedResourceCopyRuleHandlerCollection(Of IP2ByteLightGroupResource, ByteLightGroupResource)()
            ruleHandlers.AddHandler("Alarm", Sub(fromRes, toRes)
                                                 ' The handler replaces the target alarm with a new
                                                 ' BacnetIPAlarm, so the source alarm's values are
                                                 ' copied into an instance of the IP model's type.
                                                 res.AlarmProperty.Value = New BacnetIPAlarm()
                                                 fromRes.AlarmProperty.Value.CopyTo(res.AlarmProperty.Value)
                                             End Sub)

            AdvancedResourceCopyRule.CopyResource(fromResource, res, False, ruleHandlers)
            Return res
        End Function

        Private Function ConvertFromIP(fromResource As ByteLightGroupResource, toResourceType As Type, project As Project, platform As Platform) As AdvancedConfigurableResource
            Dim res = CType(project.ResourceManager.CreateInactiveResource(GetType(IP2ByteLightGroupResource), fromResource.Index - 20000), IP2ByteLightGroupResource)
            If res Is Nothing Then Return Nothing

            Dim ruleHandlers = New AdvancedResourceCopyRuleHandlerCollection(Of ByteLightGroupResource, IP2ByteLightGroupResource)()
            ruleHandlers.AddHandler("Alarm", Sub(fromRes, toRes)
                                                 ' The IP2 side gets a BacnetIPAnalogAlarm. This is
                                                 ' the type whose limits and deadband the
                                                 ' change-detection analyzer reads.
                                                 res.AlarmProperty.Value = New BacnetIPAnalogAlarm()
                                                 fromRes.AlarmProperty.Value.CopyTo(res.AlarmProperty.Value)
                                             End Sub)

            AdvancedResourceCopyRule.CopyResource(fromResource, res, False, ruleHandlers)
            Return res
        End Function
    End Class
End Namespace
