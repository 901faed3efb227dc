' Wraps the popup menu tool so each instance carries a ToolAttribute exposed through ITool, set at
' construction and changeable only from this class or subclasses.
Imports Infragistics.Win.UltraWinToolbars
Imports Braretix.Scheduler.UI.Enums.Attributes

Namespace Drived
Public Class PopupMenuTool
    Inherits Infragistics.Win.UltraWinToolbars.PopupMenuTool
    Implements ITool

    Private m_Info As ToolAttribute

    Public Property Info As ToolAttribute Implements ITool.Info
        Get
            Return m_Info
        End Get
        Protected Set(ByVal value As ToolAttribute)
            m_Info = value
        End Set
    End Property

    Public Sub New(ByVal key As String, ByVal value As ToolAttribute)
        MyBase.New(key)
        Me.Info = value
        ' The value must not be Nothing because IsSpecial is read immediately; special menus start
        ' hidden.
        If Me.Info.IsSpecial Then
            Me.SharedProps.Visible = False
        End If
    End Sub

End Class
End Namespace
