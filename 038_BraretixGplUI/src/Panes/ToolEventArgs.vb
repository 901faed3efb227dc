Imports Braretix.Gpl.Model.Toolboxes

Namespace Panes

    ''' <summary>
    ''' Arguments for tool-related events.
    ''' </summary>
    Public Class ToolEventArgs
        Inherits EventArgs

        ''' <summary>
        ''' Set only by the constructor. There is no null check, so ElementInfo can be Nothing.
        ''' </summary>
        Private m_ElementInfo As ToolboxElement

        ''' <summary>
        ''' Gets information about the toolbox element that has been chosen.
        ''' </summary>
        Public ReadOnly Property ElementInfo() As ToolboxElement
            Get
                Return Me.m_ElementInfo
            End Get
        End Property

        Public Sub New(ByVal elementInfo As ToolboxElement)
            Me.m_ElementInfo = elementInfo
        End Sub

    End Class

End Namespace
