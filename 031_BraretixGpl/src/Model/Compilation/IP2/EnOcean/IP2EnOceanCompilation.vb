Namespace Model.Compilation.IP2.EnOcean
''' <summary>
''' IP2 EnOcean device code comes entirely from the base EnOcean compilation.
''' </summary>
Public Class IP2EnOceanCompilation
    Inherits IP.EnOcean.EnOceanCompilation

End Class
End Namespace
