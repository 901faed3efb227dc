Imports Braretix.Network.Data

''' <summary>
''' One kind of server the user can connect to from the server connection dialog: the control
''' holding its parameters and the way to connect with them.
''' </summary>
Public Interface IDirectConnectionHandler

    ''' <summary>
    ''' Raised when the parameters control changes its height.
    ''' </summary>
    Event ConnectionHandlerSizeChanged(sender As Object, e As EventArgs)

    ReadOnly Property DisplayName As String

    ReadOnly Property ParametersControl As Control

    ''' <summary>
    ''' The startup type of the plug-in starter the handler connects through.
    ''' </summary>
    ReadOnly Property StartupType As String

    ''' <summary>
    ''' Called once, after the handler is created.
    ''' </summary>
    Sub Initialize()

    ''' <summary>
    ''' Called when the handler is shown in the dialog.
    ''' </summary>
    Sub Activate()

    Function Connect(runtimeManager As ApplicationRuntimeManager) As IObjectServer

    Sub LoadSettings(settings As ServerConnectionSettingsSection)

    Sub SaveSettings(settings As ServerConnectionSettingsSection)

End Interface
