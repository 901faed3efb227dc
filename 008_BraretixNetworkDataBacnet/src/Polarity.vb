''' <summary>
''' This property establishes the relationship between the <see cref="BinaryInput.PresentValue"/> and the physical state of the
''' input.
''' </summary>
Public Enum Polarity

    ''' <summary>
    ''' Normal.
    ''' </summary>
    ''' <remarks>This means that the physical state of the input is the same as the <see cref="BinaryInput.PresentValue"/>.
    ''' An active physical state will result in an active <see cref="BinaryInput.PresentValue"/>. </remarks>
    Normal
    
    ''' <summary>
    ''' Reverse.
    ''' </summary>
    ''' <remarks>This means that the physical state of the input is reversed relative to the <see cref="BinaryInput.PresentValue"/>. An 
    ''' inactive physical state will result in an active <see cref="BinaryInput.PresentValue"/>.</remarks>
    Reverse
End Enum
