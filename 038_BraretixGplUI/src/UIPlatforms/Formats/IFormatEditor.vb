' An editor control for port formats: it loads a PortFormat, returns the edited result, validates
' it, and reports which format type it handles and whether it has parameters.
Imports Braretix.Gpl.Model.Shapes.Blocks

Namespace UIPlatforms.Formats
    Public Interface IFormatEditor
        ReadOnly Property FormatName As String
        Property Application As GplApplication
        ReadOnly Property FormatTypeSupported As Type
        Property ErrorProvider As ErrorProvider
        ReadOnly Property Editor As Control
        Sub EditFormat(ByVal format As PortFormat)
        Function GetEditedFormat() As PortFormat
        Function IsFormatValid() As Boolean
        Function HasParameters() As Boolean
End Interface
End Namespace
