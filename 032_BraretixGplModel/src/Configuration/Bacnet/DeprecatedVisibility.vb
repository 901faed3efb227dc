' None is -1, so NonVisible takes 0 and Visible takes 1.
Namespace Configuration.Bacnet
Public Enum DeprecatedVisibility
    None = -1
    NonVisible
    Visible
End Enum
End Namespace
