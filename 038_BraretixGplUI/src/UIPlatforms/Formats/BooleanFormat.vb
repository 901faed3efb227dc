' A Windows Forms editor for a boolean port format: the user picks a preset true/false pair from a
' combo box or types the two texts directly. Choosing a preset splits it into the two text boxes,
' and typing re-syncs the combo to a matching preset or clears it. EditFormat loads an existing
' format into the controls. IsFormatValid reports problems through the ErrorProvider, which the
' host must assign first. GetEditedFormat builds a new model format from the trimmed texts. The
' preset list is filled once, by whichever of Load or EditFormat runs first.
Imports Braretix.Gpl.Model.Shapes.Blocks

Namespace UIPlatforms.Formats
Public Class BooleanFormat
    Implements IFormatEditor

#Region "Private Members"
    Private m_Application As GplApplication
    Private m_ErrorProvider As ErrorProvider
    ''' <summary>
    ''' Both Load and EditFormat call LoadDefaultItems, so this flag stops a second fill from
    ''' resetting the selection to index 0 and overwriting texts that EditFormat already loaded.
    ''' </summary>
    Private m_DefaultItemsLoaded As Boolean
#End Region

#Region "Construction"
    Public Sub New()
        MyBase.New

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

    End Sub
#End Region

#Region "Implements IFormatEditor"
    Private ReadOnly Property FormatName As String Implements IFormatEditor.FormatName
        Get
            Return "Boolean"
        End Get
    End Property

    Private Property Application As GplApplication Implements IFormatEditor.Application
        Get
            Return m_Application
        End Get
        Set(value As GplApplication)
            m_Application = value
        End Set
    End Property

    Private ReadOnly Property FormatTypeSupported As Type Implements IFormatEditor.FormatTypeSupported
        Get
            Return GetType(Braretix.Gpl.Model.Shapes.Blocks.BooleanFormat)
        End Get
    End Property

    Private Property ErrorProvider As System.Windows.Forms.ErrorProvider Implements IFormatEditor.ErrorProvider
        Get
            Return m_ErrorProvider
        End Get
        Set(value As System.Windows.Forms.ErrorProvider)
            m_ErrorProvider = value
        End Set
    End Property

    Private ReadOnly Property Editor As Control Implements IFormatEditor.Editor
        Get
            Return Me
        End Get
    End Property

    Private Sub TextFormat_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load

        LoadDefaultItems()

    End Sub

    Private Sub LoadDefaultItems()

        If Not m_DefaultItemsLoaded Then

            cboDefaultText.Items.Clear()

            cboDefaultText.Items.Add("TRUE / FALSE")
            cboDefaultText.Items.Add("ON / OFF")
            cboDefaultText.Items.Add("YES / NO")
            cboDefaultText.Items.Add("MANUAL / AUTO")
            cboDefaultText.Items.Add("START / STOP")

            ' Selecting index 0 raises SelectedIndexChanged, which fills the text boxes with
            ' "TRUE" and "FALSE", so a fresh editor starts with a valid pair.
            cboDefaultText.SelectedIndex = 0

            m_DefaultItemsLoaded = True

        End If

    End Sub

    Private Sub EditFormat(ByVal format As PortFormat) Implements IFormatEditor.EditFormat

        LoadDefaultItems()

        If format IsNot Nothing Then

            ' Builds the pair in the same "X / Y" shape as the presets so a matching pair can
            ' select its preset; for example TrueText "ON" and FalseText "OFF" give "ON / OFF",
            ' item 1. The casts assume the model BooleanFormat, and any other PortFormat type
            ' throws InvalidCastException.
            Dim CurrentText As String = CType(format, Braretix.Gpl.Model.Shapes.Blocks.BooleanFormat).TrueText & " / " & CType(format, Braretix.Gpl.Model.Shapes.Blocks.BooleanFormat).FalseText

            If cboDefaultText.Items.Contains(CurrentText) Then
                cboDefaultText.Text = CurrentText
            Else
                ' A pair that matches no preset clears the selection; the SelectedIndexChanged
                ' handler ignores -1, so the texts assigned next stay as they are.
                cboDefaultText.SelectedIndex = -1
            End If
            txtTrueText.Text = CType(format, Braretix.Gpl.Model.Shapes.Blocks.BooleanFormat).TrueText
            txtFalseText.Text = CType(format, Braretix.Gpl.Model.Shapes.Blocks.BooleanFormat).FalseText
        Else
            cboDefaultText.SelectedIndex = 0
        End If

    End Sub

    Private Function GetEditedFormat() As PortFormat Implements IFormatEditor.GetEditedFormat
        ' The texts are trimmed here, but IsFormatValid tests the untrimmed text for the forbidden
        ' characters.
        Return New Braretix.Gpl.Model.Shapes.Blocks.BooleanFormat(txtTrueText.Text.Trim, txtFalseText.Text.Trim)
    End Function

    ''' <summary>
    ''' Both fields are checked independently so both errors can show at once. Emptiness is tested
    ''' on the trimmed text, so an all-space entry counts as missing. Setting String.Empty clears an
    ''' earlier error on that box.
    ''' </summary>
    Private Function IsFormatValid() As Boolean Implements IFormatEditor.IsFormatValid
        Dim IsValid As Boolean = True

        'Validate True Text
        If String.IsNullOrEmpty(txtTrueText.Text.Trim) Then
            m_ErrorProvider.SetError(txtTrueText, "The True text must be specified.")
            IsValid = False
        ElseIf txtTrueText.Text.IndexOfAny(New Char() {";"c, "|"c}) >= 0 Then
            'Invalid formatting
            m_ErrorProvider.SetError(txtTrueText, "The text cannot contain any of the following characters:" & Environment.NewLine & _
                                      "      ; |")
            IsValid = False
        Else
            m_ErrorProvider.SetError(txtTrueText, String.Empty)
        End If

        'Validate False Text
        If String.IsNullOrEmpty(txtFalseText.Text.Trim) Then
            m_ErrorProvider.SetError(txtFalseText, "The False text must be specified.")
            IsValid = False
        ElseIf txtFalseText.Text.IndexOfAny(New Char() {";"c, "|"c}) >= 0 Then
            'Invalid formatting
            m_ErrorProvider.SetError(txtFalseText, "The text cannot contain any of the following characters:" & Environment.NewLine & _
                                      "      ; |")
            IsValid = False
        Else
            m_ErrorProvider.SetError(txtFalseText, String.Empty)
        End If

        Return IsValid
    End Function

    Private Function HasParameters() As Boolean Implements IFormatEditor.HasParameters
        Return True
    End Function
#End Region

    Private Sub cboDefaultText_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboDefaultText.SelectedIndexChanged
        If cboDefaultText.SelectedIndex >= 0 Then
            ' Every preset holds exactly one "/", so the split yields two parts; for example
            ' "MANUAL / AUTO" gives "MANUAL " and " AUTO", trimmed to "MANUAL" and "AUTO".
            Dim TextSplit As String() = cboDefaultText.Text.Split(New Char() {"/"c}, StringSplitOptions.RemoveEmptyEntries)

            txtTrueText.Text = TextSplit(0).Trim
            txtFalseText.Text = TextSplit(1).Trim
        End If
    End Sub

    ''' <summary>
    ''' Handles both text boxes. The pair is rebuilt from untrimmed text, so "ON " with "OFF"
    ''' matches no preset and clears the selection. Errors are only cleared here, never raised; new
    ''' errors appear only through IsFormatValid.
    ''' </summary>
    Private Sub txtTrueText_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtTrueText.TextChanged, txtFalseText.TextChanged
        Dim CurrentText As String = txtTrueText.Text & " / " & txtFalseText.Text
        If cboDefaultText.Items.Contains(CurrentText) Then
            cboDefaultText.Text = CurrentText
        Else
            cboDefaultText.SelectedIndex = -1
        End If

        'Clear error if text present
        If Not String.IsNullOrEmpty(txtTrueText.Text.Trim) Then
            m_ErrorProvider.SetError(txtTrueText, String.Empty)
        End If

        'Clear error if text present
        If Not String.IsNullOrEmpty(txtFalseText.Text.Trim) Then
            m_ErrorProvider.SetError(txtFalseText, String.Empty)
        End If
    End Sub
End Class
End Namespace
