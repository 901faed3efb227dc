' Grid columns are either created from reportable properties or defined by custom code.
Namespace UIPlatforms.ResourceViewers
Public Enum DynamicResourceViewGridColumnsCreationMode
    AutoCreateFromReportableProperties = 0
    Custom = 1
End Enum
End Namespace
