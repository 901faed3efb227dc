Namespace Shapes.Blocks.ShortStack
  ''' <summary>
  ''' Defines the type of object referenced when configuring network variables.
  ''' </summary>
  Public Enum ShortStackObjectType
    ''' <summary>
    ''' NetworkVariable = 0 and NumericConstant = 1 match the numbers in
    ''' ShortStackFlowCalculationObjectType.
    ''' </summary>
    NetworkVariable = 0
    NumericConstant
  End Enum

End Namespace
