''' <summary>
''' Defines the different styles of boolean editors
''' </summary>
''' <remarks>
''' </remarks>
Public Enum BooleanEditingStyle As Integer

    ''' <summary>
    ''' Boolean data will be edited using a check box.
    ''' </summary>
    CheckBox = 0

    ''' <summary>
    ''' Boolean data will be edited using a pair of horizontally aligned radio buttons.
    ''' </summary>
    HorizontalRadioButtons = 1

    ''' <summary>
    ''' Boolean data will be edited using a vertical group of vertically aligned radio buttons.
    ''' </summary>
    VerticalRadioButtons = 2

    ''' <summary>
    ''' Boolean data will be edited using a combo box.
    ''' </summary>
    ComboBox = 3

    ''' <summary>
    ''' Boolean data will be edited as a single uncheck choice (value guessed: no file settles it).
    ''' </summary>
    Uncheck = 4

End Enum
