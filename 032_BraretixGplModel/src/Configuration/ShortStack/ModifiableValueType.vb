Namespace Configuration.ShortStack
    ''' <summary>
    ''' Used as INetworkVariableModifiableValue.ValueType; implicit values start at Boolean = 0.
    ''' </summary>
    Public Enum ModifiableValueType
        [Boolean]
        [Enum]
        [Numeric]
        ''' <summary>A numeric value held in a signed byte (-128 to 127); the model's numeric resources report Numeric.</summary>
        [Integer]
    End Enum
End Namespace
