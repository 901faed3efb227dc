Imports Braretix.Network.Data

Namespace Shapes.Blocks
''' <summary>
''' Carries the port and its formats before and after a change. The values are fixed at
''' construction, and the class does not derive from EventArgs.
''' </summary>
Public Class PortFormatChangedEventArgs

    Private m_Port As IPort
    Private m_OldFormat As PortFormat
    Private m_NewFormat As PortFormat

    ''' <summary>
    ''' Gets the port.
    ''' </summary>
    ''' <value>The port.</value>
    Public ReadOnly Property Port() As IPort
        Get
            Return m_Port
        End Get
    End Property

    ''' <summary>
    ''' Gets the old format.
    ''' </summary>
    ''' <value>The old format.</value>
    Public ReadOnly Property OldFormat() As PortFormat
        Get
            Return m_OldFormat
        End Get
    End Property

    ''' <summary>
    ''' Gets the new format.
    ''' </summary>
    ''' <value>The new format.</value>
    Public ReadOnly Property NewFormat() As PortFormat
        Get
            Return m_NewFormat
        End Get
    End Property

    ''' <summary>
    ''' Creates a new event args.
    ''' </summary>
    ''' <param name="port">The changed port.</param>
    ''' <param name="oldFormat">The old format.</param>
    ''' <param name="newFormat">The new format.</param>
    Public Sub New(ByVal port As IPort, ByVal oldFormat As PortFormat, ByVal newFormat As PortFormat)
        ' Stored as given without checks, so either format may be Nothing.
        m_Port = port
        m_OldFormat = oldFormat
        m_NewFormat = newFormat
    End Sub

End Class

End Namespace
