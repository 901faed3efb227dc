' Sentinel codes: zero for invalid, negatives for alarm and fault.
Namespace Configuration.IP.SmartSense
  Public Enum SmartSenseInternalValueFlags
    Invalid = 0
    InAlarm = -1
    Fault = -2

  End Enum
End Namespace
