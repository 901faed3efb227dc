''' <summary>
''' A control or form that keeps the factor Windows Forms last scaled it by, so its own drawing and
''' layout code can scale sizes and positions the same way.
''' </summary>
Public Interface IScalableControl

    ReadOnly Property ScalingHelper() As ScalingHelper

End Interface
