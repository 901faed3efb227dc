Namespace Wizard
''' <summary>
''' Enumeration of buttons used to control the wizard
''' </summary>
<Flags()>
Public Enum ControlButtons
    ''' <summary>
    ''' No button
    ''' </summary>
    None = 0
    ''' <summary>
    ''' Previous button
    ''' </summary>
    Previous = 1
    ''' <summary>
    ''' Next button
    ''' </summary>
    [Next] = 2
    ''' <summary>
    ''' Cancel button
    ''' </summary>
    Cancel = 4
    ''' <summary>
    ''' All buttons : <see cref="Previous"/>,<see cref="[Next]"/>,<see cref="Cancel"/>
    ''' </summary>
    All = 7
End Enum
End Namespace
