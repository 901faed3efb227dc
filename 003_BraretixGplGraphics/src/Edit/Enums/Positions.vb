Namespace Edit.Enums
''' <summary>Defines position of the window</summary>
Public Enum Positions
    ''' <summary>Minimum values of X or Y window point</summary>
    Minimum = 0
    ''' <summary>Middle values of X and Y window point</summary>
    Middle = 1
    ''' <summary>Maximum values of X or Y window point</summary>
    Maximum = 2
End Enum
End Namespace
