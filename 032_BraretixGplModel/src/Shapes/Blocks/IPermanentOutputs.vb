Namespace Shapes.Blocks

  ''' <summary>
  ''' Marks a composite block whose exported outputs keep (persist) their last value.
  ''' </summary>
  Public Interface IPermanentOutputs
  End Interface

End Namespace
