''' ============================================================
''' <summary>
''' Page size options
''' </summary>
''' ============================================================
Public Enum PageSizeOptions
   ''' <summary>
   ''' Values are explicit, so reordering members never changes their numbers.
   ''' </summary>
   AsPrinter = 0
   Predefined = 1
   Custom = 2
End Enum
