' Describes a generic extension port: its name, initial visibility, unit settings, default value,
' and separate key and offset pairs for ShortStack and BACnet enumerations.
Imports Braretix.Gpl.Model.Shapes.Blocks

Namespace Configuration.Common
    Public Interface IGenericExtensionPortInfo

        ReadOnly Property ShortStackEnumKey As String

        ReadOnly Property BacnetEnumOffset As Integer

        ReadOnly Property BacnetEnumKey As String

        ReadOnly Property ShortStackEnumOffset As Integer

        ReadOnly Property IsEnum As Boolean

        ReadOnly Property UseDefault As Boolean

        ''' <summary>
        ''' Typed as Object, so callers must cast it to the port's actual value type; UseDefault
        ''' tells whether it applies.
        ''' </summary>
        ReadOnly Property DefaultValue As Object

        ReadOnly Property Name As String

        ReadOnly Property InitialVisible As Boolean

        ReadOnly Property SiUnit As Integer

        ReadOnly Property ConversionUnit As Boolean

    End Interface

End Namespace
