' Declares conversion of an AdvancedConfigurableResource to a target Type, given a Project and
' Platform, returning an AdvancedConfigurableResource.
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Configuration

Namespace Compatibility
   Public Interface IResourceConverter
      Function ConvertResourceTo( _
          ByVal fromResource As AdvancedConfigurableResource, _
          ByVal toRessourceType As Type, _
          ByVal project As Project, _
          ByVal platform As Platform) As AdvancedConfigurableResource
   End Interface
End Namespace
