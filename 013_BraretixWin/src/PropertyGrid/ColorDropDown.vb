' Combines a color swatch, a text box and a combo-style drop-down button into one color picker.
' Color holds the committed value: setting it updates the swatch and text and raises ColorChanged.
' Typing only previews the parsed color in the swatch until the text box validates, which then
' sets Color and raises ColorValidated. The button opens the standard ColorEditor through the
' nested EditorService, which hosts the editor's UI in a borderless DropDownForm and blocks in a
' message loop until that form hides.
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Windows.Forms.VisualStyles
Imports System.Drawing.Design
Imports System.Globalization
Imports System.Runtime.InteropServices

Namespace PropertyGrid
<DefaultPropertyAttribute("Color"), DefaultEventAttribute("ColorChanged")> Public Class ColorDropDown
  Inherits Control

  Private m_Color As Color = Color.Empty
  Private m_ComboBoxState As ComboBoxState = ComboBoxState.Normal
  ''' <summary>
  ''' Created once per control and reused for every drop-down, so its Canceled flag reflects only
  ''' the most recent DropDownControl call.
  ''' </summary>
  Private m_EditorService As EditorService
  ''' <summary>
  ''' Shared by all instances and filled once by the shared constructor.
  ''' </summary>
  Shared s_AutoComplete As AutoCompleteStringCollection
  ''' <summary>
  ''' Replaced in the constructor by the current culture's list separator, so RGB text follows local
  ''' conventions.
  ''' </summary>
  Private m_ListDelimiter As String = ","
  ''' <summary>
  ''' Zero leaves the drop-down form at the size taken from the editor's UI; a positive value
  ''' overrides its width in PositionDropDownHolder.
  ''' </summary>
  Private _DropDownWidth As Integer

  Public Event ColorChanged(ByVal sender As Object, ByVal e As System.EventArgs)
  Public Event ColorValidated(ByVal sender As Object, ByVal e As System.EventArgs)

  ''' <summary>
  ''' Hides the base Enabled so that the child controls follow the parent's state and the button
  ''' repaints.
  ''' </summary>
  <Category("")>
  Public Overloads Property Enabled() As Boolean
    Get
      Return MyBase.Enabled
    End Get
    Set(value As Boolean)
      MyBase.Enabled = value
      Me.ColorSwatch.Enabled = value
      Me.TextBox1.Enabled = value
      Me.DropDownButton.Enabled = value
      Me.DropDownButton.Invalidate()
    End Set
  End Property

  Public Property Color() As Color
    Get
      Return Me.m_Color
    End Get
    Set(ByVal value As Color)
      ' m_Updating ignores any nested set made by a ColorChanged handler while this update is
      ' still running.
      If Not Me.m_Updating Then
        Me.m_Updating = True
        Me.m_Color = value
        Me.ColorSwatch.BackColor = value
        If m_Color.IsEmpty Then
          ' An empty color whose Name is "0" clears the text; any other empty color shows its
          ' name.
          If (Me.m_Color.Name = "0") Then
            Me.TextBox1.Text = String.Empty
          Else
            Me.TextBox1.Text = Me.m_Color.Name
          End If
        ElseIf Me.m_Color.IsKnownColor Or Me.m_Color.IsNamedColor Or Me.m_Color.IsSystemColor Then
          Me.TextBox1.Text = Me.m_Color.Name
        Else
          ' Unnamed colors show as R, G and B separated by the list delimiter plus a space, e.g.
          ' delimiter "," with 10, 20, 30 gives "10, 20, 30"; alpha is not written.
          Me.TextBox1.Text = String.Format("{1}{0} {2}{0} {3}", Me.m_ListDelimiter, Me.m_Color.R, Me.m_Color.G, Me.m_Color.B)
        End If
        RaiseEvent ColorChanged(Me, New EventArgs)
        Me.m_Updating = False
      End If
    End Set
  End Property

  ''' <summary>
  ''' Reads and writes the text box directly; setting it only previews the swatch and does not
  ''' change Color until the text box validates.
  ''' </summary>
  Public Overrides Property Text() As String
    Get
      Return Me.TextBox1.Text
    End Get
    Set(ByVal value As String)
      Me.TextBox1.Text = value
    End Set
  End Property

  Public Property DropDownWidth() As Integer
    Get
      Return _DropDownWidth
    End Get
    Set(ByVal value As Integer)
      _DropDownWidth = value
    End Set
  End Property

  Private m_Updating As Boolean

  ''' <summary>
  ''' Fills the shared autocomplete source with every KnownColor name, sorted alphabetically, once
  ''' per application.
  ''' </summary>
  Shared Sub New()
    s_AutoComplete = New AutoCompleteStringCollection

    Dim list As New List(Of String)
    Dim kc As String() = [Enum].GetNames(GetType(KnownColor))
    For Each item As String In kc
      list.Add(item)
    Next
    list.Sort()
    s_AutoComplete.AddRange(list.ToArray)
  End Sub


#Region " Constructor "

  Public Sub New()
    InitializeComponent()
    Me.m_ListDelimiter = CultureInfo.CurrentCulture.TextInfo.ListSeparator
    Me.m_EditorService = New EditorService(Me)

    Me.TextBox1.AutoCompleteCustomSource = s_AutoComplete
    Me.TextBox1.AutoCompleteMode = AutoCompleteMode.Append
    Me.TextBox1.AutoCompleteSource = AutoCompleteSource.CustomSource
    ' Called once by hand so the text box is laid out before any size change occurs.
    ColorDropDown_SizeChanged(Me, EventArgs.Empty)
  End Sub

#End Region

#Region " Child Control SizeChanged Handlers "

  Private Sub ColorDropDown_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
		' The text box sits 5 px right of the swatch and is centred vertically; its width is
		' whatever the padding, button, swatch and gap leave, e.g. width 200, no padding, button
		' 17, swatch 24 gives 154.
		Me.TextBox1.SetBounds(Me.ColorSwatch.Right + 5, ((ClientSize.Height - Me.TextBox1.Height) * 0.5), ClientSize.Width - Me.Padding.Left - Me.Padding.Right - Me.DropDownButton.Width - Me.ColorSwatch.Width - 5, Me.TextBox1.Height)
  End Sub

#End Region

#Region " DropDown Button "

  Private Sub DropDownButton_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles DropDownButton.Paint
    ' m_ComboBoxState is changed by the mouse handlers below, which invalidate the button so it
    ' repaints here.
    ComboBoxRenderer.DrawDropDownButton(e.Graphics, Me.DropDownButton.ClientRectangle, Me.m_ComboBoxState)
  End Sub

  Private Sub DropDownButton_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DropDownButton.MouseDown
    If Me.Enabled Then
      Me.m_ComboBoxState = ComboBoxState.Pressed
    Else
      Me.m_ComboBoxState = ComboBoxState.Disabled
    End If
    Me.DropDownButton.Invalidate()
  End Sub

  Private Sub DropDownButton_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DropDownButton.MouseUp
    If Me.Enabled Then
      Me.m_ComboBoxState = ComboBoxState.Normal
    Else
      Me.m_ComboBoxState = ComboBoxState.Disabled
    End If
    Me.DropDownButton.Invalidate()
  End Sub

  Private Sub DropDownButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DropDownButton.Click
    Me.ShowDropDown()
  End Sub

#End Region

#Region " TextBox1 "

  Private Sub TextBox1_TextChanged(sender As Object, e As EventArgs) Handles TextBox1.TextChanged
    ' Only the swatch previews the typed color; m_Color and the events wait for Validated.
    Me.ColorSwatch.BackColor = [Shared].Tools.ColorTools.FromString(Me.TextBox1.Text)
  End Sub

  Private Sub ShowDropDown()
    Try
      Dim cer As New ColorEditor
      ' The editor asks m_EditorService for IWindowsFormsEditorService and calls DropDownControl,
      ' which returns only after the drop-down form hides.
      Dim newColor As Object = cer.EditValue(m_EditorService, Me.Color)

      ' A drop-down dismissed without CloseDropDown counts as cancelled and leaves Color
      ' unchanged; an exception thrown by the editor also leaves Color unchanged and is not
      ' propagated.
      If newColor IsNot Nothing AndAlso Not Me.m_EditorService.Canceled Then
        Me.Color = CType(newColor, Color)
      End If

    Catch ex As Exception
    End Try
  End Sub

  Private Sub TextBox1_KeyUp(sender As Object, e As KeyEventArgs) Handles TextBox1.KeyUp
    ' Forwards key releases from the text box so that KeyUp handlers attached to this control see
    ' them.
    MyBase.OnKeyUp(e)
  End Sub

  Private Sub TextBox1_Validated(sender As Object, e As EventArgs) Handles TextBox1.Validated
    Dim clr As Color = [Shared].Tools.ColorTools.FromString(TextBox1.Text)
    ' Setting Color before raising ColorValidated means listeners already read the parsed value,
    ' and ColorChanged has fired first.
    Me.Color = clr
    RaiseEvent ColorValidated(Me, EventArgs.Empty)
  End Sub

#End Region

#Region " ColorSwatch ( Picturebox ) "

  ''' <summary>
  ''' Clicks on any child are re-raised as this control's Click; a button click therefore raises
  ''' Click in addition to opening the drop-down.
  ''' </summary>
  Private Sub ColorSwatch_Click(sender As Object, e As EventArgs) Handles DropDownButton.Click, ColorSwatch.Click, TextBox1.Click
    Me.OnClick(e)
  End Sub

#End Region


#Region " Private Class EditorService "

	Private Class EditorService
		Implements Windows.Forms.Design.IWindowsFormsEditorService, IServiceProvider

		Public ReadOnly Property Canceled() As Boolean
			Get
				Return m_Canceled
			End Get
		End Property

		Public ReadOnly Property ColorPicker() As ColorDropDown
			Get
				Return Me.m_Picker
			End Get
		End Property

		Private m_Picker As ColorDropDown
		Private m_DropDownHolder As DropDownForm
		Private m_Canceled As Boolean

		Public Sub New(ByVal owner As ColorDropDown)
			Me.m_Picker = owner
		End Sub

		Public Sub CloseDropDown() Implements System.Windows.Forms.Design.IWindowsFormsEditorService.CloseDropDown
			If Me.m_DropDownHolder IsNot Nothing Then
				Me.m_DropDownHolder.CloseDropDown()
			End If
		End Sub

		''' <summary>
		''' Builds a fresh holder for each call, sized to the editor's control, owned by the
		''' top-level form when that is a Form, and placed next to the picker. It then blocks in
		''' DoModalLoop until the holder hides, records whether it was cancelled and disposes it.
		''' </summary>
		Public Sub DropDownControl(ByVal control As System.Windows.Forms.Control) Implements System.Windows.Forms.Design.IWindowsFormsEditorService.DropDownControl
			Me.m_Canceled = False
			Me.m_DropDownHolder = New DropDownForm
			Me.m_DropDownHolder.BackColor = SystemColors.Window
			Me.m_DropDownHolder.Bounds = control.Bounds
			Me.m_DropDownHolder.SetControl(control)
			Dim parentForm As Control = GetParentForm(Me.m_Picker)
			If (Not parentForm Is Nothing) AndAlso (TypeOf parentForm Is Form) Then
				Me.m_DropDownHolder.Owner = CType(parentForm, Form)
			End If
			Me.PositionDropDownHolder()
			Me.m_DropDownHolder.Show()
			control.Focus()
			Me.DoModalLoop()
			Me.m_Canceled = Me.m_DropDownHolder.Canceled
			Me.m_DropDownHolder.Dispose()
			Me.m_DropDownHolder = Nothing
		End Sub

		Public Function ShowDialog(ByVal dialog As System.Windows.Forms.Form) As System.Windows.Forms.DialogResult Implements System.Windows.Forms.Design.IWindowsFormsEditorService.ShowDialog
			' Only drop-down editing is supported; an editor that asks for a modal dialog gets
			' this exception.
			Throw (New NotSupportedException)
		End Function

		Public Function GetService(ByVal serviceType As System.Type) As Object Implements System.IServiceProvider.GetService
			' Answers only requests for IWindowsFormsEditorService, with itself; every other
			' service type returns Nothing.
			If serviceType.Equals(GetType(System.Windows.Forms.Design.IWindowsFormsEditorService)) Then
				Return Me
			End If
			Return Nothing
		End Function

		Private Sub DoModalLoop()
			' Pumps messages while the holder is visible; the wait returns after 5 ms or earlier
			' when a message matching the wake mask arrives, which stops the loop spinning at full
			' speed.
			Do While Me.m_DropDownHolder.Visible
				Application.DoEvents()
				MsgWaitForMultipleObjects(1, IntPtr.Zero, 1, 5, &HFF)
			Loop
		End Sub

		Private Sub PositionDropDownHolder()
			Dim p As Point = Me.m_Picker.Parent.PointToScreen(Me.m_Picker.Location)
			Dim workingArea As Rectangle = Screen.PrimaryScreen.WorkingArea
			' Width is applied before clamping so the horizontal checks use the final width.
			If Me.m_Picker.DropDownWidth > 0 Then Me.m_DropDownHolder.Width = Me.m_Picker.DropDownWidth
			If (p.X < workingArea.X) Then
				p.X = workingArea.X
			ElseIf (p.X + Me.m_DropDownHolder.Width > workingArea.Right) Then
				p.X = workingArea.Right - Me.m_DropDownHolder.Width
			End If
			' Opens below the picker unless it would pass the primary screen's working-area
			' bottom, then above it, e.g. bottom 1040, picker at Y 900, height 21, holder 200:
			' 1121 > 1040, so Y becomes 700.
			If (p.Y + Me.m_Picker.Height + Me.m_DropDownHolder.Height > workingArea.Bottom) Then
				p.Offset(0, -Me.m_DropDownHolder.Height)
			Else
				p.Offset(0, Me.m_Picker.Height)
			End If
			Me.m_DropDownHolder.Location = p
		End Sub

		''' <summary>
		''' Walks Parent links to the topmost control; a control with no parent is returned itself.
		''' </summary>
		Private Function GetParentForm(ByVal ctl As Control) As Control
			Do
				If (ctl.Parent Is Nothing) Then
					Return ctl
				End If
				ctl = ctl.Parent
			Loop
		End Function

		Private Declare Function MsgWaitForMultipleObjects Lib "User32" (ByVal nCount As Integer, ByVal pHandles As IntPtr, ByVal bWaitAll As Short, ByVal dwMilliseconds As Integer, ByVal dwWakeMask As Integer) As Integer
	End Class

#End Region

#Region " DropDownForm "

  ''' <summary>
  ''' Borderless, taskbar-less host for the editor's UI; KeyPreview lets Escape reach OnKeyDown even
  ''' while a child control has focus.
  ''' </summary>
  Private Class DropDownForm
    Inherits System.Windows.Forms.Form

    Public Sub New()

      Me.FormBorderStyle = Windows.Forms.FormBorderStyle.None
      Me.ShowInTaskbar = False
      Me.KeyPreview = True
      Me.StartPosition = FormStartPosition.Manual
      Dim innerPanel As New Panel
      AddHandler innerPanel.ControlAdded, AddressOf Me.Panel_ControlAdded
      innerPanel.BorderStyle = Windows.Forms.BorderStyle.FixedSingle
      Me.Controls.Add(innerPanel)
      innerPanel.Dock = DockStyle.Fill

    End Sub

    Private m_colorUI As Control
    Private m_tabCtrl As TabControl
    ''' <summary>
    ''' Fires when SetControl adds the editor UI; only a first child whose type name is "ColorUI" is
    ''' handled. That UI and its first child, cast to TabControl, are docked to fill, and the form's
    ''' height becomes the UI height plus 8.
    ''' </summary>
    Private Sub Panel_ControlAdded(sender As Object, e As EventArgs)
      Dim pnl As Control = CType(sender, Control)
      If pnl IsNot Nothing AndAlso pnl.Controls.Count <> 0 AndAlso pnl.Controls(0).GetType.Name = "ColorUI" Then
        m_colorUI = pnl.Controls(0)
        m_colorUI.Dock = DockStyle.Fill
        m_tabCtrl = DirectCast(m_colorUI.Controls(0), TabControl)
        m_tabCtrl.Dock = DockStyle.Fill
        pnl.FindForm.ClientSize = New Size(pnl.ClientSize.Width, m_colorUI.Height + 8)
      End If
    End Sub

    Public Sub SetControl(colorUI As Control)
      CType(Me.Controls(0), Panel).Controls.Add(colorUI)
    End Sub

    Public ReadOnly Property Canceled() As Boolean
      Get
        Return Me._Canceled
      End Get
    End Property

    Private _Canceled, _CloseDropDownCalled As Boolean

    ''' <summary>
    ''' Setting the flag before hiding keeps OnDeactivate from marking the result as cancelled.
    ''' </summary>
    Public Sub CloseDropDown()
      _CloseDropDownCalled = True
      Me.Hide()
    End Sub

    Protected Overrides Sub OnKeyDown(kevent As System.Windows.Forms.KeyEventArgs)
      MyBase.OnKeyDown(kevent)
      If kevent.Modifiers = Keys.None AndAlso kevent.KeyCode = Keys.Escape Then
        ' Escape hides the form without setting _CloseDropDownCalled.
        Me.Hide()
      End If
    End Sub

    ''' <summary>
    ''' Losing activation always hides the form, which ends DoModalLoop; it counts as cancelled
    ''' unless CloseDropDown ran first.
    ''' </summary>
    Protected Overrides Sub OnDeactivate(e As System.EventArgs)
      Me.Owner = Nothing
      MyBase.OnDeactivate(e)
      If Not _CloseDropDownCalled Then
        _Canceled = True
      End If
      Me.Hide()
    End Sub

  End Class


#End Region

End Class
End Namespace
