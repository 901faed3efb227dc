' Builds an IP SmartSense module resource from an IP2 one. It creates an inactive resource at the
' same index, copies the properties with validators switched off, and adds a named handler that
' carries the MAC address across. It returns Nothing when the resource manager yields no resource.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Gpl.Model.Configuration.IP2.SmartSense
Imports Braretix.Gpl.Model.Platforms

Namespace Compatibility.SmartSense.IP2
  Partial Public Class IP2SmartSenseModuleResourceConverter

#Region "From IP2 to IP"
    ''' <summary>
    ''' The reverse of ConvertFromIP: a new inactive IP module resource at the source's index, the
    ''' properties copied over, the MAC address set from the source.
    ''' </summary>
    Private Function ConvertToIP(
        fromResource As AdvancedConfigurableResource,
        project As Project,
        platform As Platform
    ) As AdvancedConfigurableResource

      ' DirectCast throws if the manager returns some other resource type; a Nothing result passes
      ' through to the check below.
      Dim newIPResource = DirectCast(project.ResourceManager.CreateInactiveResource(
        GetType(SmartSenseModuleResource),
        fromResource.Index
      ), SmartSenseModuleResource)

      ' When creation yields Nothing, the caller gets Nothing and no copy is attempted.
      If newIPResource Is Nothing Then
        Return Nothing
      End If

      Dim copyHandlerCollection = New AdvancedResourceCopyRuleHandlerCollection(Of IP2SmartSenseModuleResource, SmartSenseModuleResource)

      ' The handler is typed to the two concrete resource classes, so it reads the IP2 MAC address
      ' and writes and saves it on the new IP resource.
      copyHandlerCollection.AddHandler("SetMacAddressFromSource", Sub(fromRes As IP2SmartSenseModuleResource, toRes As SmartSenseModuleResource)
                                                                      toRes.MacAddress.FastSetValue(fromRes.MacAddress.Value)
                                                                      toRes.MacAddress.Save()
                                                                    End Sub)

      ' Validation stays off while the properties arrive one by one, so a value that depends on
      ' one not yet copied is not rejected. Finally turns it back on even if the copy throws.
      newIPResource.PropertyValidatorsEnabled = False
      Try
        AdvancedResourceCopyRule.CopyResource(
          fromResource,
          newIPResource,
          False,
          copyHandlerCollection
        )
      Finally
        newIPResource.PropertyValidatorsEnabled = True
      End Try

      Return newIPResource
    End Function
#End Region

  End Class
End Namespace
