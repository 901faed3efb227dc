' Multi-parameter instruction kinds numbered 0 to 7, with input and output paired except for the
' subnet node ID and communication failure entries.
Namespace Compilation.ShortStack
Public Enum ShortStackMultiParametersInstructions
    NetworkVariableInput = &H0
    NetworkVariableOutput = &H1
    NetworkVariableSubnetNodeId = &H2
    NetworkVariableCommunicationFailure = &H3
    SpaceComfortControllerInput = &H4
    SpaceComfortControllerOutput = &H5
    GenericLonMarkObjectInput = &H6
    GenericLonMarkObjectOutput = &H7

End Enum
End Namespace
