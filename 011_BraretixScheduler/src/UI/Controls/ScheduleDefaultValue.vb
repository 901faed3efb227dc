' A user control that shows a default-value editor in a group box and lays it out vertically or
' horizontally. Setting FlowDirection sets label widths, fixed height and group box style, then
' adjusts panel widths. Load fills Panels and re-applies the current direction so that layout
' reaches both panels. A DPI-based vertical height is computed only once, shared by every
' instance. The checkbox and type combo keep each other in step, with m_Manual stopping their
' handlers from re-entering each other.
Imports System.ComponentModel

Namespace UI.Controls
Public Class ScheduleDefaultValue
    '' Usuall Constants
    Private Const HorizontalMinWith As Integer = 150
    Private Const HorizontalMaxWith As Integer = 150
    Private Const HorizontalLabelWith As Integer = 40
    Private Const VerticalLabelWith As Integer = 57
    Private Const HorizontalHeight As Integer = 51
    '' Dpi scaling constants
    Protected Shared VerticalHeight As Integer = 104
    Protected Shared DpiChecked As Boolean = False
    '' Control arrays
    Private m_Panels As New List(Of Panel)
    '' Manual
    Private m_Manual As Boolean = False

#Region "Public properties"

    <Browsable(False),
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property Panels As List(Of Panel)
        Get
            ' Returns the live list, so whatever is added here is what the resize methods iterate.
            Return (m_Panels)
        End Get
    End Property

    <Category("Braretix"),
     Description("Define the flow direction"),
     DisplayName("Flow Direction"),
     DefaultValue(FlowDirection.TopDown)>
    Public Property FlowDirection As FlowDirection
        Get
            Return (Me.PanelBorderInGroupProperties.FlowDirection)
        End Get
        Set(value As FlowDirection)
            Me.PanelBorderInGroupProperties.FlowDirection = value
            ' Runs first because it sets the size limits and, in horizontal mode, the panel
            ' widths; GroupResize then only handles vertical widths.
            Me.ResizeLabels()
            Me.GroupResize()
        End Set
    End Property

    <Category("Braretix"),
     Description("Display Text"),
     DisplayName("Title"),
     DefaultValue("Schedule Default Value")>
    Public Property Title As String
        Set(value As String)
            Me.GroupBox.Text = value
        End Set
        Get
            Return (Me.GroupBox.Text)
        End Get
    End Property
#End Region

#Region "Constructor"
    Public Event ControlAreaMouseDown(sender As Object, e As MouseEventArgs)

#End Region

