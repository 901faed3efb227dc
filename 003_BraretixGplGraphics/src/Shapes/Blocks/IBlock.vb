' Contract for a graphic block that owns its links and separate input and output port collections,
' reports its layout heights and bounds, and registers model ports with graphic ports.
Imports Braretix.Gpl.Model.Shapes.Blocks

Namespace Shapes.Blocks

    Public Interface IBlock

        ReadOnly Property Links As List(Of Ports.Link)

        ReadOnly Property InputPorts As Ports.PortCollection
        ReadOnly Property OutputPorts As Ports.PortCollection

        ReadOnly Property HeadHeight As Integer
        ReadOnly Property FootHeight As Integer
        ReadOnly Property BlockBounds As Rectangle

        Sub FillPorts()

        ''' <summary>
        ''' Takes a model-side port together with its graphic counterpart and a manager.
        ''' </summary>
        Sub AddToInputPortLists(ByVal logicPort As IInputPort, ByVal graphicPort As Ports.InputPort, ByVal manager As Edit.GlobalManager, ByVal IsAddLocalList As Boolean)
        Sub AddToOutputPortLists(ByVal logicPort As IOutputPort, ByVal graphicPort As Ports.OutputPort, ByVal manager As Edit.GlobalManager, ByVal IsAddLocalList As Boolean)

    End Interface

End Namespace
