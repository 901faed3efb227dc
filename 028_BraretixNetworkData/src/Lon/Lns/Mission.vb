' Holds the three processing events for one unit of work: a session (begin, next, end) or a
' subsession (begin, processing method, end), chosen by the constructor flag.
Namespace Lon.Lns


    Public Structure Mission
        ''' <summary>
        ''' The default structure value leaves all three fields at the enum's zero value.
        ''' </summary>
        Public Sub New(ByVal startsSession As Boolean)
            If startsSession Then
                Start = ProcessingEvents.BeginSession
                [Next] = ProcessingEvents.SessionNext
                [End] = ProcessingEvents.EndSession
            Else
                Start = ProcessingEvents.BeginSubsession
                [Next] = ProcessingEvents.ProcessingMethod
                [End] = ProcessingEvents.EndSubsession
            End If

        End Sub
        Public Start As ProcessingEvents
        Public [Next] As ProcessingEvents
        Public [End] As ProcessingEvents
    End Structure

End Namespace
