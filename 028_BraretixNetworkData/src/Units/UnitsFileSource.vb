' Sources for the units file, numbered 0 to 3 in declaration order.
Namespace Units
    Public Enum UnitsFileSource
        EmbeddedResource
        ApplicationDirectory
        UnitsSubDirectory
        CustomPath

    End Enum

End Namespace
