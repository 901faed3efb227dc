' Edits a bound property that identifies a sensor device, showing a combo editor whose drop-down
' is a tree of device groups and devices, or a plain label in label mode. BuildControl throws away
' and recreates the controls when the display mode or editor width changes, and each build fills
' the tree from the device profile manager, filtered by RestrictedGroups and Platform.
' LoadPropertyValue turns the stored value into SelectedSensor through GetDeviceInfo, and picking
' a device node in the open tree sets SelectedSensor and writes its EquipmentProfileValue back
' through WritePropertyValue. The chosen sensor is shown through the combo's NullText rather than
' its text, and the drop-down width is recomputed from the visible nodes before the tree opens and
' after it expands or collapses. Error messages are set or cleared here only while no custom error
' is present.
Imports System.ComponentModel
Imports Braretix.Shared
Imports Braretix.Network
Imports Braretix.Network.Win
Imports Braretix.Gpl.Model
Imports NLog
Imports Braretix.Shared.Runtime
Imports Infragistics.Win

Namespace UIPlatforms.ShortStack
Public Class ShortStackWirelessSensorPropertyEditor
    Inherits PropertyEditor
    Private m_Label As Label
    Private m_EditingControlWidth As Integer = 200
    ''' <summary>
    ''' Stays -1 until AdjustDropDownWidth first computes a width, which then overwrites any value
    ''' given here.
    ''' </summary>
    Private m_EditingControlDropDownWidth As Integer = -1
    Private m_SelectedSensor As Model.Configuration.Common.EnOceanDeviceInfo
    Private m_SensorSelectionControlHeight As Integer = 300
    Private m_RestrictedGroups As String = String.Empty
    ''' <summary>
    ''' Nothing means the tree is not filtered by platform at all.
    ''' </summary>
    Private m_Platform As Platforms.Platform

#Region "Properties"
    <DCCategory("Braretix"), Description("Specifies the width of the editing control."), DefaultValue(200)>
    Public Property EditingControlWidth As Integer
        Get
            Return m_EditingControlWidth
        End Get
        Set(value As Integer)
            m_EditingControlWidth = value
            ' A rebuild discards the combo editor and tree, so the new width only reaches a
            ' freshly built control; Label mode has no editor to resize.
            If Me.DisplayMode = PropertyEditorDisplayMode.Standard OrElse Me.DisplayMode = PropertyEditorDisplayMode.Readonly Then
                BuildControl()
            End If
        End Set
    End Property

    <DefaultValue(-1), DCCategory("Braretix"), Description("Specifies the width of the editing control drop dow list.")>
    Public Property EditingControlDropDownWidth As Integer
        Get
            Return m_EditingControlDropDownWidth
        End Get
        Set(value As Integer)
            ' Only stored; it reaches the tree on the next mouse click that opens the drop-down.
            m_EditingControlDropDownWidth = value
        End Set
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property SelectedSensor As Model.Configuration.Common.EnOceanDeviceInfo
        Get
            Return m_SelectedSensor
        End Get
        Set(value As Model.Configuration.Common.EnOceanDeviceInfo)
            m_SelectedSensor = value
            ' This needs the combo editor to exist, so the setter is only reached in Standard or
            ' Readonly mode after a build.
            UpdateTextEditorName()
        End Set
    End Property

    <DCCategory("Braretix"), DCDescription("Specifies the height of the sensor control displayed"), DefaultValue(300)>
    Public Property SensorSelectionControlHeight As Integer
        Get
            Return m_SensorSelectionControlHeight
        End Get
        Set(value As Integer)
            ' Read only while the tree is built, so a change shows after the next BuildControl.
            m_SensorSelectionControlHeight = value
        End Set
    End Property

    <DCCategory("Braretix"), DCDescription("Specifies a list of groups available for selection, separated by semicolons. An empty string means all groups."), DefaultValue("")>
    Public Property RestrictedGroups As String
        Get
            Return m_RestrictedGroups
        End Get
        Set(value As String)
            ' Read only while the tree is built; entries are lowercased and split on semicolons
            ' but not trimmed, so "Heating; Lights" yields " lights", which matches no group name.
            m_RestrictedGroups = value
        End Set
    End Property

    <Browsable(False)>
    Public Overrides ReadOnly Property IsInError As Boolean
        Get
            ' A hidden or disabled editor never reports an error, and its shown error is cleared
            ' as a side effect of reading this property; otherwise the base error state decides.
            If Not ProgrammerVisible OrElse Not Enabled Then
                Me.ClearErrorMessage(Me.m_UltraComboEditor)
                Return False
            End If

            Return GetErrorState()
        End Get
    End Property

    Public Property Platform As Platforms.Platform
        Get
            Return m_Platform
        End Get
        Set(ByVal value As Platforms.Platform)
            ' Like RestrictedGroups, this only filters the tree when it is next built.
            m_Platform = value
        End Set
    End Property

#End Region

#Region "Methods"
    Private Sub ShortStackSensorPropertyEditor_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' At run time the controls are built instead by ChangeDisplayMode or lazily by
        ' LoadPropertyValue.
        If DesignMode Then
            BuildControl()
        End If
    End Sub

    Private Sub UltraComboEditor_MouseDown(sender As Object, e As MouseEventArgs) Handles m_UltraComboEditor.MouseDown
        ' A click on the editor toggles the tree: it closes an open drop-down, and otherwise opens
        ' the hidden button's drop-down by code, since that button is never shown to be clicked.
        If m_SensorDropDownButton.IsDroppedDown Then
            m_UltraComboEditor.CloseEditorButtonDropDowns()
        ElseIf Not m_UltraComboEditor.ReadOnly Then
            ' We need to set back the width of the drop dow list
            m_SensorTreeView.Width = EditingControlDropDownWidth
            ' Reopen the drop down list
            m_SensorDropDownButton.DropDown()
        End If
    End Sub

    ''' <summary>
    ''' Runs before the tree opens; the sensor is selected while the drop-down is still closed, so
    ''' UltraTreeView_AfterSelect ignores that selection and nothing is written back.
    ''' </summary>
    Protected Sub BeforeEditorButtonDropDown(sender As Object, e As UltraWinEditors.BeforeEditorButtonDropDownEventArgs) Handles m_UltraComboEditor.BeforeEditorButtonDropDown
        AdjustDropDownWidth()

        If m_SelectedSensor IsNot Nothing Then
            BringSensorInView(m_SelectedSensor)
        End If
    End Sub

    Protected Sub BeforeDropDown(sender As Object, e As CancelEventArgs) Handles m_UltraComboEditor.BeforeDropDown
        ' Cancelling keeps the editor's own list from opening, so only the tree drop-down is ever
        ' shown.
        e.Cancel = True
        AdjustDropDownWidth()
    End Sub

    ''' <summary>
    ''' Expanding or collapsing changes which nodes are visible, so the widest row and the drop-down
    ''' width must be recomputed.
    ''' </summary>
    Private Sub m_SensorTreeView_AfterCollapse(sender As Object, e As UltraWinTree.NodeEventArgs) Handles m_SensorTreeView.AfterExpand, m_SensorTreeView.AfterCollapse
        AdjustDropDownWidth()
    End Sub

    Private Sub UltraTreeView_AfterSelect(sender As Object, e As UltraWinTree.SelectEventArgs) Handles m_SensorTreeView.AfterSelect
        ' Ignoring selections while closed stops BringSensorInView from writing the property just
        ' by opening the tree.
        If m_SensorDropDownButton.IsDroppedDown Then
            Dim lNode As UltraWinTree.UltraTreeNode = e.NewSelections(0)

            ' Group nodes carry group info in their tag, so clicking a group leaves the drop-down
            ' open and changes nothing.
            If lNode IsNot Nothing AndAlso TypeOf lNode.Tag Is Model.Configuration.Common.EnOceanDeviceInfo Then
                m_UltraComboEditor.CloseEditorButtonDropDowns()
                ' The setter updates the shown text first, and WritePropertyValue then stores the
                ' sensor's EquipmentProfileValue in the bound property.
                Me.SelectedSensor = lNode.Tag
                WritePropertyValue()
            End If
        End If
    End Sub

    Private Sub SensorTreeView_KeyDown(sender As Object, e As KeyEventArgs) Handles m_SensorTreeView.KeyDown
        If e.KeyCode = Keys.Escape Then
            If m_SensorDropDownButton.IsDroppedDown Then
                m_UltraComboEditor.CloseEditorButtonDropDowns()
            End If
        End If
    End Sub

    Protected Overrides Sub ChangeDisplayMode()
        BuildControl()
    End Sub

    Private Sub BuildControl()
        ' The references are cleared after disposal so LoadPropertyValue sees no control and
        ' rebuilds; modes other than the three handled build nothing.
        DisposeContainerControls()
        m_UltraComboEditor = Nothing
        m_Label = Nothing
        m_SensorTreeView = Nothing

        Select Case DisplayMode
            Case PropertyEditorDisplayMode.Readonly, PropertyEditorDisplayMode.Standard
                BuildUltraComboEditor()
            Case PropertyEditorDisplayMode.Label
                BuildLabel()
        End Select

        Me.AddExtraControlsToLayout()
    End Sub

    Private Sub BuildUltraComboEditor()
        m_UltraComboEditor = New Infragistics.Win.UltraWinEditors.UltraComboEditor()
        m_UltraComboEditor.Site = Me.Site
        m_UltraComboEditor.Anchor = AnchorStyles.Left Or AnchorStyles.Top
        m_UltraComboEditor.ReadOnly = DisplayMode = PropertyEditorDisplayMode.Readonly
        m_UltraComboEditor.TabIndex = 1
        m_UltraComboEditor.Appearance.BackColor = Color.White
        m_UltraComboEditor.DropDownStyle = Infragistics.Win.DropDownStyle.DropDown
        m_UltraComboEditor.DropDownButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.OnMouseEnter
        m_UltraComboEditor.Left = 0
        ' Centres the editor vertically: a container 31 high and an editor 20 high give 11 / 2 =
        ' 5.5, which CInt rounds to the even value 6.
        m_UltraComboEditor.Top = CInt((Me.ControlContainer.Height - m_UltraComboEditor.Height) / 2)
        m_UltraComboEditor.Width = EditingControlWidth

        'Create the ~tree
        m_SensorTreeView = New Infragistics.Win.UltraWinTree.UltraTree()
        m_SensorTreeView.ScrollBounds = Infragistics.Win.UltraWinTree.ScrollBounds.ScrollToFill
        BuildUltraTreeView()
        BuildUltraDropDownButton()

        Me.ControlContainer.Controls.Add(m_UltraComboEditor)
        CustomizablePropertyManager.InvokeMethod("Tree", m_SensorTreeView)
    End Sub

    Private Sub BuildLabel()
        m_Label = New Label
        m_Label.Site = Me.Site
        m_Label.AutoSize = True
        m_Label.Anchor = AnchorStyles.Left Or AnchorStyles.Top
        m_Label.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        ' Placeholder text only; LoadPropertyValue replaces it with the sensor name or "No
        ' sensor".
        m_Label.Text = "Label"
        m_Label.TabIndex = 1
        Me.ControlContainer.Controls.Add(m_Label)
        m_Label.Left = 0
        m_Label.Top = CInt((Me.ControlContainer.Height - m_Label.Height) / 2)
    End Sub

    Private Sub BuildUltraTreeView()
        'Create Sensor Selection TreeView
        m_SensorTreeView.BeginUpdate()

        'List of groups to use 1 per row
        Dim lRestrictedGroupsLower As New List(Of String)
        ' For example "Heating;;Lights" becomes "heating" and "lights"; an empty setting gives an
        ' empty list, which AddGroupsToTree treats as showing every group.
        lRestrictedGroupsLower.AddRange(m_RestrictedGroups.ToLower().Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries))

        AddGroupsToTree(Nothing, Model.Configuration.Common.EnOceanDeviceProfileManager.DeviceInfo.Groups, lRestrictedGroupsLower)
        ' Devices at the top level are not group-filtered, only filtered by platform.
        AddSensorsToTree(Nothing, Model.Configuration.Common.EnOceanDeviceProfileManager.DeviceInfo.Devices)

        m_SensorTreeView.Height = SensorSelectionControlHeight
        ' Sorting is set after the nodes are added, so the insertion order of groups and devices
        ' does not matter.
        m_SensorTreeView.Override.Sort = Infragistics.Win.UltraWinTree.SortType.Ascending
        m_SensorTreeView.EndUpdate()
    End Sub

    Private Sub AddGroupsToTree(parentTreeNode As UltraWinTree.UltraTreeNode, groups As List(Of Model.Configuration.Common.EnOceanDeviceGroupInfo), retrictedGroups As List(Of String))
        For Each groupInfo As Model.Configuration.Common.EnOceanDeviceGroupInfo In groups
            ' Applies at every depth with the same list, so a subgroup shows only if its own name
            ' is listed, and an excluded group hides its whole subtree.
            If retrictedGroups IsNot Nothing AndAlso retrictedGroups.Count > 0 AndAlso Not retrictedGroups.Contains(groupInfo.Name.ToLower()) Then
                'Only show groups from the list
                Continue For
            End If

            ' Create a new tree node
            Dim mainNode As New UltraWinTree.UltraTreeNode()
            mainNode.Tag = groupInfo
            mainNode.Text = groupInfo.Name
            mainNode.LeftImages.Add(GplApplication.GetApplicationImage("Folder"))

            ' Children are filled before this node is attached to its parent, building each
            ' subtree bottom-up.
            AddGroupsToTree(mainNode, groupInfo.Groups, retrictedGroups)
            AddSensorsToTree(mainNode, groupInfo.Devices)

            If parentTreeNode Is Nothing Then
                m_SensorTreeView.Nodes.Add(mainNode)
            Else
                parentTreeNode.Nodes.Add(mainNode)
            End If
        Next
    End Sub

    Private Sub AddSensorsToTree(parentTreeNode As UltraWinTree.UltraTreeNode, sensors As List(Of Model.Configuration.Common.EnOceanDeviceInfo))
        For Each deviceInfo As Model.Configuration.Common.EnOceanDeviceInfo In sensors
            'Only add sensor if it supports the current platform
            If Platform Is Nothing OrElse deviceInfo.IsPlatformCompatible(Platform) Then
                ' Create a new tree node 
                Dim mainNode As New UltraWinTree.UltraTreeNode()
                mainNode.Tag = deviceInfo
                ' BringSensorInView finds nodes by this key, so the selected sensor is shown only if
                ' it was added to the tree.
                mainNode.Key = deviceInfo.EquipmentProfileValue
                ' For a profile "P1" and name "Room sensor" the row reads "P1: Room sensor", the
                ' same text UpdateTextEditorName puts in NullText.
                mainNode.Text = deviceInfo.EquipmentProfile & ": " & deviceInfo.Name

                If parentTreeNode Is Nothing Then
                    m_SensorTreeView.Nodes.Add(mainNode)
                Else
                    parentTreeNode.Nodes.Add(mainNode)
                End If
            End If
        Next
    End Sub

    Private Sub BuildUltraDropDownButton()
        m_SensorDropDownButton = New UltraWinEditors.DropDownEditorButton()
        m_SensorDropDownButton.Control = m_SensorTreeView
        ' The button stays disabled and hidden; it only holds the tree so that mouse clicks can
        ' open and close it by code.
        m_SensorDropDownButton.Enabled = False
        'This prevent the UltraComboEditor from creating the DropDnEditorButton (which will throw if we set the container of a TreeView since
        'it's not a Control, which is required for DropDnEditorButton.Control) and will allow us to provide our own
        m_SensorDropDownButton.Visible = False

        m_UltraComboEditor.ButtonsLeft.Add(m_SensorDropDownButton)
    End Sub

    Protected Overrides Sub LoadPropertyValue()
        If BoundProperty IsNot Nothing Then
            ' Neither control exists before the first build or after a rebuild, so the controls
            ' are built here on demand.
            If m_UltraComboEditor Is Nothing AndAlso m_Label Is Nothing Then
                BuildControl()
            End If

            Select Case DisplayMode
                Case PropertyEditorDisplayMode.Standard, PropertyEditorDisplayMode.Readonly
                    ' Read-only if either the bound property or the display mode says so.
                    m_UltraComboEditor.ReadOnly = BoundProperty.IsReadOnly OrElse DisplayMode = PropertyEditorDisplayMode.Readonly

                    If String.IsNullOrEmpty(Me.CustomError) Then
                        Me.ClearErrorMessage(Me.m_UltraComboEditor)
                    End If

                    ' GetDeviceInfo is the inverse of what WritePropertyValue stores, turning the
                    ' stored value back into device info; an unknown value yields Nothing.
                    Me.SelectedSensor = Model.Configuration.Common.EnOceanDeviceProfileManager.GetDeviceInfo(BoundProperty.Value)

                    If Me.SelectedSensor Is Nothing Then
                        If String.IsNullOrEmpty(Me.CustomError) Then
                            Me.SetErrorMessage(m_UltraComboEditor, "Invalid sensor")
                        End If
                        ' The width is recalculated here only when no sensor matched; otherwise it
                        ' is recomputed before the tree opens.
                        AdjustDropDownWidth()
                    End If

                    m_SensorTreeView.ResetScrollable()

                Case PropertyEditorDisplayMode.Label
                    Dim lSensor As Model.Configuration.Common.EnOceanDeviceInfo = Model.Configuration.Common.EnOceanDeviceProfileManager.GetDeviceInfo(BoundProperty.Value)
                    If lSensor IsNot Nothing Then
                        ' Label mode shows only the name, without the profile prefix used in the
                        ' combo editor.
                        m_Label.Text = lSensor.Name
                    Else
                        m_Label.Text = "No sensor"
                    End If

            End Select

            ' Position all extra options accordingly.
            Me.PositionExtraControls()
        End If
    End Sub

    Protected Overrides Sub WritePropertyValue()
        If BoundProperty IsNot Nothing Then
            Try
                Select Case DisplayMode
                    Case PropertyEditorDisplayMode.Standard, PropertyEditorDisplayMode.Readonly
                        If String.IsNullOrEmpty(Me.CustomError) Then
                            Me.ClearErrorMessage(Me.m_UltraComboEditor)
                        End If

                        If Me.m_SelectedSensor IsNot Nothing Then
                            ' A successful write stores the profile value of the chosen sensor,
                            ' which LoadPropertyValue maps back with GetDeviceInfo.
                            BoundProperty.Value = Me.m_SelectedSensor.EquipmentProfileValue
                        Else
                            ' With no sensor chosen the bound property keeps its old value and
                            ' only the error is shown.
                            If String.IsNullOrEmpty(Me.CustomError) Then
                                Me.SetErrorMessage(m_UltraComboEditor, "Invalid sensor")
                            End If
                        End If

                    Case PropertyEditorDisplayMode.Label

                End Select
            Catch ex As Exception
                ' The value is invalid, mark this editor in error.
                Me.SetErrorMessage(m_UltraComboEditor, ex.Message)
            End Try
        End If
    End Sub

    Private Sub BringSensorInView(sensorToDisplay As Model.Configuration.Common.EnOceanDeviceInfo)
        ' This looks up the tree node whose key is the sensor's EquipmentProfileValue.
        Dim lNode As UltraWinTree.UltraTreeNode = m_SensorTreeView.GetNodeByKey(sensorToDisplay.EquipmentProfileValue)
        ' A sensor left out of the tree by platform or group filtering has no node, so nothing is
        ' selected or scrolled.
        If lNode Is Nothing Then Return
        lNode.Selected = True
        ' Setting Selected makes this node the first selected node, which is then scrolled into
        ' view.
        m_SensorTreeView.SelectedNodes(0).BringIntoView()
    End Sub

    Private Sub UpdateTextEditorName()
        If m_SelectedSensor IsNot Nothing Then
            m_UltraComboEditor.NullText = m_SelectedSensor.EquipmentProfile & ": " & m_SelectedSensor.Name
        Else
            ' This text shows while no sensor is chosen, because the selection is displayed
            ' through NullText, not the editor's text.
            m_UltraComboEditor.NullText = "Select Sensor"
        End If
    End Sub

    Public Overrides Function GetActiveControl() As Control
        If DisplayMode = PropertyEditorDisplayMode.Standard OrElse DisplayMode = PropertyEditorDisplayMode.Readonly Then
            Return m_UltraComboEditor
        Else
            ' In Label mode this is the label; it is Nothing before the first build.
            Return m_Label
        End If
    End Function

    Private Sub AdjustDropDownWidth()
        If m_UltraComboEditor IsNot Nothing AndAlso m_SensorTreeView IsNot Nothing Then
            ' For example an editor 200 wide and a widest visible row of 260 give 260; the editor
            ' width is the lower bound.
            EditingControlDropDownWidth = Math.Max(m_UltraComboEditor.Width, GetDropDownWidth(m_SensorTreeView.Nodes))

            ' When the tree sits inside the drop-down's host, that host is resized; before it is
            ' first hosted, the tree itself is resized.
            If m_SensorTreeView.Parent IsNot Nothing Then
                m_SensorTreeView.Parent.Width = EditingControlDropDownWidth
            Else
                m_SensorTreeView.Width = EditingControlDropDownWidth
            End If
        End If
    End Sub

    ''' <summary>
    ''' Gets the maximum text pixels width of the tree control
    ''' </summary>
    ''' <param name="controls">controls to be evaluated</param>
    Private Function GetDropDownWidth(controls As UltraWinTree.TreeNodesCollection)
        Dim lTextWidth As Integer = 0

        For Each lNode As UltraWinTree.UltraTreeNode In controls
            ' An expanded parent is not measured itself, only its children, so a wide group name
            ' over narrower children is not counted.
            If lNode.Nodes IsNot Nothing AndAlso lNode.Nodes.Count > 0 AndAlso lNode.Expanded Then
                lTextWidth = Math.Max(GetDropDownWidth(lNode.Nodes), lTextWidth)
            ElseIf lNode.Visible Then
                ' A row at level 2 with an indent of 16 and a node 150 wide needs 2 * 16 + 150 +
                ' 24 = 206 pixels.
                lTextWidth = Math.Max(lNode.Level * m_SensorTreeView.Indent + lNode.Bounds.Size.Width + 24, lTextWidth)
            End If
        Next

        Return lTextWidth
    End Function

#End Region

End Class
End Namespace
