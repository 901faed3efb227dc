' Shows the wizard's final page: a column tree that lists each task group and its files with a
' colored conversion result. The tree is built once, from the wizard's shared data, the first time
' the page is shown. ShowPage calls Initialize to set up the tree and its three columns, then
' calls LoadResults, which walks the groups and files and adds rows through AddGroupNode and
' AddNode. Both of those end in SetResult, which turns a set of status flags into a label and a
' color. Group rows carry their TaskGroup in Tag and file rows carry their FileInfo, which the
' click handler reads to open a result dialog for that file.
Imports Braretix.Win.Wizard
Imports System.Drawing
Imports Infragistics.Win.UltraWinTree
Imports Braretix.Gpl.Conversion.Lexicon

Public Class LastScreenPage
    Implements IWizardPage

    Private m_Wizard As WizardManager
    Private m_PageMapIcon As Image
    ''' <summary>
    ''' Set after the first build, so showing the page again does not add every group and file a
    ''' second time.
    ''' </summary>
    Private m_Loaded As Boolean

    Public ReadOnly Property CanBeShown() As Boolean Implements Braretix.Win.Wizard.IWizardPage.CanBeShown
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property ControlToDisplay() As System.Windows.Forms.Control Implements Braretix.Win.Wizard.IWizardPage.ControlToDisplay
        Get
            Return Me
        End Get
    End Property

    Public ReadOnly Property MapDescription() As String Implements Braretix.Win.Wizard.IWizardPage.MapDescription
        Get
            Return "Finish"
        End Get
    End Property

    Public ReadOnly Property PageDescription() As String Implements Braretix.Win.Wizard.IWizardPage.PageDescription
        Get
            Return "Finished"
        End Get
    End Property

    Public ReadOnly Property PageImage() As System.Drawing.Image Implements Braretix.Win.Wizard.IWizardPage.PageImage
        Get
            Return Nothing
        End Get
    End Property

    Public Property PageMapIcon() As System.Drawing.Image Implements Braretix.Win.Wizard.IWizardPage.PageMapIcon
        Get
            Return Me.m_PageMapIcon
        End Get
        Set(ByVal value As System.Drawing.Image)
            Me.m_PageMapIcon = value
        End Set
    End Property

    Public Property Wizard() As Braretix.Win.Wizard.WizardManager Implements Braretix.Win.Wizard.IWizardPage.Wizard
        Get
            Return Me.m_Wizard
        End Get
        Set(ByVal value As Braretix.Win.Wizard.WizardManager)
            Me.m_Wizard = value
        End Set
    End Property

    ''' <summary>
    ''' The tree is built before Finish so the results are in place on the first showing, while the
    ''' flag and Finish run on every showing.
    ''' </summary>
    Public Sub ShowPage() Implements Braretix.Win.Wizard.IWizardPage.ShowPage
        If Not m_Loaded Then
            Initialize()
            LoadResults()
            m_Loaded = True
        End If

        Wizard.RaiseCloseEventOnCancel = True
        Wizard.Finish()

    End Sub

    Public Function CanCancel() As Boolean Implements Braretix.Win.Wizard.IWizardPage.CanCancel
        Return True
    End Function

    Public Function CanChangePage(ByVal direction As Braretix.Win.Wizard.PageChangeDirection) As Boolean Implements Braretix.Win.Wizard.IWizardPage.CanChangePage
        Return True
    End Function

