' Names the numeric codes of EnOcean point and device memory elements; values are fixed, not
' sequential.
Imports Braretix.Gpl.Model.Compilation


Namespace Model.Compilation.IP.EnOcean
    Public Enum EnOceanMemoryElement
        EnOceanPointValue = 21
        EnOceanPointFlag = 22
        EnOceanPointReliability = 24
        EnOceanDeviceValueUpdate = 128
        EnOceanDeviceRSSI = 456

    End Enum

End Namespace
