''' <summary>
''' Object Property which defines how to set the out of service property. 
''' </summary>
Public Enum OutOfServiceCommand
    ''' <summary>
    ''' Members take implicit values 0 to 3; reordering them changes any stored numbers.
    ''' </summary>
    UseFormValue
    UseReadValue
    OutOfServiceTrue
    OutOfServiceFalse
End Enum
