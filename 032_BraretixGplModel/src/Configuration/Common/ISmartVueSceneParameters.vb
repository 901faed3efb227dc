' Collects the settings of one SmartVue scene: its function and parameters, display options, a
' condition and an event index, the scene indices reached on timeout, next and each button, and
' one register selection per displayed item.
Namespace Configuration.Common
    Public Interface ISmartVueSceneParameters

        Property SceneFunction As SmartVueSceneFunction

        Property FunctionParameters As Integer

        Property Precision As Integer

        Property BlinkValue As Boolean

        Property BlinkString As Boolean

        Property ConditionIndex As Integer

        Property ReverseCondition As Boolean

        Property EventIndex As Integer

        Property TimeOut As Integer

        ''' <summary>
        ''' TimeOut pairs with TimeOutSceneIndex; both are plain integers, and no unit or range is
        ''' enforced by this interface.
        ''' </summary>
        Property TimeOutSceneIndex As Integer

        Property NextSceneIndex As Integer

        Property MenuButtonSceneIndex As Integer

        Property MenuButtonHoldSceneIndex As Integer

        Property UpButtonSceneIndex As Integer

        Property DownButtonSceneIndex As Integer

        ''' <summary>
        ''' From here on, each Selection property uses the same SmartVueRegisterSelection type, one
        ''' per displayed item or icon.
        ''' </summary>
        Property StringSelection As SmartVueRegisterSelection

        Property ValueSelection As SmartVueRegisterSelection

        Property UnitSelection As SmartVueRegisterSelection


        Property FanSpeedSelection As SmartVueRegisterSelection

        Property HvacSelection As SmartVueRegisterSelection

        Property OccupancySelection As SmartVueRegisterSelection

        Property GreenSelection As SmartVueRegisterSelection

        Property AlarmSelection As SmartVueRegisterSelection

        Property LightSelection As SmartVueRegisterSelection

        Property BlindSelection As SmartVueRegisterSelection


        Property TemperatureSelection As SmartVueRegisterSelection

        Property ClockSelection As SmartVueRegisterSelection


    End Interface
End Namespace
