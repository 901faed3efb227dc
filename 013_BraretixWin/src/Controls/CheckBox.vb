' Extends the Windows Forms checkbox so its Checked state drives the Enabled or Visible property
' of listed controls, so it can be made read-only, and so it can take the group-box title colour.
' OnCheckedChanged is the hub. When the box is editable, it raises the base event and then pushes
' the new state through SetAllControls to SetSingleControl for each item. When the box is
' read-only, it flips the value back, guarded by a lock flag. The fore colour is recomputed when
' the option is set and whenever system colours change.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices

Namespace Controls
  Public Class CheckBox : Inherits Windows.Forms.CheckBox
    Private m_ControlList As CheckBoxControlList
    Private m_ReadOnly As Boolean
    Private m_Locked As Boolean
    Private m_UseGroupBoxForeColor As Boolean

    Public Sub New()
      m_ReadOnly = False
    End Sub

    <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Content),
    Category("Braretix"), Description("Sets the collection of controls of which ""Visible"" or ""Enabled"" property can be modified when ""Checked"" property of CheckBox changes.")>
    Public ReadOnly Property ControlList() As CheckBoxControlList
      Get
        ' The list is created on first access and bound to this checkbox, so items inserted later
        ' are applied immediately through the Inserting handler.
        If Me.m_ControlList Is Nothing Then
          Me.m_ControlList = New CheckBoxControlList(Me)
        End If
        Return Me.m_ControlList
      End Get
    End Property

    <DefaultValue(False), Category("Braretix"), Description("Controls whether the Checked state can be changed or not.")>
    Public Property [ReadOnly]() As Boolean
      Get
        Return m_ReadOnly
      End Get
      Set(ByVal value As Boolean)
        m_ReadOnly = value
      End Set
    End Property

    <DefaultValue(False), Description("Indicates whether the fore color should be set as the same as a groupbox title. If the VisualStyles are enabled, the fore color will be set to the theme color, otherwise the color will be set to ControlText."), Category("Braretix")>
    Public Property UseGroupBoxForeColor() As Boolean
      Get
        Return m_UseGroupBoxForeColor
      End Get
      Set(ByVal value As Boolean)
        m_UseGroupBoxForeColor = value
        Me.AjustVisualStyleColor()
      End Set
    End Property

    Protected Overrides Sub OnCheckedChanged(ByVal e As System.EventArgs)
      ' This flag is set only while the read-only branch reverts Checked; the reverting assignment
      ' re-enters this method and must be ignored.
      If m_Locked Then
        Return
      End If
      If m_ReadOnly = False Then
        MyBase.OnCheckedChanged(e)
        SetAllControls()
      Else
        ' Assigning Checked raises OnCheckedChanged again, so the lock makes that call return
        ' early; neither call raises the base event, so handlers never see the refused change.
        m_Locked = True
        Checked = Not Checked
        m_Locked = False
      End If
    End Sub

    Private Sub SetAllControls()
      ' No list was ever requested, so there are no controls to update.
      If Me.m_ControlList Is Nothing Then
        Return
      End If
      For Each li As CheckBoxlListItem In Me.m_ControlList
        Me.SetSingleControl(li)
      Next
    End Sub

    Public Sub SetSingleControl(ByVal ctl As CheckBoxlListItem)
      ' In the designer, toggling Checked leaves the listed controls' Enabled and Visible values
      ' untouched.
      If Me.DesignMode = True Then
        Return
      End If
      ' Items with None, or any value not tested here, are left unchanged. For example,
      ' EnabledWhenUnhecked with Checked = True sets Enabled to False.
      If ctl.ControlAction = CheckBoxControlAction.EnabledWhenChecked Then
        ctl.ControlItem.Enabled = Checked
      ElseIf ctl.ControlAction = CheckBoxControlAction.EnabledWhenUnhecked Then
        ctl.ControlItem.Enabled = Me.Checked = False
      ElseIf ctl.ControlAction = CheckBoxControlAction.VisibleWhenChecked Then
        ctl.ControlItem.Visible = Me.Checked
      ElseIf ctl.ControlAction = CheckBoxControlAction.VisibleWhenUnchecked Then
        ctl.ControlItem.Visible = Me.Checked = False
      End If
    End Sub

    Private Sub AjustVisualStyleColor()
      If m_UseGroupBoxForeColor Then
        ' The themed text colour is used only when visual styles are both supported by the OS and
        ' enabled by the user; otherwise DefaultForeColor applies.
        If Windows.Forms.VisualStyles.VisualStyleInformation.IsSupportedByOS AndAlso Windows.Forms.VisualStyles.VisualStyleInformation.IsEnabledByUser Then
          Dim renderer As New Windows.Forms.VisualStyles.VisualStyleRenderer(Windows.Forms.VisualStyles.VisualStyleElement.Button.GroupBox.Normal)
          MyBase.ForeColor = renderer.GetColor(Windows.Forms.VisualStyles.ColorProperty.TextColor)
        Else
          MyBase.ForeColor = DefaultForeColor
        End If
      Else
        MyBase.ForeColor = DefaultForeColor
      End If
    End Sub

    Private Sub CheckBox_SystemColorsChanged(ByVal sender As Object, ByVal e As EventArgs) _
      Handles Me.SystemColorsChanged
      ' The theme colour is re-read after a system colour change; without the option, the colour
      ' is left alone.
      If m_UseGroupBoxForeColor Then
        Me.AjustVisualStyleColor()
      End If
    End Sub


  End Class
End Namespace
