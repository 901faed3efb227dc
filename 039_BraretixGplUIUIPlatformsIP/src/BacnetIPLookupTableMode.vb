''' <summary>
''' Enumerates two lookup table modes, numeric values or state text.
''' </summary>
Public Enum BacnetIPLookupTableMode
    NumericMode
    StateTextMode
End Enum
