' Hosts the enumeration filter configurator in a fixed dialog built in code. The Scene setter
' passes the scene to the configurator as well, so Scene must be set before Load. Load ticks the
' list items whose stored filter bit is set. OK saves only when the availability panel reports no
' error, and every close, after OK or Cancel, calls the panel's Cancel. Saving writes the filter
' bits and a text summary of the filter into the scene.
Imports Braretix.Gpl.Model.Configuration.Common

Namespace UIPlatforms.Bacnet
''' <summary>
''' Dialog hosting the Bacnet SmartVueEnumerationFilterConfigurator: it writes the chosen filter bits
''' and a readable summary back to the scene (as 039's IPSmartVueEnumerationFilterConfiguration).
''' </summary>
Public Class SmartVueEnumerationFilterConfiguration
    Inherits System.Windows.Forms.Form

    Private m_Scene As SmartVueScene
    Friend WithEvents SmartVueEnumerationFilterConfigurator1 As New SmartVueEnumerationFilterConfigurator()
    Friend WithEvents OK_Button As New System.Windows.Forms.Button()
    Friend WithEvents Cancel_Button As New System.Windows.Forms.Button()

    Public Sub New()
        Me.SuspendLayout()
        Me.SmartVueEnumerationFilterConfigurator1.Location = New System.Drawing.Point(3, 2)
        Me.SmartVueEnumerationFilterConfigurator1.Size = New System.Drawing.Size(365, 235)
        Me.OK_Button.Text = "OK"
        Me.OK_Button.Location = New System.Drawing.Point(212, 243)
        Me.Cancel_Button.Text = "Cancel"
        Me.Cancel_Button.Location = New System.Drawing.Point(293, 243)
        ' Only Cancel has a DialogResult, so it closes the dialog by itself; OK has none, so its
        ' click handler decides whether the dialog closes.
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.AcceptButton = Me.OK_Button
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(371, 275)
        Me.Controls.Add(Me.SmartVueEnumerationFilterConfigurator1)
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.Cancel_Button)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Enumeration Filter Configuration"
        Me.ResumeLayout(False)
    End Sub

    Public Property Scene() As SmartVueScene
        Get
            Return m_Scene
        End Get
        Set(value As SmartVueScene)
            ' Keeps the dialog's scene and the configurator's scene the same object.
            m_Scene = value
            Me.SmartVueEnumerationFilterConfigurator1.Scene = value
        End Set
    End Property

    Private Sub SmartVueEnumerationFilterConfiguration_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim iCount As Integer = Me.SmartVueEnumerationFilterConfigurator1.clbMembers.Items.Count
        Me.SmartVueEnumerationFilterConfigurator1.pnlAvailabilityFilter.Save()
        For iIndex As Integer = 0 To m_Scene.EnumerationFilterSelection.Value.Bits.Count - 1
            ' Bits past the end of the list are ignored; with 10 bits and 8 items, bits 8 and 9
            ' are never shown.
            If m_Scene.EnumerationFilterSelection.Value.Bits(iIndex).Value AndAlso iIndex < iCount Then
                Me.SmartVueEnumerationFilterConfigurator1.clbMembers.SetItemCheckState(iIndex, System.Windows.Forms.CheckState.Checked)
            End If
        Next iIndex
    End Sub

    Private Sub SmartVueEnumerationFilterConfiguration_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        ' Runs on every close, including after OK has already saved.
        Me.SmartVueEnumerationFilterConfigurator1.pnlAvailabilityFilter.Cancel()
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' While the availability panel reports an error, clicking OK does nothing and the dialog
        ' stays open.
        If Not Me.SmartVueEnumerationFilterConfigurator1.pnlAvailabilityFilter.IsInError Then
            Me.SaveFilterConfiguration()
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub SaveFilterConfiguration()
        Me.SmartVueEnumerationFilterConfigurator1.pnlAvailabilityFilter.Save()
        ' There are three outcomes: filter disabled gives "No Filters"; a static filter stores the
        ' ticked bits and their names; otherwise the filter register's name is stored.
        If m_Scene.EnableEnumerationFilter.Value Then
            If m_Scene.IsStaticEnumerationFilter.Value Then
                ' Resetting first clears bits for items that were unticked, so only the current
                ' ticks remain set.
                m_Scene.EnumerationFilterSelection.Value.Reset()
                Dim sEnumerationFilterText As String = String.Empty
                For Each iIndex As Integer In Me.SmartVueEnumerationFilterConfigurator1.clbMembers.CheckedIndices
                    ' Item names are joined with semicolons; ticking "Off" and "On" gives
                    ' "Off;On".
                    If String.IsNullOrEmpty(sEnumerationFilterText) Then
                        sEnumerationFilterText = CStr(Me.SmartVueEnumerationFilterConfigurator1.clbMembers.Items(iIndex))
                    Else
                        sEnumerationFilterText &= ";" & Me.SmartVueEnumerationFilterConfigurator1.clbMembers.Items(iIndex)
                    End If
                    ' Bit index equals list index, the same mapping that Load uses to tick the
                    ' items.
                    m_Scene.EnumerationFilterSelection.Value.Bits(iIndex).Value = True
                Next
                ' Saved after every bit is set, and before the text filter is written.
                m_Scene.EnumerationFilterSelection.Save()
                m_Scene.TextFilter.Value = sEnumerationFilterText
            Else
                ' CType throws if the register's value is not a SmartVueRegister.
                m_Scene.TextFilter.Value = CType(m_Scene.FilterRegister.Value, SmartVueRegister).Name.Value
            End If
        Else
            m_Scene.TextFilter.Value = "No Filters"
        End If
    End Sub
End Class
End Namespace
