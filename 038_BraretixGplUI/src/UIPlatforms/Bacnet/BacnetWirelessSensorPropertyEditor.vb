' Provides a property editor that lets the user pick a wireless sensor from a tree of sensor
' groups that drops down under a combo editor. BuildControl creates either the combo editor with
' its tree or a plain label, depending on DisplayMode. LoadPropertyValue turns the bound integer
' into a sensor for display. Choosing a sensor node sets SelectedSensor, which updates the combo's
' text, and WritePropertyValue stores the sensor's EquipmentProfileValue back into the bound
' property. The drop-down width is recomputed from the visible tree nodes whenever the tree
' expands, collapses or changes selection.
Imports System.ComponentModel
Imports Braretix.Shared.Runtime
Imports Braretix.Gpl.Model.Core
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Network.Win

Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Win.UltraWinTree
Imports Infragistics.Win
Imports Infragistics.Shared
Imports Braretix.Gpl.Model

Namespace UIPlatforms.Bacnet
Partial Public Class BacnetWirelessSensorPropertyEditor
Inherits Braretix.Network.Win.PropertyEditor
#Region " Members "
  Private WithEvents m_UltraComboEditor As UltraComboEditor
  Private m_Label As System.Windows.Forms.Label

  ''' <summary>
  ''' Read only when the combo editor is built, so the setter below rebuilds the control to apply a
  ''' new width.
  ''' </summary>
  Private m_EditingControlWidth As Integer = 200
  ''' <summary>
  ''' AdjustDropDownWidth overwrites this with the width it computes, so any value set from outside
  ''' lasts only until the next adjustment.
  ''' </summary>
  Private m_EditingControlDropDownWidth As Integer = -1
  ''' <summary>
  ''' Stays null when the bound value matches no known sensor; LoadPropertyValue and
  ''' WritePropertyValue both report this as an error.
  ''' </summary>
  Private m_SelectedSensor As EnOceanDeviceInfo
  Private WithEvents m_SensorTreeView As UltraTree
  Private WithEvents m_SensorDropDownButton As DropDownEditorButton
  ''' <summary>
  ''' Like RestrictedGroups and Platform, this is read only in BuildUltraTreeView, so a change takes
  ''' effect only on the next BuildControl.
  ''' </summary>
  Private m_SensorSelectionControlHeight As Integer = 300
  Private m_RestrictedGroups As String = String.Empty
  ''' <summary>
  ''' When null, AddSensorsToTree adds every sensor; otherwise it adds only the sensors compatible
  ''' with this platform.
  ''' </summary>
  Private m_Platform As Platform
#End Region

