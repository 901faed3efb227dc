Namespace UI
    ''' <summary>
    ''' Name is 0, so a mode left unset formats values with ToString rather than DisplayName.
    ''' </summary>
    Public Enum EnumDisplayMode
        ''' <summary>
        ''' EnumValue ToString() -> ie: Null, RangeWithSetpoint. And the TrackingModeOutput.ToString returns the value.ToString().
        ''' </summary>
        Name = 0

        ''' <summary>
        ''' DisplayName Attribute value, if not specified then returns the EnumValue ToString().
        ''' </summary>
        DisplayName = 1

        ''' <summary>
        ''' Index.Enumerated -> ie: 1,2,5,9,10. And the TrackingModeOutput.ToString returns the value.value.ToString().
        ''' </summary>
        Index = 2
    End Enum

End Namespace
