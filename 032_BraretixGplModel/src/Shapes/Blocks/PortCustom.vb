' Contracts for the two port directions, both extending IPort: an input returns one incoming link
' and may fall back to a default value, while an output returns a collection of outgoing links and
' carries an initial value it can persist.
Namespace Shapes.Blocks

  Public Interface IInputPort
    Inherits IPort

#Region "Properties"

    ReadOnly Property Priority() As Integer
    ''' <summary>
    ''' Gets or sets default value.
    ''' </summary>
    Property DefaultValue() As DefaultValueInfo

#End Region

    Function GetIncomingLink() As Link
    Function IsConnected() As Boolean
    Function IsConnectedPhysically() As Boolean
    Function CanUseDefaultValue() As Boolean

  End Interface

  Public Interface IOutputPort
    Inherits IPort

#Region "Properties"

    Property InitialValue() As Double
    Property Persist() As Boolean
    ''' <summary>
    ''' Read together with Persist; the interface does not say what this index holds when Persist is
    ''' False.
    ''' </summary>
    Property PersistentValueIndex() As Integer

#End Region

    Function GetOutgoingLinks() As LinkCollection
    Function IsConnected() As Boolean
    Function IsConnectedPhysically() As Boolean

  End Interface

End Namespace
