''' <summary>
''' Direction of a network variable, seen from its device.
''' </summary>
Public Enum NetworkVariableDirection
    Input
    Output
End Enum
