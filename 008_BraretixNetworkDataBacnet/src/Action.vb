''' <summary>
''' Two-way direction setting: Direct is 0 and Reverse is 1.
''' </summary>
Public Enum Action
    Direct = 0
    Reverse = 1
End Enum
