' Edits an integer property that holds a BACnet engineering unit by letting the user pick the unit
' from a tree of unit groups. In Standard and Readonly modes a combo editor shows the selected
' unit's name, and a hidden drop-down button on it hosts the tree. In Label mode a label shows the
' unit's short name instead. LoadPropertyValue reads the bound value into SelectedUnit; picking a
' unit in the tree sets SelectedUnit, and WritePropertyValue then stores its Id back. BuildControl
' must run before either method touches the controls, and RestrictedGroups and MaximumUnitIdValue
' decide which groups and units the tree shows.
Imports System.ComponentModel
Imports Braretix.Shared.Runtime
Imports Braretix.Network.Data.Units
Imports Braretix.Network.Win
Imports Braretix.Shared.Win
Imports Braretix.Gpl.Model
Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Win.UltraWinTree

Namespace UIPlatforms.Bacnet
Public Partial Class BacnetUnitPropertyEditor
    Inherits PropertyEditor


#Region " Private Variables "

    Private WithEvents m_UltraComboEditor As UltraComboEditor
    Private m_Label As Label
    Private m_EditingControlWidth As Integer = 200
    ''' <summary>
    ''' Starts as a new Unit rather than Nothing, so the getter and the drop-down handler have an
    ''' object before the first LoadPropertyValue.
    ''' </summary>
    Private m_SelectedUnit As New Unit
    Private WithEvents m_UnitTreeView As UltraTree
    ''' <summary>
    ''' Hosts m_UnitTreeView as its drop-down content and is opened only from code in the MouseDown
    ''' handler.
    ''' </summary>
    Private WithEvents m_UnitDropDownButton As DropDownEditorButton
    Private m_UnitsDisplayMode As UnitNameModeDisplay = UnitNameModeDisplay.ShortName
    Private m_UnitSelectionControlHeight As Integer = 300
    ''' <summary>
    ''' Semicolon-separated group names, compared case-insensitively when the tree is built; an
    ''' empty list of names admits every group.
    ''' </summary>
    Private m_RestrictedGroups As String = String.Empty
    ''' <summary>
    ''' Units whose Id exceeds this limit are hidden. With the default of 255, a unit with Id 255
    ''' stays visible and one with Id 256 is hidden.
    ''' </summary>
    Private m_MaximumUnitIdValue As Integer = Byte.MaxValue

#End Region

#Region " Properties "
    ''' <summary>
    ''' Specifies the width of the editing control.
    ''' </summary>
    ''' <remarks></remarks>
    <Description("Specifies the width of the editing control.")> _
    <DefaultValue(200)> _
    <DCCategory("Braretix")> _
    Public Property EditingControlWidth() As Integer
        Get
            Return m_EditingControlWidth
        End Get
        Set(ByVal Value As Integer)
            m_EditingControlWidth = Value

            ' Only the combo modes use this width, so the controls are rebuilt only in those modes
            ' and Label mode keeps its label.
            If DisplayMode = PropertyEditorDisplayMode.Standard OrElse DisplayMode = PropertyEditorDisplayMode.Readonly Then
                BuildControl()
            End If
        End Set
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property SelectedUnit() As Unit
        Get
            Return m_SelectedUnit
        End Get
        Set(ByVal Value As Unit)
            m_SelectedUnit = Value
            ' The name appears through the combo's NullText, so m_UltraComboEditor must already
            ' exist when this setter runs.
            UpdateTextEditorName()
        End Set
    End Property

    ''' <summary>
    ''' Specifies the display format of the unit
    ''' </summary>
    ''' <remarks></remarks>
    <DCCategory("Braretix")> _
    <DCDescription("Specifies the display format of the unit")> _
    Public Property UnitsDisplayMode() As UnitNameModeDisplay
        Get
            Return m_UnitsDisplayMode
        End Get
        Set(ByVal value As UnitNameModeDisplay)
            ' The value is only stored here. The tree uses it on its next build, and the combo
            ' text uses it the next time SelectedUnit is assigned.
            m_UnitsDisplayMode = value
        End Set
    End Property

    ''' <summary>
    ''' Specifies the height of the unit control displayed
    ''' </summary>
    ''' <remarks></remarks>
    <DCCategory("Braretix")> _
    <DCDescription("Specifies the height of the unit control displayed")> _
    <DefaultValue(300)> _
    Public Property UnitSelectionControlHeight() As Integer
        Get
            Return m_UnitSelectionControlHeight
        End Get
        Set(ByVal value As Integer)
            ' Applied to the tree height the next time the tree is built.
            m_UnitSelectionControlHeight = value
        End Set
    End Property

    ''' <summary>
    ''' Specifies a list of groups available for selection, separated by semicolons. An empty string means all groups.
    ''' </summary>
    ''' <remarks></remarks>
    <DCCategory("Braretix")> _
    <DCDescription("Specifies a list of groups available for selection, separated by semicolons. An empty string means all groups.")> _
    <DefaultValue("")> _
    Public Property RestrictedGroups() As String
        Get
            Return m_RestrictedGroups
        End Get
        Set(ByVal value As String)
            ' Read only by BuildUltraTreeView, so a change takes effect on the next BuildControl.
            m_RestrictedGroups = value
        End Set
    End Property

    ''' <summary>
    ''' The maximum value of a unit ID. Used to filter out units which the ID cannot fit on a certain amount of bytes.
    ''' </summary>
    ''' <remarks></remarks>
    <DCCategory("Braretix")> _
    <DCDescription("The maximum value of a unit ID. Used to filter out units which the ID cannot fit on a certain amount of bytes.")> _
    <DefaultValue(255)> _
    Public Property MaximumUnitIdValue() As Integer
        Get
            Return m_MaximumUnitIdValue
        End Get
        Set(ByVal value As Integer)
            m_MaximumUnitIdValue = value
            ' Passing Nothing starts from the root nodes and updates an existing tree without
            ' rebuilding it; if no tree exists yet, the call returns at once.
            RefreshNodesVisibility(Nothing)
        End Set
    End Property

