' Declares an empty writable configuration section, registered under the
' "DeviceConfiguration/Bacnet" name, that inherits all behavior from WritableSection.
Imports Braretix.Shared.Configuration

Namespace Configuration.Bacnet
    <Braretix.Shared.Configuration.ConfigurationSectionNameAttribute("DeviceConfiguration/Bacnet")> _
    Public Class BacnetConfigurationSection
        Inherits WritableSection


    End Class
End Namespace
