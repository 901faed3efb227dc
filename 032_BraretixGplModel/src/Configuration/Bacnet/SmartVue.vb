' Declares an empty SmartVue class in the Configuration.Bacnet namespace, with no members.
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Compilation
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties


Namespace Configuration.Bacnet


    Public Class SmartVue


    End Class
End Namespace
