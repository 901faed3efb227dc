' Variable bit flags; Acknowledged is &H0, so it sets no bit.
Namespace Lon.Xif
    <Flags()>
    Public Enum VariableFlags
        Acknowledged = &H0
        Authenticate = &H8
        Repeated = &H10
        Unacknowledged = &H20
        Output = &H40
        Priority = &H80
    End Enum
End Namespace
