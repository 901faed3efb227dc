Imports Braretix.Shared.Properties

Namespace Configuration.Common
    ''' <summary>
    ''' Identifies resources that are subscribable via BACnet COV subscriptions.
    ''' </summary>
    Public Interface ICovSubscribableObject

        ''' <summary>
        ''' Typed as ObjectProperty, so this contract does not fix the stored value's type.
        ''' </summary>
        ReadOnly Property CovMinSendTime As ObjectProperty

        ReadOnly Property CovPeriod As ObjectProperty


    End Interface
End Namespace
