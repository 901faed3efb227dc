' Maps each model input or output port interface to its graphic port shape.
Imports Braretix.Gpl.Model.Shapes.Blocks

Namespace Shapes.Ports
    Public Class InputPortDictionary
        Inherits Dictionary(Of IInputPort, InputPort)
    End Class

    Public Class OutputPortDictionary
        Inherits Dictionary(Of IOutputPort, OutputPort)
    End Class
End Namespace
