' Out-of-service source: the form value, the read value, or forced true or false.
Namespace UIPlatforms.Bacnet
Public Enum OutOfServiceCommand
    UseFormValue = 0
    UseReadValue = 1
    OutOfServiceTrue = 2
    OutOfServiceFalse = 3
End Enum
End Namespace
