Namespace Shapes

    Public Interface IObjectShape

        Property Enabled As Boolean
        Property Selected As Boolean

        ''' <summary>
        ''' New property for facilitate multiple selection
        ''' </summary>
        Property Checked As Boolean

        '<-> Used for reference between graphic shape and logic shapes.
        Property Tag As Object
        ''' <summary>
        ''' Name is settable but ProgrammaticName is read-only here, so renaming goes through Name.
        ''' </summary>
        ReadOnly Property TypeIndex As Edit.Enums.ShapeTypes
        ReadOnly Property ProgrammaticName As String
        'To rename Block
        Property Name As String

    End Interface

End Namespace
