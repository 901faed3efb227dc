' Event arguments that hand one BackgroundOperation to handlers; it is set in the constructor and
' exposed read-only afterwards.
Namespace Graphics.TrendLog.Events
Public Class ActionResquestArgs
    Inherits EventArgs

    Private m_ActionResquest As BackgroundOperation

    Public ReadOnly Property ActionResquest As BackgroundOperation
        Get
            Return m_ActionResquest
        End Get
    End Property
    Public Sub New(actionResquest As BackgroundOperation)
        MyBase.New()
        m_ActionResquest = actionResquest
    End Sub
End Class
End Namespace
