Imports System.Reflection

''' <summary>
''' Starts applications on a device reached through its REST API.
''' </summary>
<PluginStartupType("rest")>
Public MustInherit Class RestPluginStarter
    Inherits PluginStarter

    Private m_StartupInfo As RestPluginStartupInfo

    ''' <summary>
    ''' The startup parameters whose names match a property of the startup info.
    ''' </summary>
    Protected ReadOnly Property StartupInfo As RestPluginStartupInfo
        Get
            Return m_StartupInfo
        End Get
    End Property

    ''' <summary>
    ''' Fills the startup info from the parameters (a parameter sets the writable String property
    ''' of the same name, ignoring case), then connects.
    ''' </summary>
    Public Overrides Sub Start(parameters As Dictionary(Of String, String))
        m_StartupInfo = CreateStartupInfo()

        For Each parameter As KeyValuePair(Of String, String) In parameters
            Dim infoProperty As PropertyInfo = m_StartupInfo.GetType().GetProperty(parameter.Key, BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.IgnoreCase)
            If infoProperty IsNot Nothing AndAlso infoProperty.CanWrite AndAlso infoProperty.PropertyType Is GetType(String) Then
                infoProperty.SetValue(m_StartupInfo, parameter.Value, Nothing)
            End If
        Next

        MyBase.Start(parameters)
    End Sub

    Protected Overrides Function CreateConnectionContext(parameters As Dictionary(Of String, String)) As ConnectionContext
        Return ObjectServerCreator.CreateAndOpenRestObjectServer(parameters)
    End Function

    Protected Overridable Function CreateStartupInfo() As RestPluginStartupInfo
        Return New RestPluginStartupInfo()
    End Function

End Class
