Imports System.Configuration
Imports Braretix.Shared.Runtime

''' <summary>
''' Lets the user connect the running application to a server of one of the registered kinds, and
''' keeps each kind's last settings in the user's configuration.
''' </summary>
Public Class DirectConnectionManager

    Private Shared ReadOnly m_HandlerTypes As New List(Of Type)

    Private ReadOnly m_RuntimeManager As ApplicationRuntimeManager
    Private m_Handlers As List(Of IDirectConnectionHandler)
    Private m_Configuration As System.Configuration.Configuration
    Private m_Settings As ServerConnectionSettingsSection

    ''' <summary>
    ''' Registers a connection handler type (a control implementing IDirectConnectionHandler).
    ''' A type registered twice is kept once.
    ''' </summary>
    Public Shared Sub RegisterConnectionHandlerType(handlerType As Type)
        If Not GetType(IDirectConnectionHandler).IsAssignableFrom(handlerType) Then
            Throw New ArgumentException(String.Format("The type {0} is not a connection handler.", handlerType.FullName), "handlerType")
        End If

        If Not m_HandlerTypes.Contains(handlerType) Then
            m_HandlerTypes.Add(handlerType)
        End If
    End Sub

    Friend Sub New(runtimeManager As ApplicationRuntimeManager)
        m_RuntimeManager = runtimeManager
    End Sub

    ''' <summary>
    ''' Shows the server connection dialog. A successful connection makes the handler's plug-in
    ''' starter the application's one and raises ObjectServerConnected.
    ''' </summary>
    Public Sub ConnectToServer()
        If m_Handlers Is Nothing Then
            m_Handlers = New List(Of IDirectConnectionHandler)
            For Each handlerType As Type In m_HandlerTypes
                Dim handler As IDirectConnectionHandler = DirectCast(Activator.CreateInstance(handlerType), IDirectConnectionHandler)
                handler.Initialize()
                m_Handlers.Add(handler)
            Next
        End If

        Dim settings As ServerConnectionSettingsSection = GetSettings()
        For Each handler As IDirectConnectionHandler In m_Handlers
            handler.LoadSettings(settings)
        Next

        Using dialog As New ServerConnection(m_RuntimeManager, m_Handlers)
            dialog.ShowDialog()
            ' The handlers are kept for the next dialog: taken out of it before it is disposed.
            dialog.pnlParameters.Controls.Clear()
        End Using
    End Sub

    ''' <summary>
    ''' Stores the handlers' settings in the user's configuration.
    ''' </summary>
    Friend Sub SaveSettings()
        If m_Handlers Is Nothing Then Return

        Try
            Dim settings As ServerConnectionSettingsSection = GetSettings()
            For Each handler As IDirectConnectionHandler In m_Handlers
                handler.SaveSettings(settings)
            Next
            m_Configuration.Save(ConfigurationSaveMode.Modified)
        Catch ex As Exception
            ErrorManager.LogErrorBackgroundOnly(ex, "The server connection settings could not be saved.")
        End Try
    End Sub

    Private Function GetSettings() As ServerConnectionSettingsSection
        If m_Settings Is Nothing Then
            m_Configuration = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.PerUserRoamingAndLocal)
            m_Settings = TryCast(m_Configuration.GetSection(ServerConnectionSettingsSection.SectionName), ServerConnectionSettingsSection)
            If m_Settings Is Nothing Then
                m_Settings = New ServerConnectionSettingsSection()
                m_Settings.SectionInformation.AllowExeDefinition = ConfigurationAllowExeDefinition.MachineToLocalUser
                m_Configuration.Sections.Add(ServerConnectionSettingsSection.SectionName, m_Settings)
            End If
        End If

        Return m_Settings
    End Function

End Class
