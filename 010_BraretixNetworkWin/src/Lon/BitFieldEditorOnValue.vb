Namespace Lon

    ''' <summary>
    ''' Specifies if a bit field editor is automatically switched to the 'On' state or not.
    ''' </summary>
    ''' <remarks>
    ''' <para>
    ''' When switched automatically, whatever the movie-edit method is (with a mouse for example), 
    ''' the value editor participates to modify it's value just like what's happens to any 
    ''' bit field editor switched manually to 'On'.
    ''' </para>
    ''' <para>
    ''' When switched automatically, the 'On' state of a bit field editor is designed by 
    ''' a bit mask value. See <see cref="NetworkVariablePropertyEditor.BitFieldMaskValue"/> for futher 
    ''' information about this value.
    ''' </para>
    ''' </remarks>
    Public Enum BitFieldEditorOnValue

        ''' <summary>
        ''' The bit field editor is switched 'On' when its value is different from its 
        ''' designed 'Off' value.
        ''' </summary>
        Auto = 0

        ''' <summary>
        ''' The bit field editor must always be switched 'On' manually. 
        ''' </summary>
        [Custom] = 1

    End Enum

End Namespace
