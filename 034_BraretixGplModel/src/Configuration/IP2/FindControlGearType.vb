' Enumeration with two values, NotConfiguredGears and AllGears, which choose whether a control
' gear search covers only gears not yet configured or all gears.
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.IP2.Ali.Common
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Rest.Requests
Imports Braretix.Network.Data.Rest.Services
Imports Braretix.Shared.Collections
Imports Braretix.Shared.ObjectRead
Imports NLog
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP2
#Region "Constants"

    Public Enum FindControlGearType
        NotConfiguredGears
        AllGears
    End Enum

#End Region
End Namespace
