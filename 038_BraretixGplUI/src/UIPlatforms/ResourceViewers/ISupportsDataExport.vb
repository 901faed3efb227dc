' Implemented by resource viewers that can export their data.
Namespace UIPlatforms.ResourceViewers
Public Interface ISupportsDataExport
    Sub ExportData()
End Interface
End Namespace
