Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Shared.Properties
Imports Braretix.Network.Win
Imports Braretix.Network.Win.UIGeneration

''' <summary>
''' A dialog used to configure remote device duplication parameters such as the new ip address for the duplicated device
''' </summary>
''' <remarks></remarks>
Public Class BacnetIPRemoteDeviceDuplicateForm
  ''' <summary>
  ''' The duplicate parameters
  ''' </summary>
  ''' <remarks></remarks>
  Private m_Parameters As BacnetIPRemoteDeviceDuplicateParameters

  ''' <summary>
  ''' Gets the configured parameters
  ''' </summary>
  ''' <value></value>
  ''' <remarks></remarks>
  Public ReadOnly Property Parameters() As BacnetIPRemoteDeviceDuplicateParameters
    Get
      Return (m_Parameters)
    End Get
  End Property

  ''' <summary>
  ''' Initializes a new instance of the <see cref="BacnetIPRemoteDeviceDuplicateForm"></see> class.
  ''' </summary>
  ''' <param name="parameters">the duplicate parameters</param>
  ''' <remarks></remarks>
  Public Sub New(ByVal parameters As BacnetIPRemoteDeviceDuplicateParameters)

    MyBase.New()

    'This call is required by the Windows Form Designer.
    InitializeComponent()

    ' The parameters argument must not be Nothing, because its name sets the title before the
    ' field is assigned.
    Me.Text = parameters.Name.Value

    ' Add any initialization after the InitializeComponent() call.
    m_Parameters = parameters
  End Sub

  Private Sub BacnetIPRemoteDeviceDuplicationForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    Dim builder As DynamicUIBuilder = New DynamicUIBuilder With {.RootControlBackColor = pnlEditors.BackColor}
    CType(builder.PropertyContainerBuilder, TablePropertyContainerUIBuilder).EditorsSpacing = 8
    builder.BuildUI(Me.pnlEditors, m_Parameters)

    ' Set proper form size.
    Dim widthDelta As Integer = ClientSize.Width + pnlEditors.Controls(0).GetPreferredSize(Size.Empty).Width - pnlEditors.Width
    ' The client size grows by the editor's preferred size beyond the panel, plus padding and
    ' margins. BuildUI must have added at least one control.
    Dim heightDelta As Integer = ClientSize.Height + pnlEditors.Controls(0).GetPreferredSize(Size.Empty).Height - pnlEditors.Height

    ClientSize = New Size(widthDelta + pnlEditors.Padding.Left + pnlEditors.Padding.Right + pnlEditors.Controls(0).Margin.Left + pnlEditors.Controls(0).Margin.Right,
                          heightDelta + pnlEditors.Padding.Top + pnlEditors.Padding.Bottom + pnlEditors.Controls(0).Margin.Top + pnlEditors.Controls(0).Margin.Bottom)

    ' Recentre the form because resizing moved it off centre.
    CenterToParent()
  End Sub

  Private Sub BacnetIPRemoteDeviceDuplicationForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
    Try
      ' Verification that all properties are valid.
      Me.Parameters.ValidateProperties()
    Catch ex As Exception
      ' A failed validation cancels any close, including one after Cancel has reverted the values.
      MessageBox.Show(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
      e.Cancel = True
    End Try
  End Sub

  ''' <summary>
  ''' The focus change and DoEvents push the editor's pending value into the parameters before the
  ''' error check.
  ''' </summary>
  Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
    ' Force value to update.
    Me.btnOK.Focus()
    Application.DoEvents()

    ' Nothing is saved while any editor shows an error, and the dialog stays open.
    If Not ObjectBindingHelper.IsChildInError(Me.pnlEditors) Then
      ' Nothing is saved while the properties fail validation, and the dialog stays open.
      Try
        Me.Parameters.ValidateProperties()
      Catch ex As Exception
        MessageBox.Show(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Return
      End Try

      ' Set DialogResult.
      Me.DialogResult = DialogResult.OK

      ' Save Properties Modifiying Prj Objt
      Me.Parameters.Save()

      ' Close form.
      Me.Close()
    End If
  End Sub

  ''' <summary>
  ''' Edits are reverted before closing, so validation in FormClosing sees the restored values.
  ''' </summary>
  Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
    ' Set DialogResult.
    Me.DialogResult = DialogResult.Cancel

    ' Cancel modifications.
    Me.Parameters.Cancel()

    ' Close form.
    Me.Close()
  End Sub

End Class
