' Opens a small dialog that asks for a name and a Local or Shared section, then creates a register
' of the given type. Before creating it, the name is checked for uniqueness and the scene manager
' is asked whether the section has room. SceneManager and RegisterType must both be set before OK
' is pressed: the click reads the manager and instantiates the type. The new register is added to
' the manager and exposed through Register only after every check passes.
Imports System.Drawing
Imports System.Windows.Forms
Imports Braretix.Gpl.Model.Configuration.Common

Namespace UIPlatforms
''' <summary>
''' Asks the name and the section (local or shared) of a new SmartVue register, creates a register
''' of RegisterType and adds it to SceneManager. The BACnet and ShortStack limits and enumeration
''' filter configurators open it from their "add register" links.
''' </summary>
Public Class SmartVueRegisterCreator
    Inherits Form

    ''' <summary>
    ''' Set by the opener through SceneManager. btnOk_Click dereferences it without a null check.
    ''' </summary>
    Private m_SceneManager As SmartVueSceneManager
    Private m_RegisterType As Type
    ''' <summary>
    ''' Stays Nothing until a click passes every check, so Register is Nothing after Cancel or after
    ''' rejected attempts.
    ''' </summary>
    Private m_Register As SmartVueRegister

    Private ReadOnly txtName As New TextBox()
    Private ReadOnly cboSection As New ComboBox()
    ''' <summary>
    ''' btnOk has no DialogResult of its own. A failed check returns from the click and leaves the
    ''' dialog open for another try.
    ''' </summary>
    Private WithEvents btnOk As New Button()
    Private ReadOnly btnCancel As New Button()

    Public Sub New()
        Me.Text = "New Register"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MinimizeBox = False
        Me.MaximizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ClientSize = New Size(300, 105)

        Dim lblName As New Label() With {.Text = "Name:", .Location = New Point(10, 14), .AutoSize = True}
        txtName.Location = New Point(80, 10)
        txtName.Width = 205
        Dim lblSection As New Label() With {.Text = "Section:", .Location = New Point(10, 43), .AutoSize = True}
        cboSection.Location = New Point(80, 39)
        cboSection.Width = 205
        cboSection.DropDownStyle = ComboBoxStyle.DropDownList
        cboSection.Items.AddRange(New Object() {"Local", "Shared"})
        ' Local is preselected. The list style allows only the two items, so SelectedIndex is
        ' always 0 or 1.
        cboSection.SelectedIndex = 0

        btnOk.Text = "OK"
        btnOk.Location = New Point(129, 72)
        btnCancel.Text = "Cancel"
        btnCancel.Location = New Point(210, 72)
        btnCancel.DialogResult = DialogResult.Cancel

        Me.Controls.AddRange(New Control() {lblName, txtName, lblSection, cboSection, btnOk, btnCancel})
        Me.AcceptButton = btnOk
        Me.CancelButton = btnCancel
    End Sub

    Public Property SceneManager As SmartVueSceneManager
        Get
            Return m_SceneManager
        End Get
        Set(value As SmartVueSceneManager)
            m_SceneManager = value
        End Set
    End Property

    ''' <summary>
    ''' The type of register to create, e.g. SmartVueValueRegister.
    ''' </summary>
    Public Property RegisterType As Type
        Get
            Return m_RegisterType
        End Get
        Set(value As Type)
            m_RegisterType = value
        End Set
    End Property

    ''' <summary>
    ''' The register created when the dialog closed with OK; Nothing otherwise.
    ''' </summary>
    Public ReadOnly Property Register As SmartVueRegister
        Get
            Return m_Register
        End Get
    End Property

    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        Dim name As String = txtName.Text.Trim()
        ' Index 1 ("Shared") maps to SharedRegisters. Any other index, including the default 0,
        ' maps to StandardRegisters.
        Dim section As SmartVueRegisterSection = If(cboSection.SelectedIndex = 1, SmartVueRegisterSection.SharedRegisters, SmartVueRegisterSection.StandardRegisters)
        Dim message As String = Nothing

        ' The name is trimmed first, so a name of only spaces counts as empty.
        If name.Length = 0 Then
            MessageBox.Show("The name cannot be empty.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If
        ' Names are compared ignoring case under the invariant culture and only against registers
        ' visible to the user. For example, "Temp" is rejected when a visible "TEMP" exists, but a
        ' hidden register of the same name does not block it.
        If m_SceneManager.GetAllRegisters().Exists(Function(r) r.IsVisibleToUser AndAlso String.Equals(r.Name.Value, name, StringComparison.InvariantCultureIgnoreCase)) Then
            MessageBox.Show(String.Format("The name '{0}' is already in use.", name), Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If
        ' CanAddNewRegister fills message through its ByRef argument when it refuses, and that
        ' text is shown as is.
        If Not m_SceneManager.CanAddNewRegister(section, message) Then
            MessageBox.Show(message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If

        ' RegisterType needs a public parameterless constructor and must derive from
        ' SmartVueRegister; otherwise Activator or CType throws here.
        Dim newRegister As SmartVueRegister = CType(Activator.CreateInstance(m_RegisterType), SmartVueRegister)
        newRegister.Name.Value = name
        newRegister.Section = section
        ' The register joins the manager before the result is set, so it exists in the scene even
        ' if the opener ignores Register.
        m_SceneManager.AddRegister(newRegister)
        m_Register = newRegister

        ' Setting DialogResult on a modal form closes it with OK.
        Me.DialogResult = DialogResult.OK
    End Sub
End Class
End Namespace
