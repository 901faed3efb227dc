' Declares a check of a 32-bit CRC value against a given platform.
Namespace Platforms.IP

    Public Interface IDeviceDataCrcProtection

        Sub CrcTest(ByVal crc As UInt32, ByVal platform As Platform)

    End Interface


End Namespace
