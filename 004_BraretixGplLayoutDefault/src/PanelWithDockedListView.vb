''' <summary>
''' Shows LayoutNodeErrorInfo items as rows of a docked tree with Number, Message and Path columns.
''' On load, the column set is built, the docked panes are unpinned and a customizable color method
''' is applied to the dock manager. LoadList then clears the tree, adds one row per error and brings
''' its pane into view.
''' </summary>
Public Class PanelWithDockedListView


    Private Sub PanelWithDockedListView_Load(sender As Object, e As EventArgs) Handles Me.Load
        AddColumnSet
        UltraDockManager1.UnpinAll
        Braretix.[Shared].Runtime.CustomizablePropertyManager.InvokeMethod("DockedWindowColor", UltraDockManager1)
    End Sub

    Private Sub AddColumnSet()
        UltraTree1.ViewStyle = Infragistics.Win.UltraWinTree.ViewStyle.OutlookExpress
        UltraTree1.ColumnSettings.AutoGenerateColumnSets = False
        UltraTree1.HideSelection = False
        Me.AllowDrop = True
        UltraTree1.Override.SelectionType = Infragistics.Win.UltraWinTree.SelectType.SingleAutoDrag
        UltraTree1.SelectionBehavior = Infragistics.Win.UltraWinTree.SelectionBehavior.FullRowSelect
        Dim cs = New Infragistics.Win.UltraWinTree.UltraTreeColumnSet
        cs.AllowColMoving = Infragistics.Win.Layout.GridBagLayoutAllowMoving.NotAllowed
        cs.Key = "Errors"
        cs.Columns.Add("Number")
        cs.Columns.Add("Message")
        cs.Columns.Add("Path")
        ' Only the widths change; each column keeps the first column's default label height, so
        ' all headers stay the same height.
        cs.Columns("Number").LayoutInfo.PreferredLabelSize = New Size(30, cs.Columns(0).LayoutInfo.PreferredLabelSize.Height)
        cs.Columns("Message").LayoutInfo.PreferredLabelSize = New Size(150, cs.Columns(0).LayoutInfo.PreferredLabelSize.Height)
        cs.Columns("Path").LayoutInfo.PreferredLabelSize = New Size(200, cs.Columns(0).LayoutInfo.PreferredLabelSize.Height)
        UltraTree1.ColumnSettings.RootColumnSet = cs
        cs.Columns(0).CanShowExpansionIndicator = Infragistics.Win.DefaultableBoolean.[True]
    End Sub

    Public Sub LoadList(ByVal infos As List(Of LayoutNodeErrorInfo))
        UltraTree1.Nodes.Clear()
        For Each info As LayoutNodeErrorInfo In infos
            AddNode(New Infragistics.Win.UltraWinTree.UltraTreeNode, info)
        Next
        ' The panes were unpinned at load, so the pane is shown and then activated to bring the
        ' list forward after each load.
        UltraDockManager1.ControlPanes(UltraTree1).Show
        UltraDockManager1.ControlPanes(UltraTree1).Activate
    End Sub

    Private Sub AddNode(ByVal newNode As Infragistics.Win.UltraWinTree.UltraTreeNode, ByVal info As LayoutNodeErrorInfo)
        UltraTree1.Nodes.Add(newNode)
        ' The count is read after the node is added, so rows are numbered from 1 in list order;
        ' for example, the third error gets 3. Because LoadList clears the tree first, numbering
        ' restarts on every load.
        newNode.Cells("Number").Value = UltraTree1.Nodes.Count
        newNode.Cells("Message").Value = info.Description
        newNode.Cells("Path").Value = info.Path
        newNode.Cells("Number").Appearance.Image = Braretix.Gpl.UI.GplApplication.GetApplicationImage("CriticalError").Clone
        ' The Tag keeps the whole info, so code handling a selected row can reach its owner node
        ' and exception.
        newNode.Tag = info
    End Sub
End Class
