' Tests whether controller-specific data can be applied to a project, applies it, and writes it to
' the device.
Namespace Configuration
Public Interface ISupportsProjectControllerSpecificData

    Function CanApplyControllerSpecificDataToProject(project As Project) As Boolean
    Sub ApplyControllerSpecificDataToProject(project As Project)

    Sub WriteProjectControllerSpecificDataToDevice(project As Project)

End Interface
End Namespace
