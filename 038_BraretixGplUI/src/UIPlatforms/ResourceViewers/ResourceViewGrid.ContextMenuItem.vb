Imports Infragistics.Win.UltraWinToolbars

Namespace UIPlatforms.ResourceViewers

    Partial Public Class ResourceViewGrid

        ''' <summary>
        ''' Adds an item running callback on the selected resources, at the given place in the menu.
        ''' It shows when its query callback accepts the selection (one row unless multiApplicable).
        ''' </summary>
        Public Sub AddContextMenuItem(ByVal key As String, ByVal caption As String, ByVal position As Integer, ByVal autoRefresh As Boolean, ByVal multiApplicable As Boolean, ByVal callback As ResourceViewGridActionCallBack, ByVal queryCallback As ResourceViewGridActionQueryCallBack)
            If GetContextMenuItem(key) IsNot Nothing Then Return
            Dim tool As New ButtonTool(key)
            tool.SharedProps.Caption = caption
            m_ToolActions(key) = New ContextMenuToolActionInfo(tool, callback, queryCallback, autoRefresh, multiApplicable)
            m_MenuItems.Insert(Math.Min(position, m_MenuItems.Count), tool)
            m_ToolbarsManager.Tools.Add(tool)
        End Sub

    End Class

End Namespace
