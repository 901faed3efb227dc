' Exposes one numeric setting, debuggerTimeInterval, read and written in the Debugging/ShortStack
' configuration section through a shared ConfigurationProperty.
Imports Braretix.Shared.Configuration
Imports System.Configuration

Namespace Debug.ShortStack
    <ConfigurationSectionName("Debugging/ShortStack")> _
    Public Class ShortStackDebuggerConfigurationSection
        Inherits WritableSection

        ''' <summary>
        ''' Stored as a Single with a default of 1 when the attribute is absent.
        ''' </summary>
        Private Shared _DebuggerTimeInterval As New ConfigurationProperty("debuggerTimeInterval", GetType(Single), 1.0F)

        <ConfigurationProperty("debuggerTimeInterval")> _
        Public Property DebuggerTimeInterval() As Single
            Get
                ' The indexer returns Object, so CSng converts it; when the attribute is absent,
                ' the registered default comes back instead of Nothing.
                Return CSng(Me(_DebuggerTimeInterval))
            End Get
            Set(ByVal value As Single)
                ' The setter uses the same shared property object as the getter, so reads and
                ' writes use one key.
                Me(_DebuggerTimeInterval) = value
            End Set
        End Property

    End Class
End Namespace
