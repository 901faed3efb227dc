' Names the stack machine instructions with implicit values counting from 0 in declaration order,
' so Push is 0 and Round is 46. Inserting a member anywhere but the end shifts every later number.
Namespace Compilation.StackBased
Public Enum InstructionCode
    Push
    Exchange
    Move
    PushReverse
    ReadResetPersistentValueFlag
    WritePersistentData
    BranchZero
    Drop
    DropCount
    PushData
    PopReverse
    ReadPersistentData
    NoOperation
    Branch
    BranchNotZero
    Addition
    Subtraction
    Multiplication
    MulDiv
    Division
    SquareRoot
    Absolute
    [Equal]
    Minimum
    Maximum
    Average
    Limit
    Linear
    Modulus
    ''' <summary>
    ''' Brackets let keyword names such as And and Or serve as member names.
    ''' </summary>
    [And]
    [Or]
    BitwiseAnd
    BitwiseOr
    BitShiftLeft
    BitShiftRight
    [Not]
    [Xor]
    NotEqual
    LessThan
    LessOrEqual
    GreaterThan
    GreaterOrEqual
    [Switch]
    SendDebugMessage
    Floor
    Ceiling
    Round
End Enum
End Namespace
