Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Network.Win

Namespace UI.UIPlatforms.IP.EnOcean

    Partial Public Class EnOceanDevicePropertyEditor
        Inherits PropertyEditor

#Region "Fields"

        Private WithEvents m_UltraComboEditor As Infragistics.Win.UltraWinEditors.UltraComboEditor

        Private m_Label As Label

        Private m_EditingControlWidth As Integer = 200

        ''' <summary>
        ''' The value is -1 until AdjustDropDownWidth first computes a width.
        ''' </summary>
        Private m_EditingControlDropDownWidth As Integer = -1

        ''' <summary>
        ''' Nothing means there is no valid selection. Writing the value in that state raises the
        ''' "Invalid sensor" error.
        ''' </summary>
        Private m_SelectedSensor As EnOceanDeviceInfo

        Private WithEvents m_SensorTreeView As Infragistics.Win.UltraWinTree.UltraTree

        Private WithEvents m_SensorDropDownButton As Infragistics.Win.UltraWinEditors.DropDownEditorButton

        Private m_SensorSelectionControlHeight As Integer = 300

        ''' <summary>
        ''' An empty string means all groups are shown.
        ''' </summary>
        Private m_RestrictedGroups As String = String.Empty

        Private m_Platform As Braretix.Gpl.Model.Platforms.Platform

#End Region

