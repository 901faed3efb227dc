Namespace Configuration.ShortStack
    ''' <summary>
    ''' Used as INetworkVariableModifiableValue.ValueType; implicit values start at Boolean = 0.
    ''' </summary>
    Public Enum ModifiableValueType
        [Boolean]
        [Enum]
        [Numeric]
    End Enum
End Namespace
