' Holds one trend-log sample, a timestamp and a single-precision value, for ITrendLogRecord
' consumers.
Imports Braretix.Gpl.Model.Platforms.IP

Namespace Platforms.IP2
  Public Class IP2TrendLogRecord
    Implements ITrendLogRecord

    Public Property TimeStamp As Date Implements ITrendLogRecord.TimeStamp
    Public Property Value As Single Implements ITrendLogRecord.Value
  End Class
End Namespace
