Imports Braretix.Network.Data.Bacnet.Services
Imports Braretix.Shared.Collections
Imports Braretix.Shared.ObjectRead
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP2


End Namespace
