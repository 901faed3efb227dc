''' <summary>
''' Two-state present value: Inactive is 0 and Active is 1.
''' </summary>
Public Enum BinaryPV
    Inactive = 0
    Active = 1
End Enum
