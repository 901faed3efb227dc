''' <summary>
''' Defines color mode used for DIP Terminals, Displuays, etc...
''' </summary>
Public Enum ColorMode
   ''' <summary>
   ''' Red, green, blue + white
   ''' </summary>
   RGBW = &H0

   ''' <summary>
   ''' Red, green, blue 
   ''' </summary>
   RGB
End Enum
