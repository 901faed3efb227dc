''' <summary>
''' Event-state filter values for the optional tag-2 field of the enrollment-summary request.
''' </summary>
Public Enum EnrollmentSummaryEventStateFilter
    OffNormal = 0
    Fault = 1
    Normal = 2
    All = 3
    Active = 4
End Enum
