' Names the two possible owners of an imported remote object configuration.
Namespace Configuration.Import.IP2
    Public Enum IP2RemoteObjectImportConfigurationOwnership

        Device

        NetworkValue

    End Enum
End Namespace
