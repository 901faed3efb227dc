Namespace Configuration.Common
    ''' <summary>
    ''' Number of selectable icons of the icon groups whose count follows from their enum
    ''' (the shown, non-blinking icons after Hidden/NoUnits).
    ''' </summary>
    Public Enum SmartVueIconCategories
        TemperatureIcons = 6
        UnitIcons = 14
    End Enum
End Namespace