#Region "Properties"

        ''' <summary>
        ''' Gets or sets the width of the editing control used to select or display the device.
        ''' </summary>
        <System.ComponentModel.Description("Specifies the width of the editing control.")> _
       <System.ComponentModel.DefaultValue(200)> _
       <DCCategoryAttribute("Braretix")> _
        Public Property EditingControlWidth() As Integer
            Get
                Return m_EditingControlWidth
            End Get

            Set(ByVal value As Integer)
                m_EditingControlWidth = value

                ' The whole editor is rebuilt so the new width takes effect. In ReadOnlyLabel mode
                ' the value is only stored.
                If (Me.DisplayMode = PropertyEditorDisplayMode.Standard OrElse Me.DisplayMode = PropertyEditorDisplayMode.Readonly) Then
                    BuildControl()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the width of the editing control drop down list used to select or display the device.
        ''' </summary>
        <System.ComponentModel.Description("Specifies the width of the editing control drop dow list.")> _
       <System.ComponentModel.DefaultValue(-1)> _
       <DCCategoryAttribute("Braretix")> _
        Public Property EditingControlDropDownWidth() As Integer
            Get
                Return m_EditingControlDropDownWidth
            End Get

            Set(ByVal value As Integer)
                ' AdjustDropDownWidth overwrites this value with the computed width every time it
                ' runs.
                m_EditingControlDropDownWidth = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the sensor that is selected in the tree.
        ''' </summary>
        <System.ComponentModel.Browsable(False)> _
         <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
        Public Property SelectedSensor() As EnOceanDeviceInfo
            Get
                Return m_SelectedSensor
            End Get

            Set(ByVal value As EnOceanDeviceInfo)
                m_SelectedSensor = value
                UpdateTextEditorName()
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the height of the sensor control used to selected the sensor.
        ''' </summary>
        ''' <remarks>
        ''' The height of the control used to selected the sensor.
        ''' </remarks>
        <DCCategoryAttribute("Braretix")> _
        <DCDescriptionAttribute("Specifies the height of the sensor control displayed")> _
        <System.ComponentModel.DefaultValue(300)> _
               Public Property SensorSelectionControlHeight As Integer
            Get
                Return m_SensorSelectionControlHeight
            End Get

            Set(ByVal value As Integer)
                m_SensorSelectionControlHeight = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the groups available for selection.
        ''' </summary>
        ''' <remarks>
        ''' The user will be able to select only devices from the restricted groups
        ''' </remarks>
        <DCCategoryAttribute("Braretix")> _
        <DCDescriptionAttribute("Specifies a list of groups available for selection, separated by semicolons. An empty string means all groups.")> _
        <System.ComponentModel.DefaultValue("")> _
                Public Property RestrictedGroups As String
            Get
                Return m_RestrictedGroups
            End Get
            Set(value As String)
                m_RestrictedGroups = value
            End Set
        End Property

        <System.ComponentModel.Browsable(False)> _
        Public Overrides ReadOnly Property IsInError() As Boolean
            Get
                ' Errors are reported only when the editor is visible and enabled. Otherwise any
                ' shown error is cleared.
                If Me.ProgrammerVisible AndAlso Enabled Then
                    Return GetErrorState()
                Else
                    If Not m_UltraComboEditor Is Nothing Then
                        ClearErrorMessage(m_UltraComboEditor)
                    End If
                    Return False
                End If
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the platform allowing to use a subset of the fonctionnalities.
        ''' </summary>
        ''' <remarks>
        ''' When not specified, the editor will use all the fonctionnalities of the profile file.
        ''' </remarks>
        Public Property Platform As Braretix.Gpl.Model.Platforms.Platform
            Get
                Return m_Platform
            End Get
            Set(value As Braretix.Gpl.Model.Platforms.Platform)
                m_Platform = value
            End Set
        End Property

#End Region

#Region "Methods"

        Public Sub New()
            MyBase.new()

            InitializeComponent( )
        End Sub

        Private Sub BacnetSensorPropertyEditor_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            ' BuildControl runs on Load only in design mode. At run time the control is built by
            ' LoadPropertyValue or by a display mode change.
            If Me.DesignMode Then
                BuildControl()

                ' Notify the customizable property manager that the control was successfully initialized.
                Braretix.[Shared].Runtime.CustomizablePropertyManager.InvokeMethod("Window", Me, New Object() {})

            End If
        End Sub

        Private Sub UltraComboEditor_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles m_UltraComboEditor.MouseDown

            ' A click anywhere on the editor toggles the tree. A first click opens it and a second
            ' click closes it. A read-only editor is never opened.
            If m_SensorDropDownButton.IsDroppedDown Then
                m_UltraComboEditor.CloseEditorButtonDropDowns()
            ElseIf Not m_UltraComboEditor.ReadOnly Then
                m_SensorDropDownButton.DropDown()
            End If
        End Sub

        Protected Sub BeforeEditorButtonDropDown(sender As Object, e As Infragistics.Win.UltraWinEditors.BeforeEditorButtonDropDownEventArgs) Handles m_UltraComboEditor.BeforeEditorButtonDropDown
            If Not m_SelectedSensor Is Nothing Then
                BringSensorInView(m_SelectedSensor)
            End If
        End Sub

        Protected Sub BeforeDropDown(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles m_UltraComboEditor.BeforeDropDown
            ' The combo editor has no items of its own, so its built-in list is always cancelled.
            ' The sensor tree is shown through the hidden drop-down button instead, and only the
            ' width is recalculated here.
            e.Cancel = True

            AdjustDropDownWidth()
        End Sub

        Private Sub m_SensorTreeView_AfterCollapse(sender As Object, e As Infragistics.Win.UltraWinTree.NodeEventArgs) Handles m_SensorTreeView.AfterCollapse
            AdjustDropDownWidth()
        End Sub

        Private Sub m_SensorTreeView_AfterExpand(sender As Object, e As Infragistics.Win.UltraWinTree.NodeEventArgs) Handles m_SensorTreeView.AfterExpand
            AdjustDropDownWidth()
        End Sub

        Private Sub UltraTreeView_AfterSelect(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinTree.SelectEventArgs) Handles m_SensorTreeView.AfterSelect
            ' Only selections made while the tree is dropped down count. Selecting the current
            ' sensor in BeforeEditorButtonDropDown therefore does not write the property again.
            If m_SensorDropDownButton.IsDroppedDown Then
                Dim selectedNode As Infragistics.Win.UltraWinTree.UltraTreeNode = e.NewSelections(0)

                If Not selectedNode Is Nothing Then
                    ' Group nodes carry an EnOceanDeviceGroupInfo tag, so the cast gives Nothing.
                    ' Clicking a group leaves the tree open.
                    Dim sensor = TryCast(selectedNode.Tag, EnOceanDeviceInfo)

                    If Not sensor Is Nothing Then
                        ' The tree is closed first. Setting SelectedSensor then refreshes the
                        ' displayed text before the value is written back.
                        m_UltraComboEditor.CloseEditorButtonDropDowns()
                        SelectedSensor = sensor
                        WritePropertyValue()
                        AdjustDropDownWidth()
                    End If
                End If
            End If
        End Sub

        Private Sub SensorTreeView_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles m_SensorTreeView.KeyDown
            ' Escape closes the tree without changing the selection.
            If e.KeyCode = Keys.Escape AndAlso m_SensorDropDownButton.IsDroppedDown Then
                m_UltraComboEditor.CloseEditorButtonDropDowns()
            End If
        End Sub

        Protected Overrides Sub ChangeDisplayMode()
            BuildControl()
        End Sub

        ''' <summary>
        ''' Creates the control used to edit the selected sensor. The control depends on the DisplayMode.
        ''' </summary>
        Private Sub BuildControl()
            ' The fields are cleared after disposal so LoadPropertyValue can tell that no control
            ' exists yet. In ReadOnlyLabel mode the combo and tree stay Nothing.
            DisposeContainerControls()

            m_UltraComboEditor = Nothing
            m_Label = Nothing
            m_SensorTreeView = Nothing

            Select Case DisplayMode
                Case PropertyEditorDisplayMode.Standard, PropertyEditorDisplayMode.Readonly
                    BuildUltraComboEditor()

                Case PropertyEditorDisplayMode.Label
                    BuildLabel()
            End Select

            AddExtraControlsToLayout()
        End Sub

        ''' <summary>
        ''' Builds the ultra combo editor used to select the sensor.
        ''' </summary>
        Private Sub BuildUltraComboEditor()
            m_UltraComboEditor = New Infragistics.Win.UltraWinEditors.UltraComboEditor
            m_UltraComboEditor.Site = Me.Site
            m_UltraComboEditor.Anchor = AnchorStyles.Top Or AnchorStyles.Left
            m_UltraComboEditor.ReadOnly = (Me.DisplayMode = PropertyEditorDisplayMode.Readonly)
            m_UltraComboEditor.TabIndex = 1
            m_UltraComboEditor.Appearance.BackColor = Color.White
            m_UltraComboEditor.DropDownStyle = Infragistics.Win.DropDownStyle.DropDown
            m_UltraComboEditor.DropDownButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Always

            m_UltraComboEditor.Left = 0
            ' This centres the editor vertically. The division gives a Double that is rounded to
            ' Integer, so (25 - 20) / 2 = 2.5 becomes 2.
            m_UltraComboEditor.Top = (ControlContainer.Height - m_UltraComboEditor.Height) / 2
            m_UltraComboEditor.Width = EditingControlWidth

            m_SensorTreeView = New Infragistics.Win.UltraWinTree.UltraTree()
            m_SensorTreeView.ScrollBounds = Infragistics.Win.UltraWinTree.ScrollBounds.ScrollToFill

            BuildUltraTreeView()
            BuildUltraDropDownButton()

            ControlContainer.Controls.Add(m_UltraComboEditor)

            ' Notify the customizable property manager that the control was successfully created.
            Braretix.[Shared].Runtime.CustomizablePropertyManager.InvokeMethod("Tree", m_SensorTreeView, New Object() {})
        End Sub


        ''' <summary>
        ''' Builds the label used to display the selected sensor.
        ''' </summary>
        Private Sub BuildLabel()
            m_Label = New Label
            m_Label.Site = Me.Site
            m_Label.AutoSize = True
            m_Label.Anchor = AnchorStyles.Top Or AnchorStyles.Left
            m_Label.TextAlign = ContentAlignment.MiddleLeft
            m_Label.Text = "Label"
            m_Label.TabIndex = 1

            ControlContainer.Controls.Add(m_Label)
            m_Label.Left = 0
            m_Label.Top = (ControlContainer.Height - m_Label.Height) / 2
        End Sub

        Private Sub BuildUltraTreeView()
            m_SensorTreeView.BeginUpdate()

            ' Parse the restrictred groups
            Dim restrictedGroupList = New List(Of String)

            ' Names are lower-cased and split on semicolons, and empty entries are dropped. For
            ' example, "A;;B" gives "a" and "b", and an empty string gives an empty list, which
            ' shows all groups. Spaces are kept, so "A; B" gives "a" and " b".
            restrictedGroupList.AddRange(m_RestrictedGroups.ToLower().Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries))

            AddGroupsToTree(Nothing, EnOceanDeviceProfileManager.DeviceInfo.Groups, restrictedGroupList)
            ' Root-level devices are not filtered by group. They are filtered only by platform.
            AddSensorsToTree(Nothing, EnOceanDeviceProfileManager.DeviceInfo.Devices)

            m_SensorTreeView.Height = SensorSelectionControlHeight
            ' The ascending sort covers groups and sensors alike. Sensor text starts with the
            ' equipment profile, so sensors are ordered by profile, not by name.
            m_SensorTreeView.Override.Sort = Infragistics.Win.UltraWinTree.SortType.Ascending

            m_SensorTreeView.EndUpdate()
        End Sub

        ''' <summary>
        ''' Creates all UltraTreeNodes based on groups
        ''' </summary>
        ''' <param name="parentTreeNode">nodes above these ones in the hierarchy</param>
        ''' <param name="groups">Group to display</param>
        Private Sub AddGroupsToTree(parentTreeNode As Infragistics.Win.UltraWinTree.UltraTreeNode, groups As List(Of EnOceanDeviceGroupInfo), retrictedGroups As List(Of String))

            For Each group In groups

                ' If restricted groups are defined and if the current group is not part of this list, do not display it
                If (Not retrictedGroups Is Nothing) AndAlso retrictedGroups.Count() > 0 AndAlso Not retrictedGroups.Contains(group.Name.ToLower()) Then
                    Continue For
                End If

                ' When no platform is set, everything is shown. An incompatible group hides its
                ' whole subtree, including compatible devices inside it.
                If Platform Is Nothing OrElse group.IsPlatformCompatible(Platform) Then

                    Dim groupTreeNode = New Infragistics.Win.UltraWinTree.UltraTreeNode()

                    groupTreeNode.Tag = group
                    groupTreeNode.Text = group.Name
                    groupTreeNode.LeftImages.Add(GplApplication.GetApplicationImage("Folder"))

                    ' Subgroups and devices are added before the group node joins the tree. This
                    ' keeps the build inside the BeginUpdate/EndUpdate pair.
                    AddGroupsToTree(groupTreeNode, group.Groups, retrictedGroups)
                    AddSensorsToTree(groupTreeNode, group.Devices)

                    If parentTreeNode Is Nothing Then
                        m_SensorTreeView.Nodes.Add(groupTreeNode)
                    Else
                        parentTreeNode.Nodes.Add(groupTreeNode)
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Creates all UltraTreeNodes based on sensors
        ''' </summary>
        ''' <param name="parentTreeNode">nodes above these ones in the hierarchy</param>
        ''' <param name="sensors">Sensors to display</param>
        Private Sub AddSensorsToTree(parentTreeNode As Infragistics.Win.UltraWinTree.UltraTreeNode, sensors As List(Of EnOceanDeviceInfo))

            For Each sensor In sensors
                If Platform Is Nothing OrElse sensor.IsPlatformCompatible(Platform) Then

                    Dim sensorNode = New Infragistics.Win.UltraWinTree.UltraTreeNode()

                    sensorNode.Tag = sensor
                    sensorNode.Key = sensor.EquipmentProfileValue
                    sensorNode.Text = sensor.EquipmentProfile + ": " + sensor.Name

                    If parentTreeNode Is Nothing Then
                        m_SensorTreeView.Nodes.Add(sensorNode)
                    Else
                        parentTreeNode.Nodes.Add(sensorNode)
                    End If
                End If
            Next
        End Sub

        Private Sub BuildUltraDropDownButton()
            m_SensorDropDownButton = New Infragistics.Win.UltraWinEditors.DropDownEditorButton
            m_SensorDropDownButton.Control = m_SensorTreeView
            ' The button is disabled and hidden, so the user cannot click it directly. It is
            ' opened and closed only by code, from the MouseDown handler and the tree events.
            m_SensorDropDownButton.Enabled = False
            m_SensorDropDownButton.Visible = False

            m_UltraComboEditor.ButtonsLeft.Add(m_SensorDropDownButton)
        End Sub

        ''' <summary>
        ''' Load the property bound value into the display control.
        ''' </summary>
        Protected Overrides Sub LoadPropertyValue()
            Dim sensor As EnOceanDeviceInfo

            If Not BoundProperty Is Nothing Then

                ' At run time the control is not built on Load, so the first load builds it here.
                If m_UltraComboEditor Is Nothing AndAlso m_Label Is Nothing Then
                    ' The control is not initialized yet.  Build it now.
                    BuildControl()
                End If

                Select Case DisplayMode
                    Case PropertyEditorDisplayMode.Standard, PropertyEditorDisplayMode.Readonly
                        ' SpecificControl is always read-only. The other mode becomes read-only
                        ' when the bound property is.
                        m_UltraComboEditor.ReadOnly = BoundProperty.IsReadOnly OrElse (Me.DisplayMode = PropertyEditorDisplayMode.Readonly)

                        ' A custom error takes precedence. The built-in "Invalid sensor" message
                        ' is set or cleared only when no custom error is present.
                        If String.IsNullOrEmpty(CustomError) Then
                            ClearErrorMessage(m_UltraComboEditor)
                        End If

                        ' The bound value is the EquipmentProfileValue written by
                        ' WritePropertyValue. An unknown id leaves SelectedSensor as Nothing and
                        ' flags the error.
                        SelectedSensor = EnOceanDeviceProfileManager.GetDeviceInfo(CInt(BoundProperty.Value))

                        If SelectedSensor Is Nothing Then
                            ' Sensor not found

                            If String.IsNullOrEmpty(CustomError) Then
                                SetErrorMessage(m_UltraComboEditor, "Invalid sensor")
                            End If

                            ' The width is recalculated here because no sensor will be brought
                            ' into view on the next drop-down.
                            AdjustDropDownWidth()
                        End If

                        m_SensorTreeView.ResetScrollable()

                    Case PropertyEditorDisplayMode.Label
                        sensor = EnOceanDeviceProfileManager.GetDeviceInfo(CInt(BoundProperty.Value))

                        If Not sensor Is Nothing Then
                            m_Label.Text = sensor.Name
                        Else
                            m_Label.Text = "No sensor"
                        End If
                End Select

                PositionExtraControls()
            End If
        End Sub

        ''' <summary>
        ''' Write the value displayed by the editor control into the bound property.
        ''' </summary>
        Protected Overrides Sub WritePropertyValue()
            If Not BoundProperty Is Nothing Then

                Try
                    Select Case DisplayMode
                        Case PropertyEditorDisplayMode.Standard, PropertyEditorDisplayMode.Readonly

                            If String.IsNullOrEmpty(CustomError) Then
                                ClearErrorMessage(m_UltraComboEditor)
                            End If

                            ' When no sensor is selected, the bound value is left unchanged and
                            ' only the error is shown.
                            If Not m_SelectedSensor Is Nothing Then
                                BoundProperty.Value = m_SelectedSensor.EquipmentProfileValue
                            Else
                                ' No sensor selected.
                                If String.IsNullOrEmpty(CustomError) Then
                                    SetErrorMessage(m_UltraComboEditor, "Invalid sensor")
                                End If

                            End If

                        Case PropertyEditorDisplayMode.Label

                    End Select

                Catch ex As Exception
                    ' An exception from setting the value is shown even when a custom error is
                    ' present.
                    SetErrorMessage(m_UltraComboEditor, ex.Message)
                End Try

            End If
        End Sub

        Private Sub BringSensorInView(sensorToDisplay As EnOceanDeviceInfo)
            ' The lookup key is the sensor's EquipmentProfileValue, set as the node key in
            ' AddSensorsToTree. A node exists only for a sensor that passed the group and platform
            ' filters.
            Dim sensorNode = m_SensorTreeView.GetNodeByKey(sensorToDisplay.EquipmentProfileValue)
            If Not sensorNode Is Nothing Then
                sensorNode.Selected = True
                m_SensorTreeView.SelectedNodes(0).BringIntoView()
            End If
        End Sub

        Private Sub UpdateTextEditorName()
            If Not m_SelectedSensor Is Nothing Then
                ' The combo has no items, so the selection is shown through NullText. It uses the
                ' same "profile: name" format as the tree nodes.
                m_UltraComboEditor.NullText = m_SelectedSensor.EquipmentProfile + ": " + m_SelectedSensor.Name
            Else
                m_UltraComboEditor.NullText = "Select device type"
            End If
        End Sub

        ''' <summary>
        ''' Returns the focused control.
        ''' </summary>
        Public Overrides Function GetActiveControl() As Control
            If DisplayMode = PropertyEditorDisplayMode.Standard OrElse Me.DisplayMode = PropertyEditorDisplayMode.Readonly Then
                Return m_UltraComboEditor
            Else
                Return m_Label
            End If
        End Function

        ''' <summary>
        ''' Adjust the width of the drop down list according to the content
        ''' </summary>
        Private Sub AdjustDropDownWidth()
            If m_UltraComboEditor IsNot Nothing AndAlso m_SensorTreeView IsNot Nothing Then
                ' The drop-down is never narrower than the editor. For example, an editor 200 wide
                ' and a widest node of 260 give 260, while a widest node of 150 gives 200.
                EditingControlDropDownWidth = Math.Max(m_UltraComboEditor.Width, GetDropDownWidth(m_SensorTreeView.Nodes))

                ' While dropped down, the tree sits inside a host container, so the host is
                ' resized. Otherwise the tree itself is resized.
                If Not m_SensorTreeView.Parent Is Nothing Then
                    m_SensorTreeView.Parent.Width = EditingControlDropDownWidth
                Else
                    m_SensorTreeView.Width = EditingControlDropDownWidth
                End If
            End If
        End Sub

        ''' <summary>
        ''' Get the width of the longest text displayed
        ''' </summary>
        ''' <param name="controls"></param>
        ''' <returns>Width of the longest text displayed</returns>
        ''' <remarks>
        ''' This is a recursive function
        ''' </remarks>
        Private Function GetDropDownWidth(ByVal controls As Infragistics.Win.UltraWinTree.TreeNodesCollection)

            Dim maxFoundWidth As Integer = 0

            For Each node In controls
                ' An expanded node is measured through its children only. A collapsed node is
                ' measured itself, and its hidden children are ignored.
                If Not node.Nodes Is Nothing AndAlso node.Nodes.Count > 0 AndAlso node.Expanded Then
                    maxFoundWidth = Math.Max(GetDropDownWidth(node.Nodes), maxFoundWidth)
                ElseIf node.Visible Then
                    ' Multiplying Levels * Indent does not gives the expected result, so we need to
                    ' add a rule of thumb. For some unknown purpose, all levels indentation are
                    ' even, so adding a level, even to level 1, will cost us 24 points.
                    maxFoundWidth = Math.Max((node.Level * m_SensorTreeView.Indent) + node.Bounds.Size.Width + 24 , maxFoundWidth)
                End If
            Next

            Return maxFoundWidth
        End Function

#End Region


    End Class

End Namespace