#Region " Constructors "
  ''' <summary>
  ''' Class constructor.
  ''' </summary>
  Public Sub New()
    MyBase.New()

    'This call is required by the Windows Form Designer.
    InitializeComponent()
  End Sub
#End Region

#Region " Properties "

  <Description("Specifies the width of the editing control."), _
  DefaultValue(200), DCCategory("Braretix")> _
  Public Property EditingControlWidth() As Integer
    Get
      EditingControlWidth = m_EditingControlWidth
    End Get
    Set(ByVal Value As Integer)
      m_EditingControlWidth = Value

      ' The combo exists only in these two modes, so rebuilding in any other mode would gain
      ' nothing.
      If DisplayMode = PropertyEditorDisplayMode.Standard OrElse DisplayMode = PropertyEditorDisplayMode.ReadOnly Then
        Call BuildControl()
      End If
    End Set
  End Property

  <Description("Specifies the width of the editing control drop dow list."), _
    DefaultValue(-1), DCCategory("Braretix")> _
    Public Property EditingControlDropDownWidth() As Integer
    Get
      EditingControlDropDownWidth = m_EditingControlDropDownWidth
    End Get
    Set(ByVal value As Integer)
      m_EditingControlDropDownWidth = value
    End Set
  End Property

  <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
  Public Property SelectedSensor() As EnOceanDeviceInfo
    Get
      Return m_SelectedSensor
    End Get
    Set(ByVal value As EnOceanDeviceInfo)
      m_SelectedSensor = value
      ' UpdateTextEditorName writes to the combo, so this setter needs the combo to exist, which
      ' is true only in Standard or ReadOnly mode.
      UpdateTextEditorName()
    End Set
  End Property

  <DCCategory("Braretix")> _
  <DCDescription("Specifies the height of the sensor control displayed")> _
  <DefaultValue(300)> _
  Public Property SensorSelectionControlHeight() As Integer
    Get
      Return m_SensorSelectionControlHeight
    End Get
    Set(ByVal value As Integer)
      m_SensorSelectionControlHeight = value
    End Set
  End Property

  <DCCategory("Braretix")> _
  <DCDescription("Specifies a list of groups available for selection, separated by semicolons. An empty string means all groups.")> _
  <DefaultValue("")> _
  Public Property RestrictedGroups() As String
    Get
      Return m_RestrictedGroups
    End Get
    Set(ByVal value As String)
      m_RestrictedGroups = value
    End Set
  End Property

  <Browsable(False)> _
  Public Overrides ReadOnly Property IsInError() As Boolean
    Get
      ' A hidden or disabled editor never reports an error, and any message left on the combo is
      ' cleared so it does not linger.
      If Not ProgrammerVisible OrElse Not Enabled Then
        If m_UltraComboEditor IsNot Nothing Then
          ClearErrorMessage(m_UltraComboEditor)
        End If
        Return False
      Else
        Return GetErrorState()
      End If
    End Get
  End Property

  Public Property Platform() As Platform
    Get
      Return m_Platform
    End Get
    Set(ByVal value As Platform)
      m_Platform = value
    End Set
  End Property
#End Region

#Region " Events "
  Private Sub BacnetSensorPropertyEditor_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    ' At run time the controls are built by ChangeDisplayMode or LoadPropertyValue, so only the
    ' designer needs this build.
    If DesignMode Then
      BuildControl()
      CustomizablePropertyManager.InvokeMethod("Window", Me)
    End If
  End Sub

  ''' <summary>
  ''' Toggles the sensor drop down when the combo editor is clicked.
  ''' </summary>
  ''' <param name="sender">Sender object.</param>
  ''' <param name="e">Arguments of the event.</param>
  Private Sub UltraComboEditor_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles m_UltraComboEditor.MouseDown
    ' Clicking the combo toggles the tree: a click while it is open closes it, and a click while
    ' it is closed opens it unless the combo is read-only.
    If m_SensorDropDownButton.IsDroppedDown Then
      m_UltraComboEditor.CloseEditorButtonDropDowns()
    ElseIf Not m_UltraComboEditor.ReadOnly Then
      m_SensorDropDownButton.DropDown()
    End If
  End Sub

  Protected Sub BeforeEditorButtonDropDown(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinEditors.BeforeEditorButtonDropDownEventArgs) Handles m_UltraComboEditor.BeforeEditorButtonDropDown
    ' Selects the current sensor's node before the tree opens, so the tree opens scrolled to that
    ' sensor.
    If m_SelectedSensor IsNot Nothing Then
      BringSensorInView(m_SelectedSensor)
    End If
  End Sub

  Protected Sub BeforeDropDown(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles m_UltraComboEditor.BeforeDropDown
    ' Cancels the combo's own item list, because the sensor tree shown by the editor button is the
    ' only list this editor offers.
    e.Cancel = True
    Call AdjustDropDownWidth()
  End Sub

  Private Sub m_SensorTreeView_AfterCollapse(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinTree.NodeEventArgs) Handles m_SensorTreeView.AfterCollapse
    AdjustDropDownWidth()
  End Sub

  Private Sub m_SensorTreeView_AfterExpand(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinTree.NodeEventArgs) Handles m_SensorTreeView.AfterExpand
    AdjustDropDownWidth()
  End Sub

  Private Sub UltraTreeView_AfterSelect(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinTree.SelectEventArgs) Handles m_SensorTreeView.AfterSelect
    ' The IsDroppedDown guard keeps the selection made by BringSensorInView before the tree opens
    ' from writing the property again.
    If m_SensorDropDownButton.IsDroppedDown Then
      Dim objNewNode As UltraTreeNode = e.NewSelections(0)
      ' Group nodes carry group objects as tags, so selecting a group leaves the tree open and
      ' changes nothing.
      If objNewNode IsNot Nothing AndAlso TypeOf objNewNode.Tag Is EnOceanDeviceInfo Then
        m_UltraComboEditor.CloseEditorButtonDropDowns()
        SelectedSensor = objNewNode.Tag
        WritePropertyValue()
        AdjustDropDownWidth()
      End If
    End If
  End Sub

  Private Sub SensorTreeView_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles m_SensorTreeView.KeyDown
    If e.KeyCode = Keys.Escape AndAlso m_SensorDropDownButton.IsDroppedDown Then
      m_UltraComboEditor.CloseEditorButtonDropDowns()
    End If
  End Sub

#End Region

#Region " Overrides "
  Protected Overrides Sub ChangeDisplayMode()
    BuildControl()
  End Sub
#End Region

#Region " Methods "
  Private Sub BuildControl()
    ' Clearing the fields lets LoadPropertyValue tell that no control exists yet: it rebuilds when
    ' both the combo and the label are null. Display modes other than the three handled below
    ' leave both null.
    DisposeContainerControls()
    m_UltraComboEditor = Nothing
    m_Label = Nothing
    m_SensorTreeView = Nothing

    Select Case DisplayMode
      Case PropertyEditorDisplayMode.Standard, PropertyEditorDisplayMode.ReadOnly
        BuildUltraComboEditor()
      Case PropertyEditorDisplayMode.Label
        BuildLabel()
    End Select

    AddExtraControlsToLayout()
  End Sub

  Private Sub BuildUltraComboEditor()
    m_UltraComboEditor = New UltraComboEditor
    m_UltraComboEditor.Site = Site
    m_UltraComboEditor.Anchor = AnchorStyles.Top Or AnchorStyles.Left
    m_UltraComboEditor.ReadOnly = (DisplayMode = PropertyEditorDisplayMode.ReadOnly)
    m_UltraComboEditor.TabIndex = 1

    m_UltraComboEditor.Appearance.BackColor = Color.White
    m_UltraComboEditor.DropDownStyle = DropDownStyle.DropDownList

    m_UltraComboEditor.DropDownButtonDisplayStyle = ButtonDisplayStyle.Always
    m_UltraComboEditor.Left = 0
    ' Centres the combo vertically, and CInt rounds halves to even. For example, a container 30
    ' high and a combo 21 high give 9 / 2 = 4.5, which becomes 4.
    m_UltraComboEditor.Top = CInt((ControlContainer.Height - m_UltraComboEditor.Height) / 2)
    m_UltraComboEditor.Width = EditingControlWidth

    ' *** UltraTreeView ***
    m_SensorTreeView = New UltraTree
    ' The tree has to exist before BuildUltraDropDownButton runs, because the button uses it as
    ' its drop-down control.
    m_SensorTreeView.ScrollBounds = ScrollBounds.ScrollToFill
    BuildUltraTreeView()

    ' *** UltraDropDownButton ***
    BuildUltraDropDownButton()
    ControlContainer.Controls.Add(m_UltraComboEditor)

    CustomizablePropertyManager.InvokeMethod("Tree", m_SensorTreeView)
  End Sub

  Private Sub BuildLabel()
    m_Label = New System.Windows.Forms.Label()
    m_Label.Site = Site
    m_Label.AutoSize = True
    m_Label.Anchor = AnchorStyles.Top Or AnchorStyles.Left
    m_Label.TextAlign = ContentAlignment.MiddleLeft
    m_Label.Text = "Label"
    m_Label.TabIndex = 1
    ControlContainer.Controls.Add(m_Label)
    m_Label.Left = 0
    m_Label.Top = CInt((ControlContainer.Height - m_Label.Height) / 2)
  End Sub

  Private Sub BuildUltraTreeView()
    m_SensorTreeView.BeginUpdate()

    Dim objRestrictedGroups As List(Of String) = New List(Of String)
    ' Splitting on semicolons and lower-casing makes matching case-insensitive. An empty string
    ' yields an empty list, which AddGroupsToTree treats as allowing every group.
    objRestrictedGroups.AddRange(m_RestrictedGroups.ToLower.Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries))
    AddGroupsToTree(Nothing, EnOceanDeviceProfileManager.DeviceInfo.Groups, objRestrictedGroups)
    AddSensorsToTree(Nothing, EnOceanDeviceProfileManager.DeviceInfo.Devices)
    m_SensorTreeView.Height = SensorSelectionControlHeight
    ' Nodes are sorted ascending by their text, so sensors appear in profile order because their
    ' text starts with EquipmentProfile.
    m_SensorTreeView.Override.Sort = SortType.Ascending

    m_SensorTreeView.EndUpdate()
  End Sub

  Private Sub AddGroupsToTree(ByVal parentTreeNode As UltraTreeNode, ByVal groups As List(Of EnOceanDeviceGroupInfo), ByVal retrictedGroups As List(Of String))
    For Each group As EnOceanDeviceGroupInfo In groups
      ' The same restriction list is passed down the recursion, so a nested group appears only if
      ' its own name is also listed, or the list is empty.
      If retrictedGroups IsNot Nothing AndAlso retrictedGroups.Count > 0 AndAlso Not retrictedGroups.Contains(group.Name.ToLower) Then
        Continue For
      End If

      Dim node As UltraTreeNode = New UltraTreeNode()
      node.Tag = group
      node.Text = group.Name
      node.LeftImages.Add(GplApplication.GetApplicationImage("Folder"))
      ' Each group's subgroups and sensors are attached to its node before that node joins the
      ' tree, which builds the hierarchy depth first.
      AddGroupsToTree(node, group.Groups, retrictedGroups)
      AddSensorsToTree(node, group.Devices)

      If parentTreeNode Is Nothing Then
        m_SensorTreeView.Nodes.Add(node)
      Else
        parentTreeNode.Nodes.Add(node)
      End If
    Next
  End Sub

  Private Sub AddSensorsToTree(ByVal parentTreeNode As UltraTreeNode, ByVal sensors As List(Of EnOceanDeviceInfo))
    For Each sensor As EnOceanDeviceInfo In sensors
      If Platform Is Nothing OrElse sensor.IsPlatformCompatible(Platform) Then
        Dim node As UltraTreeNode = New UltraTreeNode()

        node.Tag = sensor
        ' The key is the value later written to the bound property, and BringSensorInView uses it
        ' to find this node again.
        node.Key = sensor.EquipmentProfileValue
        node.Text = sensor.EquipmentProfile & ": " & sensor.Name


        If parentTreeNode Is Nothing Then
          m_SensorTreeView.Nodes.Add(node)
        Else
          parentTreeNode.Nodes.Add(node)
        End If
      End If
    Next
  End Sub

  Private Sub BuildUltraDropDownButton()
    m_SensorDropDownButton = New DropDownEditorButton()
    m_SensorDropDownButton.Control = m_SensorTreeView
    ' The button is hidden and disabled, so the tree opens only through the MouseDown handler
    ' calling DropDown.
    m_SensorDropDownButton.Enabled = False
    m_SensorDropDownButton.Visible = False
    m_UltraComboEditor.ButtonsLeft.Add(m_SensorDropDownButton)
  End Sub

  Protected Overrides Sub LoadPropertyValue()
    If BoundProperty IsNot Nothing Then
      ' Builds the controls on first load if no display-mode change has built them yet.
      If m_UltraComboEditor Is Nothing AndAlso m_Label Is Nothing Then
        BuildControl()
      End If

      Select Case DisplayMode
        Case PropertyEditorDisplayMode.Standard, PropertyEditorDisplayMode.ReadOnly
          ' The combo is read-only when either the bound property or the display mode asks for it.
          m_UltraComboEditor.ReadOnly = BoundProperty.IsReadOnly OrElse DisplayMode = PropertyEditorDisplayMode.ReadOnly
          If String.IsNullOrEmpty(CustomError) Then ClearErrorMessage(m_UltraComboEditor)
          ' The bound value must convert to an integer with CInt. A value that matches no sensor
          ' leaves SelectedSensor null and the combo showing "Select Sensor".
          SelectedSensor = EnOceanDeviceProfileManager.GetDeviceInfo(CInt(BoundProperty.Value))

          If SelectedSensor Is Nothing Then
            If String.IsNullOrEmpty(CustomError) Then SetErrorMessage(m_UltraComboEditor, "Invalid sensor")
            Call AdjustDropDownWidth()
          End If

          ' Scrolling is reset because the tree may still hold the scroll position of an earlier
          ' use.
          m_SensorTreeView.ResetScrollable()

        Case PropertyEditorDisplayMode.Label
          Dim value As EnOceanDeviceInfo = EnOceanDeviceProfileManager.GetDeviceInfo(CInt(BoundProperty.Value))

          If value IsNot Nothing Then
            m_Label.Text = value.Name
          Else
            m_Label.Text = "No sensor"
          End If
      End Select

      ' Both display modes go on to PositionExtraControls, which runs after the control's content
      ' has been set.
      PositionExtraControls()
    End If
  End Sub

  Protected Overrides Sub WritePropertyValue()
    If BoundProperty IsNot Nothing Then
      Try
        Select Case DisplayMode
          Case PropertyEditorDisplayMode.Standard, PropertyEditorDisplayMode.ReadOnly
            ' A message set through CustomError takes priority: the editor's own sensor messages
            ' neither replace it nor clear it.
            If String.IsNullOrEmpty(CustomError) Then ClearErrorMessage(m_UltraComboEditor)

            If m_SelectedSensor IsNot Nothing Then
              BoundProperty.Value = m_SelectedSensor.EquipmentProfileValue
            Else
              If String.IsNullOrEmpty(CustomError) Then SetErrorMessage(m_UltraComboEditor, "Invalid sensor")
            End If
          Case PropertyEditorDisplayMode.Label

        End Select

      Catch Ex As Exception
        ' A failure while setting the bound value shows its message on the combo, even in Label
        ' mode, where the combo is null.
        SetErrorMessage(m_UltraComboEditor, Ex.Message)
      End Try
    End If
  End Sub

  Private Sub BringSensorInView(ByVal sensorToDisplay As EnOceanDeviceInfo)
    ' If the sensor's value has no node, for example because Platform filtered it out, nothing is
    ' selected and the tree opens at its current position.
    Dim sensorNode As UltraTreeNode = m_SensorTreeView.GetNodeByKey(sensorToDisplay.EquipmentProfileValue)
    If sensorNode Is Nothing Then Return
    sensorNode.Selected = True
    m_SensorTreeView.SelectedNodes(0).BringIntoView()
  End Sub

  Private Sub UpdateTextEditorName()
    If m_SelectedSensor IsNot Nothing Then
      ' This editor never adds items to the combo, so NullText is the text it shows; it uses the
      ' same "profile: name" form as the tree nodes.
      m_UltraComboEditor.NullText = m_SelectedSensor.EquipmentProfile & ": " & m_SelectedSensor.Name
    Else
      m_UltraComboEditor.NullText = "Select Sensor"
    End If

  End Sub

  Public Overrides Function GetActiveControl() As System.Windows.Forms.Control
    If DisplayMode = PropertyEditorDisplayMode.Standard OrElse DisplayMode = PropertyEditorDisplayMode.ReadOnly Then
      Return m_UltraComboEditor
    Else
      Return m_Label
    End If
  End Function

  Private Sub AdjustDropDownWidth()
    If m_UltraComboEditor IsNot Nothing AndAlso m_SensorTreeView IsNot Nothing Then
      ' The drop-down is never narrower than the combo. For example, with a combo 200 wide and a
      ' widest node needing 214, the width becomes 214.
      EditingControlDropDownWidth = Math.Max(m_UltraComboEditor.Width, GetDropDownWidth(m_SensorTreeView.Nodes))
      ' Once the tree is shown in the drop-down it has a parent, and that parent is resized;
      ' before then the tree itself gets the width.
      If m_SensorTreeView.Parent IsNot Nothing Then
        m_SensorTreeView.Parent.Width = EditingControlDropDownWidth
      Else
        m_SensorTreeView.Width = EditingControlDropDownWidth
      End If
    End If
  End Sub

  Private Function GetDropDownWidth(ByVal controls As TreeNodesCollection)
    Dim width As Integer = 0
    Dim nodes As NodeEnumerator = controls.GetEnumerator()
    While (nodes.MoveNext)
      Dim node As UltraTreeNode = nodes.Current
      ' An expanded node contributes only through its children, so its own text width is not
      ' counted.
      If node.Nodes IsNot Nothing AndAlso node.Nodes.Count > 0 AndAlso node.Expanded Then

        width = Math.Max(GetDropDownWidth(node.Nodes), width)
      ElseIf node.Visible Then
        ' A node's width is its indent plus its text bounds plus 24 pixels of margin. For example,
        ' a node at level 2 with an indent of 20 and text 150 wide needs 2 × 20 + 150 + 24 = 214.
        width = Math.Max(node.Level * m_SensorTreeView.Indent + node.Bounds.Size.Width + 24, width)
      End If
    End While
    Return width
  End Function

#End Region
End Class
End Namespace
