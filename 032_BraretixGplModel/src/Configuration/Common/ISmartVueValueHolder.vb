' Exposes a SmartVue value selection and a register-use flag; ValueSelect is read-only, so
' SetValueSelect is the only way to change it.
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Shared.Properties

Namespace Configuration.Common
    Public Interface ISmartVueValueHolder

        ReadOnly Property ValueSelect As Integer

        ReadOnly Property UseRegister As Boolean

        Sub SetValueSelect(valueSelect As Integer)
    End Interface
End Namespace
