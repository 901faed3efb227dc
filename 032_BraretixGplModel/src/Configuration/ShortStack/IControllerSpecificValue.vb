Imports Braretix.Shared.Properties

Namespace Configuration.ShortStack
    ''' <summary>
    ''' Tag Interface to identify a ControllerSpecific property
    ''' </summary>
    Public Interface IControllerSpecificValue
        ''' <summary>
        ''' Get the Controller Specific to change the value
        ''' </summary>
        ReadOnly Property ControllerSpecific As BooleanProperty
    End Interface
End Namespace
