' Lets the user pick an engineering unit from a tree of unit groups that drops down under a combo
' editor, or shows the unit as plain text in label mode. BuildControl rebuilds the child controls
' from DisplayMode. In Standard and Readonly modes it creates the combo, a tree filtered by
' RestrictedGroups and MaximumUnitIdValue, and a hidden editor button that hosts the tree.
' LoadPropertyValue maps the bound value to a Unit through UnitsManager and sets SelectedUnit,
' whose name shows as the combo's NullText. Picking a unit node while the tree is open sets
' SelectedUnit, and WritePropertyValue writes that unit's Id back.
Imports System.ComponentModel
Imports Braretix.Gpl.Model
Imports Braretix.Network.Win
Imports Braretix.Network.Data.Units
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Win.UltraWinTree

Namespace UIPlatforms.ShortStack
Partial Public Class ShortStackUnitPropertyEditor
    Inherits Braretix.Network.Win.PropertyEditor

    'Datas
    Private WithEvents m_UltraComboEditor As UltraComboEditor
    Private m_Label As Label
    ''' <summary>
    ''' Applied to both the combo and the drop-down tree, so the tree opens exactly as wide as the
    ''' editor.
    ''' </summary>
    Private m_EditingControlWidth As Integer = 200
    ''' <summary>
    ''' Starts as a new Unit, so SelectedUnit is not Nothing before any property value has been
    ''' loaded.
    ''' </summary>
    Private m_SelectedUnit As New Unit
    Private WithEvents m_UnitTreeView As UltraTree
    ''' <summary>
    ''' Hosts m_UnitTreeView as its drop-down control, and is opened only from code in the combo's
    ''' MouseDown handler.
    ''' </summary>
    Private WithEvents m_UnitDropDownButton As DropDownEditorButton
    Private m_UnitsDisplayMode As UnitNameModeDisplay = UnitNameModeDisplay.ShortName
    Private m_UnitSelectionControlHeight As Integer = 300
    ''' <summary>
    ''' Matched case-insensitively against group names after splitting on semicolons.
    ''' </summary>
    Private m_RestrictedGroups As String = String.Empty
    ''' <summary>
    ''' A unit stays visible while its Id is less than or equal to this value, so with 255 an Id of
    ''' 255 is shown and 256 is hidden.
    ''' </summary>
    Private m_MaximumUnitIdValue As Integer = 255

#Region "Construction"

#End Region

    <Description("Specifies the width of the editing control.")>
    <DefaultValue(200)>
    <DCCategory("Braretix")>
    Public Property EditingControlWidth As Integer
        Get
            Return m_EditingControlWidth
        End Get
        Set(ByVal value As Integer)
            ' The width is read only while the controls are built, so the combo is rebuilt to
            ' apply it; label mode needs no rebuild because the label autosizes.
            m_EditingControlWidth = value
            If DisplayMode = PropertyEditorDisplayMode.Standard OrElse DisplayMode = PropertyEditorDisplayMode.Readonly Then
                BuildControl()
            End If
        End Set
    End Property

    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property SelectedUnit As Unit
        Get
            Return m_SelectedUnit
        End Get
        Set(value As Unit)
            m_SelectedUnit = value
            ' The combo never gets list items, so the chosen unit's name is shown through its
            ' NullText.
            UpdateTextEditorName()
        End Set
    End Property

    <DCCategory("Braretix")>
    <DCDescription("Specifies the display format of the unit")>
    Public Property UnitsDisplayMode As UnitNameModeDisplay
        Get
            Return m_UnitsDisplayMode
        End Get
        Set(value As UnitNameModeDisplay)
            ' Only affects node texts and NullText the next time the tree is built or SelectedUnit
            ' is set; existing nodes are not relabelled here.
            m_UnitsDisplayMode = value
        End Set
    End Property

    <DCCategory("Braretix")>
    <DCDescription("Specifies the height of the unit control displayed")>
    <DefaultValue(300)>
    Public Property UnitSelectionControlHeight As Integer
        Get
            Return m_UnitSelectionControlHeight
        End Get
        Set(value As Integer)
            ' Read only when the tree is built, so a change shows after the next BuildControl.
            m_UnitSelectionControlHeight = value
        End Set
    End Property

    <DCCategory("Braretix")>
    <DCDescription("Specifies a list of groups available for selection, separated by semicolons. An empty string means all groups.")>
    <DefaultValue("")>
    Public Property RestrictedGroups As String
        Get
            Return m_RestrictedGroups
        End Get
        Set(value As String)
            ' Read only when the tree is built; an already built tree keeps its current groups.
            m_RestrictedGroups = value
        End Set
    End Property

    <DCCategory("Braretix")>
    <DCDescription("The maximum value of a unit ID. Used to filter out units which the ID cannot fit on a certain amount of bytes.")>
    <DefaultValue(255)>
    Public Property MaximumUnitIdValue As Integer
        Get
            Return m_MaximumUnitIdValue
        End Get
        Set(value As Integer)
            m_MaximumUnitIdValue = value
            ' Nothing starts the walk at the tree's root nodes, re-applying the Id limit without
            ' rebuilding the tree.
            RefreshNodesVisibility(Nothing)
        End Set
    End Property

    Private Sub ShortStackUnitPropertyEditor_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' At run time the controls are built through ChangeDisplayMode or lazily in
        ' LoadPropertyValue, so here they are only built for the designer.
        If DesignMode = True Then
            'Build
            BuildControl()
            'Call the customizable window method to give further distribution specific customizations
            Braretix.[Shared].Runtime.CustomizablePropertyManager.InvokeMethod("Window", Me)
        End If
    End Sub

    ''' <summary>
    ''' A click anywhere on the combo toggles the tree, because the editor button itself is hidden
    ''' and cannot be clicked.
    ''' </summary>
    Private Sub UltraComboEditor_MouseDown(sender As Object, e As MouseEventArgs) Handles m_UltraComboEditor.MouseDown
        'Handle the drop down close if opened
        If m_UnitDropDownButton.IsDroppedDown Then
            m_UltraComboEditor.CloseEditorButtonDropDowns()
        ElseIf Not m_UltraComboEditor.ReadOnly Then
            m_UnitDropDownButton.DropDown()
        End If
    End Sub

    Protected Sub BeforeEditorButtonDropDown(sender As System.Object, e As Infragistics.Win.UltraWinEditors.BeforeEditorButtonDropDownEventArgs) Handles m_UltraComboEditor.BeforeEditorButtonDropDown
        'Update the size of the tree control according to the size of the combo. 
        m_UnitTreeView.Width = EditingControlWidth
        ' An already selected node of the current unit is just scrolled to. Otherwise the node for
        ' the current unit is selected and scrolled to.
        If m_UnitTreeView.SelectedNodes.Count > 0 AndAlso m_UnitTreeView.SelectedNodes.Item(0).Tag Is m_SelectedUnit Then
            m_UnitTreeView.SelectedNodes.Item(0).BringIntoView()
        Else
            If m_SelectedUnit IsNot Nothing Then
                ' Selecting the node from code here happens before the drop-down opens, so the
                ' AfterSelect handler ignores it and nothing is written.
                BringUnitInView(m_SelectedUnit)
            End If
        End If

    End Sub

    Protected Sub BeforeDropDown(sender As System.Object, e As System.ComponentModel.CancelEventArgs) Handles m_UltraComboEditor.BeforeDropDown
        ' Cancels the combo's own item list, so the unit tree under the editor button is the only
        ' list that opens.
        e.Cancel = True
    End Sub

    Private Sub UltraTreeView_AfterSelect(ByVal sender As Object, ByVal e As SelectEventArgs) Handles m_UnitTreeView.AfterSelect
        ' Only selections made while the tree is open change the unit, so selections made from
        ' code while it is closed are ignored.
        If m_UnitDropDownButton.IsDroppedDown = True Then
            Dim CurrentNode As UltraTreeNode
            CurrentNode = e.NewSelections.Item(0)
            If CurrentNode IsNot Nothing Then
                ' Group nodes carry a UnitGroup tag, so clicking a group leaves the tree open and
                ' writes nothing.
                If TypeOf (CurrentNode.Tag) Is Unit Then
                    SelectedUnit = CType(CurrentNode.Tag, Unit)
                    ' SelectedUnit must be set first, because WritePropertyValue writes the Id of
                    ' m_SelectedUnit.
                    WritePropertyValue()
                    m_UltraComboEditor.CloseEditorButtonDropDowns()
                End If
            End If
        End If
    End Sub

    Private Sub UnitTreeView_KeyDown(sender As Object, e As KeyEventArgs) Handles m_UnitTreeView.KeyDown
        If e.KeyCode = Keys.Escape AndAlso m_UnitDropDownButton.IsDroppedDown = True Then
            m_UltraComboEditor.CloseEditorButtonDropDowns()
        End If
    End Sub

    Protected Overrides Sub ChangeDisplayMode()
        BuildControl()
    End Sub

    ''' <summary>
    ''' Label mode leaves the combo, tree and editor button fields cleared, so callers must check
    ''' DisplayMode before using them.
    ''' </summary>
    Private Sub BuildControl()
        'we remove everything
        Me.DisposeContainerControls()
        ' Clearing the fields lets LoadPropertyValue tell from Nothing whether controls still have
        ' to be built.
        m_UltraComboEditor = Nothing
        m_Label = Nothing
        m_UnitTreeView = Nothing

        'we (re)create the controls depending on the display mode
        Select Case DisplayMode
            Case PropertyEditorDisplayMode.Standard, PropertyEditorDisplayMode.Readonly
                Me.BuildUltraComboEditor()
            Case PropertyEditorDisplayMode.Label
                Me.BuildLabel()
        End Select

        'manage the extra controls (positioning, etc.)
        Me.AddExtraControlsToLayout()
    End Sub

    Private Sub BuildUltraComboEditor()
        'Instanciate the combobox
        m_UltraComboEditor = New UltraComboEditor
        ' The child shares this editor's Site, which ties it to the same designer container.
        m_UltraComboEditor.Site = Me.Site
        m_UltraComboEditor.Anchor = System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Top

        'Set the readonly status
        m_UltraComboEditor.ReadOnly = (Me.DisplayMode = PropertyEditorDisplayMode.Readonly)
        m_UltraComboEditor.TabIndex = 1

        'Set the back color depending on the state
        m_UltraComboEditor.Appearance.BackColor = Color.White

        ''Set the edit style to dropdown list 
        m_UltraComboEditor.DropDownStyle = DropDownStyle.DropDownList
        m_UltraComboEditor.DropDownButtonDisplayStyle = ButtonDisplayStyle.Always

        'Size and Locate the box
        m_UltraComboEditor.Left = 0
        ' Centers the combo vertically, e.g. a 30 pixel container and a 22 pixel combo give Top =
        ' 4.
        m_UltraComboEditor.Top = CInt((Me.ControlContainer.Height - m_UltraComboEditor.Height) / 2)
        m_UltraComboEditor.Width = EditingControlWidth

        'Instanciate the tree view
        m_UnitTreeView = New UltraTree
        m_UnitTreeView.ScrollBounds = Infragistics.Win.UltraWinTree.ScrollBounds.ScrollToLastItem
        ' The tree must be filled before BuildUltraDropDownButton attaches it as the button's
        ' drop-down control.
        Me.BuildUltraTreeView()

        'Instanciate the dropdown button
        Me.BuildUltraDropDownButton()

        'add the control 
        Me.ControlContainer.Controls.Add(m_UltraComboEditor)
    End Sub

    Private Sub BuildLabel()
        'Instanciate the label
        m_Label = New Label
        m_Label.Site = Me.Site
        m_Label.AutoSize = True
        m_Label.Anchor = System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Top
        m_Label.TextAlign = ContentAlignment.MiddleLeft
        m_Label.Text = "Label"
        m_Label.TabIndex = 1

        'add the control 
        Me.ControlContainer.Controls.Add(m_Label)
        'Size and Locate the box
        m_Label.Left = 0
        m_Label.Top = CInt((Me.ControlContainer.Height - m_Label.Height) / 2)

    End Sub

    Private Sub BuildUltraTreeView()
        Dim Group As UnitGroup
        Dim Unit As Unit
        Dim UnitGroupTreeNode, UnitTreeNode As UltraTreeNode

        m_UnitTreeView.BeginUpdate()

        'Check which group are restricted. 
        Dim GroupNamesList As New List(Of String)
        ' For example "Length;Mass;" yields {"length", "mass"}; empty entries are dropped, so an
        ' empty string gives an empty list and every group is kept.
        GroupNamesList.AddRange(m_RestrictedGroups.ToLower.Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries))

        'Populate the tree with the groups
        For Each Group In UnitsManager.Groups

            'Keep the Group node only if there is no group specified or the group name is within the list of the group names
            If GroupNamesList.Count <= 0 OrElse GroupNamesList.Contains(Group.Name.ToLower) = True Then

                'Add the group first
                UnitGroupTreeNode = New UltraTreeNode
                UnitGroupTreeNode.Tag = Group
                UnitGroupTreeNode.Text = Group.Name
                UnitGroupTreeNode.LeftImages.Add(GplApplication.GetApplicationImage("Folder"))

                'then add all unit
                For Each Unit In Group.Units
                    'Add the node
                    UnitTreeNode = New UltraTreeNode
                    UnitTreeNode.Tag = Unit
                    ' The Id string becomes the node key that BringUnitInView later looks up with
                    ' GetNodeByKey.
                    UnitTreeNode.Key = Unit.Id.ToString
                    UnitGroupTreeNode.Nodes.Add(UnitTreeNode)

                    'Display the name or the short name according to the preferences
                    If m_UnitsDisplayMode = UnitNameModeDisplay.FullName Then
                        UnitTreeNode.Text = CType(UnitTreeNode.Tag, Unit).Name

                    ElseIf m_UnitsDisplayMode = UnitNameModeDisplay.ShortName Then
                        UnitTreeNode.Text = CType(UnitTreeNode.Tag, Unit).ShortName
                    End If

                    'Set the node selectable depending on the maximum Unit ID value
                    UnitTreeNode.Visible = Not Unit.Id > m_MaximumUnitIdValue
                Next

                'Add the group to the view
                m_UnitTreeView.Nodes.Add(UnitGroupTreeNode)

                ' A group whose every unit is above the Id limit is hidden, so no empty folder
                ' appears.
                If Not UnitGroupTreeNode.HasVisibleNodes Then
                    UnitGroupTreeNode.Visible = False
                End If
            End If

        Next

        'Set the height and display style
        m_UnitTreeView.Height = UnitSelectionControlHeight
        ' Sorting is set on the tree's Override, so it covers every level, groups and units alike.
        m_UnitTreeView.Override.Sort = SortType.Ascending
        ' Applies the current UnitsDisplayMode to every unit node once more after the tree is
        ' filled.
        Me.UpdateAllNodeName(m_UnitTreeView)

        m_UnitTreeView.EndUpdate()
    End Sub

    ''' <summary>
    ''' Walks the tree depth first: unit nodes follow the Id limit, and every other node is visible
    ''' only if at least one child stays visible.
    ''' </summary>
    Private Sub RefreshNodesVisibility(parentNode As UltraTreeNode)
        Dim childNodeList As TreeNodesCollection
        Dim childNode As UltraTreeNode
        If parentNode Is Nothing Then
            If m_UnitTreeView Is Nothing Then Return
            childNodeList = m_UnitTreeView.Nodes
        Else
            childNodeList = parentNode.Nodes
        End If

        For Each childNode In childNodeList
            If TypeOf (childNode.Tag) Is Unit Then
                childNode.Visible = Not CType(childNode.Tag, Unit).Id > m_MaximumUnitIdValue
            Else
                ' Children are refreshed first, so the HasVisibleNodes check on the next line sees
                ' their new state.
                RefreshNodesVisibility(childNode)
                childNode.Visible = childNode.HasVisibleNodes
            End If
        Next

    End Sub

    Private Sub BuildUltraDropDownButton()
        m_UnitDropDownButton = New DropDownEditorButton
        m_UnitDropDownButton.Control = m_UnitTreeView
        ' Kept hidden and disabled so it adds no visible button; DropDown is still called on it
        ' from the MouseDown handler.
        m_UnitDropDownButton.Enabled = False
        m_UnitDropDownButton.Visible = False

        m_UltraComboEditor.ButtonsRight.Add(m_UnitDropDownButton)
    End Sub

    ''' <summary>
    ''' Reads the bound value as an EngineeringUnits value and shows the matching Unit from
    ''' UnitsManager.
    ''' </summary>
    Protected Overrides Sub LoadPropertyValue()

        If BoundProperty Is Nothing Then Return
        ' Builds the controls on first load, or after a rebuild has cleared them.
        If m_UltraComboEditor Is Nothing AndAlso m_Label Is Nothing Then
            BuildControl()
        End If

        Select Case DisplayMode
            Case PropertyEditorDisplayMode.Standard, PropertyEditorDisplayMode.Readonly
                ' The editor is read-only if either the bound property or the display mode says
                ' so.
                m_UltraComboEditor.ReadOnly = (BoundProperty.IsReadOnly OrElse DisplayMode = PropertyEditorDisplayMode.Readonly)
                SelectedUnit = UnitsManager.GetUnit(CType(BoundProperty.Value, EngineeringUnits))
                m_UnitTreeView.ResetScrollable()
            Case PropertyEditorDisplayMode.Label
                ' Label mode shows the unit's ToString text and does not touch SelectedUnit.
                m_Label.Text = UnitsManager.GetUnit(CType(BoundProperty.Value, EngineeringUnits)).ToString
        End Select

        ' Runs after the value is shown, so extra controls are placed against the final control
        ' size.
        PositionExtraControls()

    End Sub

    ''' <summary>
    ''' Stores the selected unit's Id in the bound property; any exception from the assignment is
    ''' shown as an error on the combo and not rethrown.
    ''' </summary>
    Protected Overrides Sub WritePropertyValue()

        If BoundProperty Is Nothing Then Return

        Try
            Select Case DisplayMode
                Case PropertyEditorDisplayMode.Standard, PropertyEditorDisplayMode.Readonly
                    ' A pending CustomError is kept on the combo; otherwise earlier errors are
                    ' cleared before writing.
                    If String.IsNullOrEmpty(CustomError) Then
                        ClearErrorMessage(m_UltraComboEditor)
                    End If
                    BoundProperty.Value = m_SelectedUnit.Id
                ' Label mode is display only, so nothing is written.
                Case PropertyEditorDisplayMode.Label
            End Select
        Catch ex As Exception
            SetErrorMessage(m_UltraComboEditor, ex.Message)
        End Try

    End Sub

    Private Sub BringUnitInView(unitToDisplay As Unit)
        Dim unitNode As UltraTreeNode = m_UnitTreeView.GetNodeByKey(unitToDisplay.Id.ToString)
        ' A unit hidden by RestrictedGroups has no node, and then nothing is selected or scrolled.
        If unitNode Is Nothing Then Return
        unitNode.Selected = True
        ' Scrolls the node that was just selected into view so the current unit shows when the
        ' tree opens.
        m_UnitTreeView.SelectedNodes.Item(0).BringIntoView()
    End Sub

    ''' <summary>
    ''' Starts the recursive relabelling from each root node; the roots themselves are group nodes
    ''' and keep their group names.
    ''' </summary>
    Private Sub UpdateAllNodeName(parentTreeView As UltraTree)
        Dim parentNode As UltraTreeNode
        For Each parentNode In parentTreeView.Nodes
            UpdateNodeName(parentNode)
        Next

    End Sub

    ''' <summary>
    ''' Recurses through all descendants and relabels only nodes tagged with a Unit, so group texts
    ''' stay unchanged.
    ''' </summary>
    Private Sub UpdateNodeName(parentNode As UltraTreeNode)
        Dim childNode As UltraTreeNode
        For Each childNode In parentNode.Nodes
            If TypeOf (childNode.Tag) Is Unit Then
                'Display the name or the short name according to the preferences
                If m_UnitsDisplayMode = UnitNameModeDisplay.FullName Then
                    childNode.Text = CType(childNode.Tag, Unit).Name

                ElseIf m_UnitsDisplayMode = UnitNameModeDisplay.ShortName Then
                    childNode.Text = CType(childNode.Tag, Unit).ShortName
                End If
            End If
            UpdateNodeName(childNode)
        Next
    End Sub

    ''' <summary>
    ''' Any display mode other than FullName or ShortName leaves NullText unchanged.
    ''' </summary>
    Private Sub UpdateTextEditorName()
        If UnitsDisplayMode = UnitNameModeDisplay.FullName Then
            m_UltraComboEditor.NullText = m_SelectedUnit.Name

        ElseIf UnitsDisplayMode = UnitNameModeDisplay.ShortName Then
            m_UltraComboEditor.NullText = m_SelectedUnit.ShortName
        End If
    End Sub

    ''' <summary>
    ''' Returns the combo in Standard and Readonly modes, otherwise the label; in label mode the
    ''' combo is Nothing after BuildControl.
    ''' </summary>
    Public Overrides Function GetActiveControl() As System.Windows.Forms.Control
        If DisplayMode = PropertyEditorDisplayMode.Standard OrElse DisplayMode = PropertyEditorDisplayMode.Readonly Then
            Return m_UltraComboEditor
        Else
            Return m_Label
        End If
    End Function

End Class
End Namespace
