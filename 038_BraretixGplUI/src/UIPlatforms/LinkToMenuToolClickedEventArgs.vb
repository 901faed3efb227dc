Imports Braretix.Gpl.Model.Shapes.Blocks

Namespace UIPlatforms
    ''' <summary>
    ''' The event arguments for a LinkToMenuToolClickedCallback.
    ''' </summary>
    Public Class LinkToMenuToolClickedEventArgs
        Inherits EventArgs

        ''' <summary>
        ''' Both values are fixed at construction and stored as given; Nothing is not rejected.
        ''' </summary>
        Private m_ToolInfo As LinkToMenuToolInfo
        Private m_SelectedPort As IPort

        ''' <summary>
        ''' Gets the Tool Info.
        ''' </summary>
        Public ReadOnly Property ToolInfo As LinkToMenuToolInfo
            Get
                Return m_ToolInfo
            End Get
        End Property

        ''' <summary>
        ''' Gets the selected input port.
        ''' </summary>
        Public ReadOnly Property SelectedPort As IPort
            Get
                Return m_SelectedPort
            End Get
        End Property

        ''' <summary>
        ''' Instanciates a new Event arg class.
        ''' </summary>
        ''' <param name="toolInfo">The LinkTo menu item tool information.</param>
        ''' <param name="selectedPort">The selected input port.</param>
        Public Sub New(toolInfo As LinkToMenuToolInfo, selectedPort As IPort)
            m_ToolInfo = toolInfo
            m_SelectedPort = selectedPort
        End Sub
    End Class
End Namespace