#Region "Event"

    '-----------------------------------------------------------------------------------------
    '
    Private Sub ScheduleDefaultValue_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ''
        Me.SetConstant()
        ''
        Me.BackColor = Tool.Color.BackColor()
        Me.Panels.Add(Me.PanelValueType) '' Disabled for Enum
        Me.Panels.Add(Me.PanelEnumDefaultValue) '' For Enum
        ' Self-assignment runs the setter now that Panels holds both panels; earlier layout calls
        ' found an empty list.
        Me.FlowDirection = Me.FlowDirection

        '' Check if background Color is already Override
        If ([Shared].Runtime.CustomizablePropertyManager.Exists(Me.GetType, "BackgroundColor")) Then
            ' Invoked after the default color is set, so the override is applied last.
            [Shared].Runtime.CustomizablePropertyManager.InvokeMethod("BackgroundColor", Me, New Object() {})
        End If
    End Sub

    Protected Sub SetConstant()
        '' Do the Dpi shit once
        If (Not DpiChecked) Then
            Dim i As Integer
            ''
            i = (Math.Max(96, Tool.RunTime.GetCurrentDpiInRegistry()) - 96) / 24
            ' Height grows with the cube of the step: 120 DPI gives 104 + 6 = 110, 144 DPI gives
            ' 104 + 8 * 6 = 152.
            VerticalHeight = 104 + ((i ^ 3) * 6)
            ''
            DpiChecked = True
        End If
        ''
    End Sub


    '-----------------------------------------------------------------------------------------
    '
    Private Sub GroupBox_MouseDown(sender As Object, e As MouseEventArgs) Handles MyBase.MouseDown, PanelBorderInGroupProperties.MouseDown, GroupBox.MouseDown, LabelValueType.MouseDown, LabelEnumDefaultValue.MouseDown
        ' Every listed source raises the event with this control as sender, not the inner control
        ' that was clicked.
        RaiseEvent ControlAreaMouseDown(Me, e)
    End Sub
    Private Sub GroupBox_Resize(sender As Object, e As EventArgs) Handles GroupBox.Resize
        Me.GroupResize()
    End Sub

    '-----------------------------------------------------------------------------------------
    '
    Private Sub GroupResize()
        ' Horizontal widths are set only from ResizeLabels, so a group box resize changes nothing
        ' in horizontal mode.
        If (Me.IsVertical()) Then Me.VerticalResize()
    End Sub

    '-----------------------------------------------------------------------------------------
    '
    Private Sub VerticalResize()
        ' For a client width of 300 and no padding, each panel becomes 288 wide; zero or negative
        ' results leave widths unchanged.
        Dim i As Integer = Me.GroupBox.ClientSize.Width - (Me.GroupBox.ContentPadding.Left + Me.GroupBox.ContentPadding.Right) - 12
        If (i > 0) Then For Each Panel As Panel In Me.Panels : Panel.Width = i : Next
    End Sub

    Private Function IsVertical() As Boolean
        Return (Me.FlowDirection = FlowDirection.TopDown OrElse Me.FlowDirection = FlowDirection.BottomUp)
    End Function

    '-----------------------------------------------------------------------------------------
    '
    Private Sub HorizontalResize()
        Dim i As Integer = (Me.GroupBox.Width - (Me.GroupBox.ContentPadding.Left + Me.GroupBox.ContentPadding.Right)) \ 4 - 12
        ' Min and max are both 150, so every panel ends up 150 wide whatever the computed value.
        i = Math.Max(HorizontalMinWith, Math.Min(i, HorizontalMaxWith))
        For Each Panel As Panel In Me.Panels : Panel.Width = i : Next
    End Sub


    '-----------------------------------------------------------------------------------------
    '
    Private Sub ResizeLabels()
        ' Labels get 57 in vertical mode and 40 in horizontal; UltraLabels docked Fill are skipped
        ' because docking sizes them.
        Dim i As Integer = IIf(Me.IsVertical(), VerticalLabelWith, HorizontalLabelWith)
        For Each Panel As Panel In Me.Panels
            For Each Control As Control In Panel.Controls
                If (TypeOf Control Is Label) Then
                    Control.Width = i
                ElseIf (TypeOf Control Is Infragistics.Win.Misc.UltraLabel AndAlso Control.Dock <> System.Windows.Forms.DockStyle.Fill) Then
                    Control.Width = i
                End If
            Next
        Next
        If (Me.IsVertical()) Then
            Me.MinimumSize = New Size(0, VerticalHeight)
            ' Equal minimum and maximum heights fix the control's height.
            Me.MaximumSize = New Size(2000, VerticalHeight)
            Me.GroupBox.ViewStyle = Infragistics.Win.Misc.GroupBoxViewStyle.Office2007
        Else
            Me.MinimumSize = New Size(0, HorizontalHeight)
            Me.MaximumSize = New Size(2000, HorizontalHeight)
            Me.HorizontalResize()
            Me.GroupBox.ViewStyle = Infragistics.Win.Misc.GroupBoxViewStyle.Default
            Me.GroupBox.BorderStyle = Infragistics.Win.Misc.GroupBoxBorderStyle.Rounded4
            Me.GroupBox.ContentAreaAppearance.BorderColor = System.Drawing.Color.LightBlue
            ' The title is cleared in horizontal mode and is not restored when switching back to
            ' vertical.
            Me.Title = ""
        End If
        '' Check if background Color is already Override
        If ([Shared].Runtime.CustomizablePropertyManager.Exists(Me.GetType, "BackgroundColor")) Then
            [Shared].Runtime.CustomizablePropertyManager.InvokeMethod("BackgroundColor", Me, New Object() {})
        End If

    End Sub


#Region "Value Type"

    Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox1.CheckedChanged
        If (Not Me.m_Manual) Then
            ' Set before changing the combo so ComboBoxType's handler does not reset the checkbox.
            Me.m_Manual = True
            ' i is the index of the "Null" item: with "Null" first, checked selects item 0 and
            ' unchecked item 1; otherwise checked selects item 1 and unchecked (1 + 1) Mod 2 = 0.
            Dim i As Integer = IIf(Me.ComboBoxType.Items(0).ToString() = "Null", 0, 1)
            Me.ComboBoxType.SelectedItem = Me.ComboBoxType.Items(IIf(Not Me.CheckBox1.Checked, (i + 1) Mod 2, i))
            Me.ComboBoxValue.Enabled = Not Me.CheckBox1.Checked
            If (Me.CheckBox1.Checked) Then
                ' Tag keeps the previous value so unchecking can restore it.
                Me.ComboBoxValue.Tag = Me.ComboBoxValue.SelectedItem
                Me.ComboBoxValue.SelectedItem = Nothing
            ElseIf (Me.ComboBoxValue.Tag IsNot Nothing) Then
                Me.ComboBoxValue.SelectedItem = Me.ComboBoxValue.Tag
            End If
            Me.m_Manual = False
        End If
    End Sub

    Private Sub ComboBoxType_SelectedValueChanged(sender As Object, e As EventArgs) Handles ComboBoxType.SelectedValueChanged
        If (Not Me.m_Manual) Then
            Me.m_Manual = True
            ' The checkbox follows whether the chosen type is "Null"; its handler fires but is
            ' skipped while m_Manual is set.
            Me.CheckBox1.Checked = (Me.ComboBoxType.Text = "Null")
            Me.m_Manual = False
        End If
    End Sub

#End Region

#End Region

End Class
End Namespace
