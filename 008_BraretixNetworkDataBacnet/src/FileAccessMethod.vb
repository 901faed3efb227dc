''' <summary>
''' File access choice: record access is 0 and stream access is 1.
''' </summary>
Public Enum FileAccessMethod
    RecordAccess = 0
    StreamAccess = 1
End Enum
