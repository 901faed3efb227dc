''' <summary>
''' Lists the two ways grid columns are created: automatically from reportable properties, or
''' custom.
''' </summary>
Public Enum DynamicResourceViewGridColumnsCreationMode
    AutoCreateFromReportableProperties = 0
    Custom = 1
End Enum
