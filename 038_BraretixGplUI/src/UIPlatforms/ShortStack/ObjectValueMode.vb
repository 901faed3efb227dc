' Object value source: the form value, the read value, or manual mode true or false.
Namespace UIPlatforms.ShortStack
Public Enum ObjectValueMode
    UseFormValue = 0
    UseReadValue = 1
    ManualModeTrue = 2
    ManualModeFalse = 3
End Enum
End Namespace
