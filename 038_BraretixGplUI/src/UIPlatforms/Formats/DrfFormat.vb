' Edits a LonMark port format (DrfFormat) by working on the object returned by Clone() of the
' passed format, or on a new DrfFormat built from a selection dialog. GetEditedFormat hands back
' that working object. A checkbox drives AutoSelect and chooses whether the format's type name or
' format name is shown. Units are recomputed for the project's measurement system after every
' change. Application and ErrorProvider must be set by the host before these paths run.
Imports Braretix.Gpl.Model

Namespace UIPlatforms.Formats
Public Class DrfFormat
    Implements IFormatEditor

    Private m_Application As GplApplication
    Private m_DrfFormat As Shapes.Blocks.DrfFormat
    Private m_ErrorProvider As System.Windows.Forms.ErrorProvider

    Private Sub DrfFormat_Load(sender As Object, e As System.EventArgs) Handles Me.Load

    End Sub

#Region " IFormatEditor "

    Private ReadOnly Property FormatName As String Implements UIPlatforms.Formats.IFormatEditor.FormatName
        Get
            Return "LonMark Format"
        End Get
    End Property

    Private Property _Application As GplApplication Implements IFormatEditor.Application
        Get
            Return m_Application
        End Get
        Set(value As GplApplication)
            m_Application = value
        End Set
    End Property

    Private ReadOnly Property FormatTypeSupported As Type Implements UIPlatforms.Formats.IFormatEditor.FormatTypeSupported
        Get
            Return GetType(Shapes.Blocks.DrfFormat)
        End Get
    End Property

    Private Property _ErrorProvider As System.Windows.Forms.ErrorProvider Implements IFormatEditor.ErrorProvider
        Get
            Return m_ErrorProvider
        End Get
        Set(value As System.Windows.Forms.ErrorProvider)
            m_ErrorProvider = value
        End Set
    End Property

    Private ReadOnly Property Editor As Control Implements UIPlatforms.Formats.IFormatEditor.Editor
        Get
            Return Me
        End Get
    End Property

    Private Sub EditFormat(format As Shapes.Blocks.PortFormat) Implements UIPlatforms.Formats.IFormatEditor.EditFormat

        If (Not format Is Nothing) Then

            ' The cast throws if a PortFormat of another type is passed.
            m_DrfFormat = CType(format.Clone(), Shapes.Blocks.DrfFormat)

            If (Not m_DrfFormat.Format Is Nothing) Then

                chkAutoSelectFormat.Checked = m_DrfFormat.AutoSelect
                ' The same rule appears in the click and checkbox handlers: with auto-select on
                ' the type name is shown, otherwise the format name. Setting Checked here raises
                ' CheckedChanged when the value changes, which writes the same AutoSelect back.
                txtFormatName.Text = CType(IIf(chkAutoSelectFormat.Checked, m_DrfFormat.Format.TypeName, m_DrfFormat.Format.FormatName), String)

                DisplayUnits()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns the working object as is, or Nothing if EditFormat got Nothing and no format was
    ''' selected; validation is separate in IsFormatValid.
    ''' </summary>
    Private Function GetEditedFormat() As Shapes.Blocks.PortFormat Implements UIPlatforms.Formats.IFormatEditor.GetEditedFormat

        Return Me.m_DrfFormat
    End Function

    Private Function IsFormatValid() As Boolean Implements UIPlatforms.Formats.IFormatEditor.IsFormatValid

        ' The error is attached to the select button, since that is where a format is chosen.
        If (m_DrfFormat Is Nothing) OrElse (m_DrfFormat.Format Is Nothing) Then
            m_ErrorProvider.SetError(btnSelectDrfFormat, "A format must be selected.")

            Return False
        Else
            m_ErrorProvider.SetError(btnSelectDrfFormat, String.Empty)

            Return True
        End If

    End Function

    Private Function HasParameters() As Boolean Implements IFormatEditor.HasParameters
        Return True
    End Function

#End Region

#Region " Editor Events "

    Private Sub btnSelectFormat_Click(sender As System.Object, e As System.EventArgs) Handles btnSelectDrfFormat.Click

        Dim form As Braretix.Network.Win.Lon.DrfFormatSelection = New Braretix.Network.Win.Lon.DrfFormatSelection

        form.SetHelpFileContext(GplApplication.GetHelpFileNamePath(), "78")

        ' Preselects the current format in the dialog when one exists.
        If (Not Me.m_DrfFormat Is Nothing) AndAlso (Not Me.m_DrfFormat.Format Is Nothing) Then
            form.SelectedFormat = Me.m_DrfFormat.Format
        End If

        form.ShowDialog()
        form.Dispose()

        If form.DialogResult = System.Windows.Forms.DialogResult.OK Then

            ' The selection replaces the working object entirely; the shown name still follows the
            ' checkbox state.
            Me.m_DrfFormat = New Shapes.Blocks.DrfFormat(form.SelectedFormat)

            If (Me.m_DrfFormat Is Nothing) OrElse (Me.m_DrfFormat.Format Is Nothing) Then
                Me.txtFormatName.Text = String.Empty
            ElseIf chkAutoSelectFormat.Checked Then
                Me.txtFormatName.Text = Me.m_DrfFormat.Format.TypeName
            Else
                Me.txtFormatName.Text = Me.m_DrfFormat.Format.FormatName
            End If

            Me.DisplayUnits()

            ' A new selection clears any earlier "must be selected" error.
            Me.m_ErrorProvider.SetError(Me.btnSelectDrfFormat, String.Empty)
        End If

    End Sub

    Private Sub chkAutoSelectFormat_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkAutoSelectFormat.CheckedChanged

        ' With no format, toggling the checkbox changes neither the display nor the model.
        If (Not Me.m_DrfFormat Is Nothing) AndAlso (Not Me.m_DrfFormat.Format Is Nothing) Then

            If chkAutoSelectFormat.Checked Then
                Me.txtFormatName.Text = Me.m_DrfFormat.Format.TypeName
            Else
                Me.txtFormatName.Text = Me.m_DrfFormat.Format.FormatName
            End If

            Me.m_DrfFormat.AutoSelect = chkAutoSelectFormat.Checked

            DisplayUnits()

        End If

    End Sub

    Private Sub DisplayUnits()

        If (Not Me.m_DrfFormat Is Nothing) AndAlso (Not Me.m_DrfFormat.Format Is Nothing) Then
            ' Units depend on the project's measurement system, so m_Application must be set; with
            ' no format, txtUnits keeps its previous text.
            Me.txtUnits.Text = Me.m_DrfFormat.GetUnits(Me.m_Application.ProjectManager.Project.MeasurementSystem)
        End If

    End Sub

#End Region

End Class
End Namespace