#End Region

#Region " Event Handlers "

    Private Sub BacnetUnitPropertyEditor_Load(ByVal sender As Object, ByVal e As EventArgs) _
        Handles MyBase.Load
        ' Outside the designer, the control is built lazily by LoadPropertyValue or
        ' ChangeDisplayMode instead.
        If DesignMode Then
            BuildControl()
            CustomizablePropertyManager.InvokeMethod("Window", Me)
        End If
    End Sub

    Private Sub UltraComboEditor_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) _
        Handles m_UltraComboEditor.MouseDown
        ' A click toggles the tree: an open drop-down closes, and a closed one opens unless the
        ' editor is read-only. A read-only editor can therefore still close an open tree.
        If m_UnitDropDownButton.IsDroppedDown Then
            m_UltraComboEditor.CloseEditorButtonDropDowns()
        ElseIf Not m_UltraComboEditor.ReadOnly Then
            m_UnitDropDownButton.DropDown()
        End If
    End Sub

    Protected Sub BeforeEditorButtonDropDown(ByVal sender As Object, _
                                             ByVal e As Infragistics.Win.UltraWinEditors.BeforeEditorButtonDropDownEventArgs) _
        Handles m_UltraComboEditor.BeforeEditorButtonDropDown
        ' Reapplied on each opening so that a changed EditingControlWidth also resizes the tree.
        m_UnitTreeView.Width = EditingControlWidth

        ' An existing selection of the current unit is reused; otherwise the bound unit is looked
        ' up by the ID key set when the tree was built.
        If m_UnitTreeView.SelectedNodes.Count > 0 AndAlso _
            m_UnitTreeView.SelectedNodes(0).Tag Is m_SelectedUnit Then
            m_UnitTreeView.SelectedNodes(0).BringIntoView()
        ElseIf m_SelectedUnit IsNot Nothing Then
            BringUnitInView(m_SelectedUnit)
        End If
    End Sub

    Protected Sub BeforeDropDown(ByVal sender As System.Object, _
                                 ByVal e As System.ComponentModel.CancelEventArgs) _
        Handles m_UltraComboEditor.BeforeDropDown
        ' Always cancels the combo's own item list, which is never filled; the unit tree opens
        ' only through m_UnitDropDownButton.
        e.Cancel = True
    End Sub

    Private Sub UltraTreeView_AfterSelect(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinTree.SelectEventArgs) Handles m_UnitTreeView.AfterSelect
        ' The check means a selection made while the tree is closed does not write the property.
        If m_UnitDropDownButton.IsDroppedDown Then
            Dim selectedNode As UltraTreeNode = e.NewSelections(0)
            If selectedNode IsNot Nothing AndAlso _
                TypeOf (selectedNode.Tag) Is Unit Then
                SelectedUnit = selectedNode.Tag
                ' SelectedUnit is assigned first so that WritePropertyValue sends the new Id, and
                ' the tree closes only after the write.
                WritePropertyValue()
                m_UltraComboEditor.CloseEditorButtonDropDowns()
            End If
        End If
    End Sub

    Private Sub UnitTreeView_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles m_UnitTreeView.KeyDown
        If e.KeyCode = Keys.Escape Then
            If m_UnitDropDownButton.IsDroppedDown Then
                m_UltraComboEditor.CloseEditorButtonDropDowns()
            End If
        End If
    End Sub

