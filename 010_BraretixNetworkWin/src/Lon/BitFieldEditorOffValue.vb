Namespace Lon

    ''' <summary>
    ''' Describes how bit field editors separate themselves from being switched 'Off' or not.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Public Enum BitFieldEditorOffValue As Integer

        ''' <summary>
        ''' The bit field editor value is switched 'Off' when it is equal to zero.
        ''' </summary>
        Zero = 0

        ''' <summary>
        ''' The bit field editor value is switched 'Off' when it is different from zero.
        ''' </summary>
        NonZero = 1

        ''' <summary>
        ''' The bit field editor value is switched 'Off' when it is equal to its 
        ''' designed custom 'Off' value.
        ''' </summary>
        [Custom] = 2

        ''' <summary>
        ''' The bit field editor value is switched 'Off' when it is different from 
        ''' its designed custom 'Off' value.
        ''' </summary>
        NonCustom = 3

    End Enum

End Namespace
