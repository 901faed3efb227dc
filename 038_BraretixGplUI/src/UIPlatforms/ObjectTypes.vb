' A flag set of object kinds. ObjectValueType combines all three, giving 1 Or 2 Or 4 = 7.
Namespace UIPlatforms
<Flags>
Public Enum ObjectTypes
    Analog = 1
    Binary = 2
    MultiState = 4
    ObjectValueType = Analog Or Binary Or MultiState
End Enum
End Namespace
