' Defines the two summary view choices: temperature or CO2.
Namespace Model.Configuration.IP.SmartSense.Default
    
    ''' <summary>
    ''' With no explicit values, Temperature is 0 and CO2 is 1.
    ''' </summary>
    Public Enum SmartSenseSummaryViewMode
        Temperature
        CO2
    End Enum
    
End Namespace
