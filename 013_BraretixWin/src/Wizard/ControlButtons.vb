' Combinable flags for the wizard buttons; All is 1 Or 2 Or 4, that is 7.
Namespace Wizard

    Public Enum ControlButtons
        None = 0
        Cancel = 1
        [Next] = 2
        Previous = CInt(4)
        All = Cancel Or [Next] Or Previous
    End Enum

End Namespace
