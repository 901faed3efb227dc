' Gives each bar count from one to five an integer level, plus Undefined.
Namespace Configuration.Bacnet
Public Enum BacnetWirelessRSSIBarRange
    [Undefined] = -255
    [OneBar] = -98
    [TwoBars] = -85
    [TreeBars] = -73
    [FourBars] = -62
    [FiveBars] = -50
End Enum
End Namespace
