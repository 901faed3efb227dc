' Declares a value bounded by a minimum and a maximum, both held as Double.
#Region "Imports directives"

#End Region

Namespace Properties

#Region "Min / max value property definition and handling"

    Public Interface ILimitedValue

        Property MinimumValue() As Double
        Property MaximumValue() As Double

    End Interface

#End Region

End Namespace
