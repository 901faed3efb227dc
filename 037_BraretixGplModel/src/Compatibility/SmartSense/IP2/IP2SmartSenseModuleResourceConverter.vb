' Converts a SmartSense module resource between its IP and IP2 forms within a project.
' ConvertResourceTo picks the direction from the source's runtime type and the requested target
' type. It sends IP2-to-IP to ConvertToIP and IP-to-IP2 to ConvertFromIP. ConvertFromIP creates an
' inactive IP2 resource at the source's index and fills it through the generic copy rule, with an
' extra handler for the MAC address.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Gpl.Model.Configuration.IP2.SmartSense
Imports Braretix.Gpl.Model.Platforms

Namespace Compatibility.SmartSense.IP2
  Partial Public Class IP2SmartSenseModuleResourceConverter
    Implements IResourceConverter

#Region "IResourceConverter implementation"
    Public Function ConvertResourceTo(fromResource As AdvancedConfigurableResource, toResourceType As System.Type, project As Project, platform As Platform) As AdvancedConfigurableResource Implements IResourceConverter.ConvertResourceTo
      Dim result As AdvancedConfigurableResource = Nothing
      ' Select Case True runs the first case whose condition holds; IsAssignableFrom lets the
      ' requested type be the named resource class or any of its base types.
      Select Case True
        Case (TypeOf fromResource Is IP2SmartSenseModuleResource) AndAlso _
             (GetType(SmartSenseModuleResource).IsAssignableFrom(toResourceType)) ' Convert from IP2 to IP ?
          result = ConvertToIP(
            fromResource,
            project,
            platform
          )

        Case (TypeOf fromResource Is SmartSenseModuleResource) AndAlso _
             (GetType(IP2SmartSenseModuleResource).IsAssignableFrom(toResourceType)) ' Convert from IP to IP2 ?
          result = ConvertFromIP(
            fromResource,
            project,
            platform
          )

        ' Any other pairing of source and target type throws here instead of returning Nothing.
        Case Else
          Throw New Exception(String.Format(
            "Unsupported conversion from {0} to {1}",
            fromResource.GetType().FullName,
            toResourceType.FullName
          ))

      End Select

      Return result
    End Function

#End Region

#Region "From IP to IP2"
    Private Function ConvertFromIP(
        fromResource As AdvancedConfigurableResource,
        project As Project,
        platform As Platform
    ) As AdvancedConfigurableResource

      ' The new resource takes the source's Index; if the resource manager returns Nothing, that
      ' is passed back and no copy is attempted.
      Dim newIP2Resource = DirectCast(project.ResourceManager.CreateInactiveResource(
        GetType(IP2SmartSenseModuleResource),
        fromResource.Index
      ), IP2SmartSenseModuleResource)

      If newIP2Resource Is Nothing Then
        Return Nothing
      End If

      Dim copyHandlerCollection = New AdvancedResourceCopyRuleHandlerCollection(Of SmartSenseModuleResource, IP2SmartSenseModuleResource)

      ' Set MAC Address
      copyHandlerCollection.AddHandler("SetMacAddressFromSource", Sub(fromRes As SmartSenseModuleResource, toRes As IP2SmartSenseModuleResource)
                                                                      ' The named handler writes the raw MAC value with
                                                                      ' FastSetValue and then saves it explicitly.
                                                                      toRes.MacAddress.FastSetValue(fromRes.MacAddress.Value)
                                                                      toRes.MacAddress.Save()
                                                                    End Sub)

      ' Disable the validation
      newIP2Resource.PropertyValidatorsEnabled = False
      ' The Finally block turns validators back on even if CopyResource throws, so the returned
      ' resource always has validation enabled.
      Try
        ' Do the copy
        AdvancedResourceCopyRule.CopyResource(
          fromResource,
          newIP2Resource,
          False,
          copyHandlerCollection
        )
      Finally
        ' Enable the validation disabled
        newIP2Resource.PropertyValidatorsEnabled = True
      End Try

      Return newIP2Resource
    End Function
#End Region

  End Class
End Namespace