#End Region

#Region " Methods "

    Protected Overrides Sub ChangeDisplayMode()
        ' Every display-mode change discards the current controls and builds the ones the new mode
        ' needs.
        BuildControl()
    End Sub

    Private Overloads Sub BuildControl()
        ' Disposing the old controls and clearing the fields lets LoadPropertyValue's Nothing
        ' checks reflect what the current mode built. A mode other than these three leaves both
        ' fields Nothing.
        DisposeContainerControls()
        m_UltraComboEditor = Nothing
        m_Label = Nothing
        m_UnitTreeView = Nothing

        Select Case DisplayMode
            Case PropertyEditorDisplayMode.Standard, PropertyEditorDisplayMode.Readonly
                BuildUltraComboEditor()
            Case PropertyEditorDisplayMode.Label
                BuildLabel()
        End Select

        AddExtraControlsToLayout()
    End Sub

    Private Sub BuildUltraComboEditor()
        m_UltraComboEditor = New UltraComboEditor
        m_UltraComboEditor.Site = Site
        m_UltraComboEditor.Anchor = AnchorStyles.Left Or AnchorStyles.Top
        ' This is the starting state; LoadPropertyValue also makes the editor read-only when the
        ' bound property itself is read-only.
        m_UltraComboEditor.ReadOnly = DisplayMode = PropertyEditorDisplayMode.Readonly
        m_UltraComboEditor.TabIndex = 1
        m_UltraComboEditor.Appearance.BackColor = Color.White
        m_UltraComboEditor.DropDownStyle = Infragistics.Win.DropDownStyle.DropDown
        m_UltraComboEditor.DropDownButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.OnMouseEnter
        m_UltraComboEditor.Left = 0
        ' Centers the editor vertically. The "/" operator yields a Double that is converted to the
        ' Integer Top, so a container height of 25 and an editor height of 21 give 2.
        m_UltraComboEditor.Top = (ControlContainer.Height - m_UltraComboEditor.Height) / 2
        m_UltraComboEditor.Width = EditingControlWidth

        ' The tree must exist before BuildUltraDropDownButton runs, because that method assigns it
        ' as the button's drop-down control.
        m_UnitTreeView = New UltraTree
        m_UnitTreeView.ScrollBounds = Infragistics.Win.UltraWinTree.ScrollBounds.ScrollToLastItem
        BuildUltraTreeView()
        BuildUltraDropDownButton()
        ControlContainer.Controls.Add(m_UltraComboEditor)
    End Sub

    Private Sub BuildLabel()
        m_Label = New Label
        m_Label.Site = Site
        m_Label.AutoSize = True
        m_Label.Anchor = AnchorStyles.Left Or AnchorStyles.Top
        m_Label.TextAlign = ContentAlignment.MiddleLeft
        ' Placeholder text; LoadPropertyValue replaces it with the bound unit's short name.
        m_Label.Text = "Label"
        m_Label.TabIndex = 1
        ControlContainer.Controls.Add(m_Label)

        m_Label.Left = 0
        ' Centered vertically in the same way as the combo editor.
        m_Label.Top = (ControlContainer.Height - m_Label.Height) / 2
    End Sub

    Private Sub BuildUltraTreeView()
        m_UnitTreeView.BeginUpdate()

        Dim allowedGroups As New List(Of String)
        ' For example, "Temperature;;Pressure" yields "temperature" and "pressure" with the empty
        ' entry dropped. Spaces are not trimmed, so " Pressure" would not match a group named
        ' Pressure.
        allowedGroups.AddRange(RestrictedGroups.ToLower.Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries))

        ' Adding all the groups in UltraTree
        For Each currentUnitGroup As UnitGroup In UnitsManager.Groups

            ' An empty list admits every group; otherwise both sides are lowercased, so "PRESSURE"
            ' matches a group named Pressure.
            If allowedGroups.Count <= 0 OrElse allowedGroups.Contains(currentUnitGroup.Name.ToLower()) Then
                Dim groupNode As New UltraTreeNode()
                groupNode.tag = currentUnitGroup
                groupNode.Text = currentUnitGroup.Name
                groupNode.LeftImages.Add(GplApplication.GetApplicationImage("Folder"))

                For Each currentUnit As Unit In currentUnitGroup.Units
                    Dim currentUnitNode As UltraTreeNode = New UltraTreeNode()
                    currentUnitNode.Tag = currentUnit
                    ' BringUnitInView finds a unit's node by looking up this Id string.
                    currentUnitNode.Key = currentUnit.Id.ToString
                    groupNode.Nodes.Add(currentUnitNode)

                    Select Case m_UnitsDisplayMode
                        Case UnitNameModeDisplay.FullName
                            currentUnitNode.Text = DirectCast(currentUnitNode.Tag, Unit).Name
                        Case UnitNameModeDisplay.ShortName
                            currentUnitNode.Text = DirectCast(currentUnitNode.Tag, Unit).ShortName
                    End Select
                    ' Units over the limit are hidden rather than left out, so
                    ' RefreshNodesVisibility can show them again if the limit is raised.
                    currentUnitNode.Visible = currentUnit.Id <= m_MaximumUnitIdValue
                Next

                m_UnitTreeView.Nodes.Add(groupNode)
                ' A group is hidden when it has no units or when all its units exceed the ID
                ' limit.
                If Not groupNode.HasVisibleNodes Then
                    groupNode.Visible = False
                End If
            End If
        Next

        m_UnitTreeView.Height = UnitSelectionControlHeight

        ' With no sorting, groups and units keep the order in which UnitsManager lists them.
        m_UnitTreeView.Override.Sort = SortType.None
        ' Reapplies the unit names below the root nodes; the group nodes keep their group names.
        UpdateAllNodeName(m_UnitTreeView)

        m_UnitTreeView.EndUpdate()
    End Sub

    ''' <summary>
    ''' Recurses through the tree. Each unit node is shown only when its Id is within the limit, and
    ''' every other node is refreshed after its children so that it stays visible only if at least
    ''' one child does.
    ''' </summary>
    Private Sub RefreshNodesVisibility(ByVal parentNode As UltraTreeNode)
        Dim nodeEnumerator As Infragistics.Win.UltraWinTree.NodeEnumerator

        If parentNode Is Nothing Then
            If m_UnitTreeView Is Nothing Then
                Return
            End If
            nodeEnumerator = m_UnitTreeView.Nodes.GetEnumerator
        Else
            nodeEnumerator = parentNode.Nodes.GetEnumerator
        End If

        While nodeEnumerator.MoveNext
            Dim currentNode As UltraTreeNode = nodeEnumerator.Current
            If TypeOf currentNode.Tag Is Unit Then
                currentNode.Visible = CType(currentNode.Tag, Unit).Id <= m_MaximumUnitIdValue
            Else
                RefreshNodesVisibility(currentNode)
                currentNode.Visible = currentNode.HasVisibleNodes
            End If
        End While
    End Sub

    Private Sub BuildUltraDropDownButton()
        m_UnitDropDownButton = New DropDownEditorButton()
        m_UnitDropDownButton.Control = m_UnitTreeView
        ' The button stays hidden and disabled so no button face is drawn; the tree still opens
        ' through its DropDown method.
        m_UnitDropDownButton.Enabled = False
        m_UnitDropDownButton.Visible = False

        m_UltraComboEditor.ButtonsRight.Add(m_UnitDropDownButton)
    End Sub

    Protected Overrides Sub LoadPropertyValue()
        If BoundProperty IsNot Nothing Then
            ' On the first load neither control exists yet, so the control for the current mode is
            ' built here.
            If m_UltraComboEditor Is Nothing AndAlso _
                m_Label Is Nothing Then
                BuildControl()
            End If

            Select Case DisplayMode
                Case PropertyEditorDisplayMode.Standard, PropertyEditorDisplayMode.Readonly
                    ' The editor is read-only if either the bound property or the display mode
                    ' requires it.
                    m_UltraComboEditor.ReadOnly = BoundProperty.IsReadOnly OrElse DisplayMode = PropertyEditorDisplayMode.Readonly

                    ' The bound value is converted to Integer, cast to EngineeringUnits and
                    ' resolved through UnitsManager. Assigning SelectedUnit then refreshes the
                    ' combo text.
                    SelectedUnit = UnitsManager.GetUnit(CType(CInt(BoundProperty.Value), EngineeringUnits))

                    ' Resets the tree's scroll state, so BeforeEditorButtonDropDown scrolls to the
                    ' selected unit again when the tree next opens.
                    m_UnitTreeView.ResetScrollable()

                Case PropertyEditorDisplayMode.Label
                    ' Label mode always shows the short name, whatever UnitsDisplayMode is set to.
                    m_Label.Text = UnitsManager.GetUnit(CType(CInt(BoundProperty.Value), EngineeringUnits)).ShortName
            End Select

            ' Extra controls are positioned only after the editor has its content for the new
            ' value.
            PositionExtraControls()
        End If
    End Sub

    Protected Overrides Sub WritePropertyValue()
        If BoundProperty IsNot Nothing Then
            Try
                Select Case DisplayMode
                    Case PropertyEditorDisplayMode.Standard, PropertyEditorDisplayMode.Readonly
                        ' A CustomError message set elsewhere is kept; the editor's own error is
                        ' cleared only when no custom error is present.
                        If String.IsNullOrEmpty(CustomError) Then
                            ClearErrorMessage(m_UltraComboEditor)
                        End If
                        ' Only the unit's Id is written; the Unit object itself stays in
                        ' m_SelectedUnit.
                        BoundProperty.Value = m_SelectedUnit.Id
                    Case PropertyEditorDisplayMode.Label
                        ' Do nothing here
                End Select
            Catch e As Exception
                ' If the bound property's setter throws, for example by rejecting the Id, the
                ' exception's message is shown as the editor's error instead of propagating.
                SetErrorMessage(m_UltraComboEditor, e.Message)
            End Try
        End If
    End Sub

    Private Sub BringUnitInView(ByVal unitToDisplay As Unit)
        ' Relies on each unit node's Key being its ID as a string. Returns without a selection
        ' when no node has that key, for example a unit whose group is not in RestrictedGroups.
        Dim unitNode As UltraTreeNode = m_UnitTreeView.GetNodeByKey(unitToDisplay.Id.ToString())
        If unitNode Is Nothing Then Return
        unitNode.Selected = True
        m_UnitTreeView.SelectedNodes(0).BringIntoView()
    End Sub

    ''' <summary>
    ''' Walks the root nodes and passes each one to UpdateNodeName, which renames only their
    ''' descendants; the root nodes themselves keep their text.
    ''' </summary>
    Private Sub UpdateAllNodeName(ByVal parentTreeView As UltraTree)
        Dim nodeEnumerator As Infragistics.Win.UltraWinTree.NodeEnumerator = parentTreeView.Nodes.GetEnumerator
        While nodeEnumerator.MoveNext
            Dim currentNode As UltraTreeNode = nodeEnumerator.Current
            UpdateNodeName(currentNode)
        End While
    End Sub

    ''' <summary>
    ''' Recurses to every depth, but only nodes tagged with a Unit are renamed; group nodes are
    ''' traversed but left unchanged.
    ''' </summary>
    Private Sub UpdateNodeName(ByVal parentNode As UltraTreeNode)
        Dim nodeEnumerator As Infragistics.Win.UltraWinTree.NodeEnumerator = parentNode.Nodes.GetEnumerator
        While nodeEnumerator.MoveNext
            Dim currentNode As UltraTreeNode = nodeEnumerator.Current
            If TypeOf currentNode.Tag Is Unit Then
                Select Case m_UnitsDisplayMode
                    Case UnitNameModeDisplay.FullName
                        currentNode.Text = DirectCast(currentNode.Tag, Unit).Name
                    Case UnitNameModeDisplay.ShortName
                        currentNode.Text = DirectCast(currentNode.Tag, Unit).ShortName
                End Select
            End If
            UpdateNodeName(currentNode)
        End While
    End Sub

    ''' <summary>
    ''' The unit name becomes the combo's NullText, which the editor displays while it holds no
    ''' value. Display modes other than these two leave that text unchanged.
    ''' </summary>
    Private Sub UpdateTextEditorName()
        If UnitsDisplayMode = UnitNameModeDisplay.FullName Then
            m_UltraComboEditor.NullText = m_SelectedUnit.Name
        ElseIf UnitsDisplayMode = UnitNameModeDisplay.ShortName Then
            m_UltraComboEditor.NullText = m_SelectedUnit.ShortName
        End If
    End Sub

    ''' <summary>
    ''' This method should return the active control.
    ''' </summary>
    Public Overrides Function GetActiveControl() As System.Windows.Forms.Control
        ' Any mode other than Standard or Readonly returns m_Label, which is Nothing unless Label
        ' mode built it.
        If DisplayMode = PropertyEditorDisplayMode.Standard OrElse DisplayMode = PropertyEditorDisplayMode.Readonly Then
            Return m_UltraComboEditor
        Else
            Return m_Label
        End If
    End Function

#End Region

End Class
End Namespace