#Region "Result"

    ''' <summary>
    ''' Skipped in design mode. AddNode and SetResult look up cells by the column keys added here,
    ''' so renaming a column means changing those strings too.
    ''' </summary>
    Private Sub Initialize()
        If Not Me.DesignMode Then
            Me.UltraTree1.ViewStyle = ViewStyle.Office2007
            Me.UltraTree1.ColumnSettings.AutoGenerateColumnSets = False
            Me.UltraTree1.DisplayStyle = UltraTreeDisplayStyle.WindowsVista
            Me.UltraTree1.HideSelection = False
            Me.UltraTree1.AllowDrop = True
            Me.UltraTree1.Override.SelectionType = Infragistics.Win.UltraWinTree.SelectType.Extended


            Dim columnSet As UltraTreeColumnSet
            columnSet = New UltraTreeColumnSet
            columnSet.AllowColMoving = Infragistics.Win.Layout.GridBagLayoutAllowMoving.None

            columnSet.AllowSorting = Infragistics.Win.DefaultableBoolean.False
            columnSet.Key = "Favorites"
            columnSet.Columns.Add("File Path")
            columnSet.Columns.Add("Result")
            columnSet.Columns.Add("Info")
            ' The first column holds the expand arrows, so groups and parent files expand from the
            ' File Path cell.
            columnSet.Columns(0).CanShowExpansionIndicator = Infragistics.Win.DefaultableBoolean.True
            ' Widths are 450, 100 and 60. All three take column 0's label height so the header
            ' labels line up.
            columnSet.Columns(0).LayoutInfo.PreferredLabelSize = New System.Drawing.Size(Width:=450, Height:=columnSet.Columns(0).LayoutInfo.PreferredLabelSize.Height)
            columnSet.Columns(1).LayoutInfo.PreferredLabelSize = New System.Drawing.Size(Width:=100, Height:=columnSet.Columns(0).LayoutInfo.PreferredLabelSize.Height)
            columnSet.Columns(2).LayoutInfo.PreferredLabelSize = New System.Drawing.Size(Width:=60, Height:=columnSet.Columns(0).LayoutInfo.PreferredLabelSize.Height)
            Me.UltraTree1.ColumnSettings.RootColumnSet = columnSet
        End If
    End Sub

    ''' <summary>
    ''' The counter i runs across all groups and files, so each file or child row gets a distinct
    ''' key (0, 1, 2, ...), while group rows are keyed by their name.
    ''' </summary>
    Private Sub LoadResults()
        Dim i As Integer

        ' Reads the WizardData that the wizard form stored with SetData when it loaded.
        For Each kvp As TaskGroup In Me.Wizard.GetData(Of WizardData).LexiconManager.TaskGroups
            Dim groupNode As UltraTreeNode = AddGroupNode(kvp)

            For Each file As FileInfo In kvp.Files
                Dim fileNode As UltraTreeNode = AddNode(groupNode, i, file.Name, file.GetErrorMessage(), file.TaskStatus())
                i += 1
                fileNode.Tag = file
                If file.HasChild Then
                    For Each childFile As FileInfo In file.GetChildren
                        ' A child file is listed only when it has at least one info entry, and the
                        ' counter advances only for rows actually added, so keys stay consecutive.
                        If childFile.Infos.Count > 0 Then
                            Dim childFileNode As UltraTreeNode = AddNode(fileNode, i, childFile.Name, childFile.GetErrorMessage(), childFile.TaskStatus())
                            i += 1
                            childFileNode.Tag = childFile
                        End If
                    Next
                End If
            Next
        Next
    End Sub

    Private Function AddGroupNode(ByVal group As TaskGroup) As UltraTreeNode
        Dim node As UltraTreeNode
        node = Me.UltraTree1.Nodes.Add(group.Name)
        node.Tag = group
        node.Cells(0).Value = group.Name
        node.Override.NodeAppearance.FontData.SizeInPoints = 10.5
        node.Override.NodeAppearance.FontData.Name = "Segoe UI"
        node.Override.NodeAppearance.ForeColor = Color.FromArgb(0, 51, 153)
        node.Override.NodeAppearance.TextTrimming = Infragistics.Win.TextTrimming.EllipsisCharacter
        node.Cells(0).Appearance.TextTrimming = Infragistics.Win.TextTrimming.EllipsisCharacter
        ' Group rows use index 0 for the File Path cell and get the same result coloring as file
        ' rows.
        SetResult(node, GetGroupStatus(group))
        Return node
    End Function

    ''' <summary>
    ''' The group result is the bitwise OR of its direct files' statuses; child files are not
    ''' included. With no files the value stays None.
    ''' </summary>
    Private Function GetGroupStatus(group As TaskGroup) As LexiconConversionStatus
        Dim groupStatus As LexiconConversionStatus = LexiconConversionStatus.None
        For Each subFile As FileInfo In group.Files
            groupStatus = groupStatus Or subFile.TaskStatus()
        Next
        Return groupStatus

    End Function

    ''' <summary>
    ''' The key arrives as the Integer counter from LoadResults and is converted to its text form by
    ''' VB. Every file row shows the same underlined blue Details text in the Info column.
    ''' </summary>
    Private Function AddNode(ByVal parentNode As UltraTreeNode, ByVal key As String, ByVal fileName As String, description As String _
                             , ByVal status As LexiconConversionStatus) As UltraTreeNode
        Dim Node As UltraTreeNode
        Node = parentNode.Nodes.Add(key)
        Node.Visible = True

        Node.Cells("File Path").Value = fileName
        Node.Cells("File Path").Appearance.TextTrimming = Infragistics.Win.TextTrimming.EllipsisCharacter

        Node.Cells("Info").Value = "Details"
        Node.Cells("Info").Appearance.ForeColor = Color.Blue
        Node.Cells("Info").Appearance.FontData.Underline = Infragistics.Win.DefaultableBoolean.True

        Node.Override.NodeAppearance.TextTrimming = Infragistics.Win.TextTrimming.EllipsisCharacter
        SetResult(Node, status)
        Return Node
    End Function

    ''' <summary>
    ''' Flags are tested in a fixed priority: Failed first, then Warning, then Removed, and anything
    ''' else, including None, shows SUCCESS. Because group statuses are OR-ed, a group with one
    ''' Failed file and one Warning file gets Failed Or Warning and shows FAILED in red.
    ''' </summary>
    Private Sub SetResult(ByVal node As UltraTreeNode, ByVal status As LexiconConversionStatus)
        Select Case True
            Case ((status And LexiconConversionStatus.Failed) = LexiconConversionStatus.Failed)
                ' Failed together with NotAllSuccess is shown as the milder orange Not All Success
                ' instead of red FAILED.
                If ((status And LexiconConversionStatus.NotAllSuccess) = LexiconConversionStatus.NotAllSuccess) Then
                    node.Cells("Result").Value = "Not All Success"
                    node.Cells("Result").Appearance.ForeColor = Color.Orange
                Else
                    node.Cells("Result").Value = "FAILED"
                    node.Cells("Result").Appearance.ForeColor = Color.Red
                End If

            Case ((status And LexiconConversionStatus.Warning) = LexiconConversionStatus.Warning)
                node.Cells("Result").Value = "WARNING"
                node.Cells("Result").Appearance.ForeColor = Color.Orange
            Case ((status And LexiconConversionStatus.Removed) = LexiconConversionStatus.Removed)
                node.Cells("Result").Value = "CANCELED"
                node.Cells("Result").Appearance.ForeColor = Color.Gray
            Case Else
                node.Cells("Result").Value = "SUCCESS"
                node.Cells("Result").Appearance.ForeColor = Color.Green
        End Select
    End Sub

#End Region

    ''' <summary>
    ''' A click over a group row or empty space yields no FileInfo, so no dialog opens: the
    ''' null-conditional gives Nothing for no node, and TryCast gives Nothing for a TaskGroup Tag.
    ''' The dialog is modal and is disposed when it closes.
    ''' </summary>
    Private Sub UltraTree1_MouseClick(sender As Object, e As Windows.Forms.MouseEventArgs) Handles UltraTree1.MouseClick
        ' The file rows (their Tag the file, LoadResults) carry the "Details" link: it shows that file's result.
        Dim file = TryCast(UltraTree1.GetNodeFromPoint(e.Location)?.Tag, FileInfo)
        If file IsNot Nothing Then
            Using dialog As New FileResultDisplay With {.File = file}
                dialog.ShowDialog(Me)
            End Using
        End If
    End Sub

    Private Sub UltraTree1_MouseEnterElement(sender As Object, e As Infragistics.Win.UIElementEventArgs) Handles UltraTree1.MouseEnterElement

    End Sub

    Private Sub UltraTree1_MouseLeaveElement(sender As Object, e As Infragistics.Win.UIElementEventArgs) Handles UltraTree1.MouseLeaveElement

    End Sub
End Class
