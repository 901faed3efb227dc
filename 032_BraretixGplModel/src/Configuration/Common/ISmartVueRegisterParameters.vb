' Holds a SmartVue register's type, an integer parameter value and a Double default value.
Namespace Configuration.Common
    Public Interface ISmartVueRegisterParameters

        Property Type As SmartVueRegisterType

        Property Parameters As Integer

        Property DefaultValue As Double
    End Interface
End Namespace
