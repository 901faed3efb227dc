Namespace Logging

    Public Interface IDisplayLogger

        ''' <summary>
        ''' Show is the only member.
        ''' </summary>
        Sub Show()

    End Interface
End Namespace
