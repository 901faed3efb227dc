''' <summary>
''' Keeps the plug-in starter types an application registers and creates the one that serves a
''' startup type.
''' </summary>
Public NotInheritable Class PluginStartupManager

    Private Shared ReadOnly m_StarterTypes As New List(Of Type)

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Registers a plug-in starter type. A type registered twice is kept once.
    ''' </summary>
    Public Shared Sub RegisterStarterType(starterType As Type)
        If Not GetType(PluginStarter).IsAssignableFrom(starterType) Then
            Throw New ArgumentException(String.Format("The type {0} is not a plug-in starter.", starterType.FullName), "starterType")
        End If

        If Not m_StarterTypes.Contains(starterType) Then
            m_StarterTypes.Add(starterType)
        End If
    End Sub

    ''' <summary>
    ''' Creates the first registered starter whose <see cref="PluginStartupTypeAttribute"/> names
    ''' the startup type (ignoring case).
    ''' </summary>
    Public Shared Function GetPluginStarter(startupType As String, runtimeManager As ApplicationRuntimeManager) As PluginStarter
        For Each starterType As Type In m_StarterTypes
            For Each attribute As PluginStartupTypeAttribute In starterType.GetCustomAttributes(GetType(PluginStartupTypeAttribute), True)
                If String.Equals(attribute.StartupType, startupType, StringComparison.OrdinalIgnoreCase) Then
                    Dim starter As PluginStarter = DirectCast(Activator.CreateInstance(starterType), PluginStarter)
                    starter.RuntimeManager = runtimeManager
                    Return starter
                End If
            Next
        Next

        Throw New NotSupportedException(String.Format("No plug-in starter is registered for the startup type '{0}'.", startupType))
    End Function

End Class

''' <summary>
''' Names a startup type a plug-in starter serves; subclasses inherit it.
''' </summary>
<AttributeUsage(AttributeTargets.Class, AllowMultiple:=True, Inherited:=True)>
Public NotInheritable Class PluginStartupTypeAttribute
    Inherits Attribute

    Private ReadOnly m_StartupType As String

    Public Sub New(startupType As String)
        m_StartupType = startupType
    End Sub

    Public ReadOnly Property StartupType As String
        Get
            Return m_StartupType
        End Get
    End Property

End Class
