Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Infragistics.Win.UltraWinToolbars

Namespace UIPlatforms
    ''' <summary>
    ''' Represents a tool for the LinkToMenu.
    ''' </summary> 
    Public Class LinkToMenuToolInfo
        ''' <summary>
        ''' Tool and Callback are fixed at construction. DisplayMode and Priority can still be
        ''' changed afterwards.
        ''' </summary>
        Private m_Tool As ToolBase
        Private m_Callback As LinkToMenuToolClickedCallback
        Private m_DisplayMode As LinkToMenuDisplayMode
        ''' <summary>
        ''' Only stored here; no ordering by priority takes place in this class.
        ''' </summary>
        Private m_Priority As Integer

        ''' <summary>
        ''' Gets the Tool.
        ''' </summary>
        Public ReadOnly Property Tool As ToolBase
            Get
                Return m_Tool
            End Get
        End Property

        ''' <summary>
        ''' Gets the Callback method to execute when the tool is clicked.
        ''' </summary>
        Public ReadOnly Property Callback As LinkToMenuToolClickedCallback
            Get
                Return m_Callback
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the Display Mode enumeration.
        ''' </summary>
        Public Property DisplayMode As LinkToMenuDisplayMode
            Get
                Return m_DisplayMode
            End Get
            Set
                m_DisplayMode = Value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the priority of the tool.
        ''' </summary>
        Public Property Priority As Integer
            Get
                Return m_Priority
            End Get
            Set
                m_Priority = Value
            End Set
        End Property

        ''' <summary>
        ''' Instanciates a new Tool Info class.
        ''' </summary>
        ''' <param name="tool">The tool to execute when clicked.</param>
        ''' <param name="callback">The method to execute when the tool is clicked.</param>
        ''' <param name="displayMode">The display mode of this item.</param>
        ''' <param name="priority">The priority of this item. This is used to sort items.</param>
        Public Sub New(tool As ToolBase, callback As LinkToMenuToolClickedCallback, displayMode As LinkToMenuDisplayMode, priority As Integer)
            ' No argument is checked; Nothing is stored as given.
            m_Tool = tool
            m_Callback = callback
            m_DisplayMode = displayMode
            m_Priority = priority
        End Sub
    End Class
End Namespace
