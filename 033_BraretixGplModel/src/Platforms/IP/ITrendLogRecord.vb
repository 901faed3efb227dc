' Defines a trend log sample as a timestamp paired with a single-precision value.
Namespace Platforms.IP

    Public Interface ITrendLogRecord

        Property TimeStamp As DateTime
        Property Value As Single

    End Interface

End Namespace
