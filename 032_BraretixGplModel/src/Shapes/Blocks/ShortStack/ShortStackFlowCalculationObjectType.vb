Imports Braretix.Gpl.Model.Platforms


Namespace Shapes.Blocks.ShortStack


  ''' <summary>
  ''' Defines the type of object referenced when configuring a flow calculation.
  ''' </summary>
  Public Enum ShortStackFlowCalculationObjectType
    ''' <summary>
    ''' Only NetworkVariable is pinned; NumericConstant = 1, NumericValue = 2 and Other = 3 follow
    ''' implicitly, so new members belong at the end.
    ''' </summary>
    NetworkVariable = 0
    NumericConstant
    NumericValue
    Other
  End Enum
End Namespace
