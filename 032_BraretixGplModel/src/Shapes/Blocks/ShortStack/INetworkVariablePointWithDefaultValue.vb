Namespace Shapes.Blocks.ShortStack
  ''' <summary>
  ''' Provides access to ShortStack short stack points that also exposes a default value.
  ''' </summary>
  Public Interface INetworkVariablePointWithDefaultValue
    Inherits INetworkVariablePoint

    ''' <summary>
    ''' Gets the default value of the provided port.
    ''' </summary>
    ''' <param name="port">Port for which to get the default value.</param>
    ''' <returns>Default value of the provided port as a string.</returns>
    Function GetPointDefaultValue(ByVal port As IPort) As String

  End Interface

End Namespace
