Imports Infragistics.Win.UltraWinToolbars

Namespace UIPlatforms
    ''' <summary>
    ''' This class offer information for a Menu tool.
    ''' </summary>
    Public Class MenuToolInfo
        ''' <summary>
        ''' Pairs a toolbar tool with its click handler. Both are read-only after construction and
        ''' are not checked for Nothing.
        ''' </summary>
        Private m_Tool As ToolBase
        Private m_Callback As ToolClickEventHandler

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
        Public ReadOnly Property Callback As ToolClickEventHandler
            Get
                Return m_Callback
            End Get
        End Property

        ''' <summary>
        ''' Instanciates a new Menu Tool Info class.
        ''' </summary>
        ''' <param name="tool">The tool to execute when clicked.</param>
        ''' <param name="callback">The method to execute when the tool is clicked.</param>
        Public Sub New(tool As ToolBase, callback As ToolClickEventHandler)
            m_Tool = tool
            m_Callback = callback
        End Sub
    End Class
End Namespace
