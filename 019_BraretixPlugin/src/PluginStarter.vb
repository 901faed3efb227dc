''' <summary>
''' Connects an application to the object server of one technology, from startup parameters or a
''' direct connection, and stops the technology's processing when the application ends.
''' </summary>
Public MustInherit Class PluginStarter

    Private m_ConnectionContext As ConnectionContext
    Private m_RuntimeManager As ApplicationRuntimeManager

    Public ReadOnly Property ConnectionContext As ConnectionContext
        Get
            Return m_ConnectionContext
        End Get
    End Property

    Friend Property RuntimeManager As ApplicationRuntimeManager
        Get
            Return m_RuntimeManager
        End Get
        Set(value As ApplicationRuntimeManager)
            m_RuntimeManager = value
        End Set
    End Property

    ''' <summary>
    ''' Sets what the starter is connected to and makes it the application's plug-in starter.
    ''' </summary>
    Public Sub SetConnectionContext(context As ConnectionContext)
        m_ConnectionContext = context

        If m_RuntimeManager IsNot Nothing Then
            m_RuntimeManager.OnPluginStarterConnected(Me)
        End If
    End Sub

    ''' <summary>
    ''' Starts from the startup parameters: connects as they say.
    ''' </summary>
    Public Overridable Sub Start(parameters As Dictionary(Of String, String))
        SetConnectionContext(CreateConnectionContext(parameters))
    End Sub

    Protected MustOverride Function CreateConnectionContext(parameters As Dictionary(Of String, String)) As ConnectionContext

    Public Sub [Stop]()
        OnStoppingPlugin()
    End Sub

    ''' <summary>
    ''' Called when the application stops.
    ''' </summary>
    Protected Overridable Sub OnStoppingPlugin()
    End Sub

End Class
