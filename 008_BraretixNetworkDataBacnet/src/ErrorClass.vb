''' <summary>
''' Error classes 0 to 6. Keep the numbering, because these values are exchanged as codes.
''' </summary>
Public Enum ErrorClass
    Device = 0
    [Object] = 1
    [Property] = 2
    Resources = 3
    Security = 4
    Services = 5
    Vt = 6
    ''' <summary>The first proprietary error class (BACnet leaves 64 and above to vendors).</summary>
    CustomError = 64
End Enum
