' Adds custom COV minimum send time and period checks, with errors returned as strings.
Namespace Configuration.Common
Public Interface ICustomValidationCovSubscribableObject
    Inherits ICovSubscribableObject

    Function GetCovPropertiesCustomValidationErrors() As List(Of String)

    Sub ValidateCovMinSendTime()
    Sub ValidateCovPeriod()
End Interface
End Namespace
