' Codes 0 to 2 for a variable's service type; these differ from the bit values that VariableFlags
' uses for the same names.
Imports Braretix.Common

Namespace Lon.Xif
    ''' <summary>
    ''' Enumeration of service type 
    ''' </summary>
    Public Enum VariableServiceType
        <DisplayName(VariableServiceType.Acknowledged)> Acknowledged = 0
        <DisplayName(VariableServiceType.Repeated)> Repeated = 1
        <DisplayName(VariableServiceType.Unacknowledged)> Unacknowledged = 2
    End Enum
End Namespace
