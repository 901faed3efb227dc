''' ============================================================
''' <summary>
''' Print zoom options
''' </summary>
''' ============================================================
Public Enum PrintZoomOptions
   ''' <summary>
   ''' AdjustToValue is zero, so an unset field defaults to it.
   ''' </summary>
   AdjustToValue = 0
   FitToOnePage = 1
End Enum
