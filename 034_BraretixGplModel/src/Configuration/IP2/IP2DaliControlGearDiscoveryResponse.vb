' Reply to a discovery start request, read from JSON by the reader named in its attribute.
Imports Braretix.Gpl.Model.Configuration.IP2
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Shared.ObjectRead.Json

Namespace Configuration.IP2

  <ObjectJsonReader(GetType(IP2DaliControlGearDiscoveryResponseJsonReader))>
  Public Class IP2DaliControlGearDiscoveryResponse
    Inherits BacnetIPJobStartResponse

  End Class

End Namespace
