Namespace Lon

    ''' <summary>
    ''' Defines the different styles of boolean editors
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Public Enum BitFieldEditorStyle As Integer

        ''' <summary>
        ''' Boolean data will be edited using check boxes.
        ''' </summary>
        CheckBox = 0

        ''' <summary>
        ''' Boolean data will be edited using a pair of horizontally aligned radio buttons.
        ''' </summary>
        RadioButtonHorizontal = 1

        ''' <summary>
        ''' Boolean data will be edited using a vertical group of vertically aligned radio buttons.
        ''' </summary>
        RadioButtonVertical = 2
    End Enum
End Namespace
