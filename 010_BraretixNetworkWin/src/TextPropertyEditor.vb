' Edits a property's value as text, using a TextBox in editable and read-only modes and a Label in
' label mode. BuildMainControl creates whichever control the display mode calls for, applying the
' stored MaxLength, CharacterCasing and width. It runs again each time the mode changes.
' LoadPropertyValue copies the bound value into that control, building the control first if
' needed. WritePropertyValue copies the text back when the text box loses focus or when IsInError
' is read. Errors from an empty text, a custom error or an exception thrown by the property are
' kept in the ErrorProvider against the text box, and IsInError reads them from there.
Imports System.ComponentModel
Imports Braretix.Shared.Properties

''' <summary>
''' Edits a text property in a text box, or shows it in a label.
''' </summary>
Public Class TextPropertyEditor
    Inherits PropertyEditor

    ''' <summary>
    ''' Stored here and pushed to the text box when it exists; BuildMainControl applies the stored
    ''' values to each new text box, so values set before the control is built are kept.
    ''' </summary>
    Private m_MaxLength As Integer = 32767
    Private m_EditingControlWidth As Integer = 100
    Private m_AllowEmptyString As Boolean
    Private m_CharacterCasing As Windows.Forms.CharacterCasing = Windows.Forms.CharacterCasing.Normal

    Private WithEvents m_TextBox As TextBox
    Private m_Label As Label

    Public Sub New()
        MyBase.New()
        Me.Name = "TextPropertyEditor"
    End Sub

    ''' <summary>
    ''' Specifies the maximum number of characters that can be typed.
    ''' </summary>
    <Category("Braretix"), Description("Specifies the maximum number of characters that can be typed."), DefaultValue(32767)> _
    Public Property MaxLength As Integer
        Get
            Return m_MaxLength
        End Get
        Set(value As Integer)
            m_MaxLength = value
            If m_TextBox IsNot Nothing Then m_TextBox.MaxLength = value
        End Set
    End Property

    ''' <summary>
    ''' Specifies the case of the characters typed.
    ''' </summary>
    <Category("Braretix"), DefaultValue(GetType(Windows.Forms.CharacterCasing), "Normal")> _
    Public Property CharacterCasing As Windows.Forms.CharacterCasing
        Get
            Return m_CharacterCasing
        End Get
        Set(value As Windows.Forms.CharacterCasing)
            m_CharacterCasing = value
            If m_TextBox IsNot Nothing Then m_TextBox.CharacterCasing = value
        End Set
    End Property

    ''' <summary>
    ''' Specifies the width of the editing control.
    ''' </summary>
    <Category("Braretix"), Description("Specifies the width of the editing control."), DefaultValue(100)> _
    Public Property EditingControlWidth As Integer
        Get
            Return m_EditingControlWidth
        End Get
        Set(value As Integer)
            m_EditingControlWidth = value
            If m_TextBox IsNot Nothing Then
                m_TextBox.Width = value
                ' The extra controls are positioned again after the text box width changes.
                Me.PositionExtraControls()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Specifies whether an empty text is a valid value; when not, an empty text is reported as an
    ''' error and not written.
    ''' </summary>
    <Category("Braretix"), Description("Indicates whether an empty text is a valid value."), DefaultValue(False)> _
    Public Property AllowEmptyString As Boolean
        Get
            Return m_AllowEmptyString
        End Get
        Set(value As Boolean)
            m_AllowEmptyString = value
        End Set
    End Property

    <Browsable(False)> _
    Public Overrides ReadOnly Property IsInError As Boolean
        Get
            ' A hidden or disabled editor never reports an error, so it cannot block validation.
            If Not ProgrammerVisible OrElse Not Enabled OrElse m_TextBox Is Nothing Then
                ' Clears any error left from an earlier state before reporting no error.
                If m_TextBox IsNot Nothing Then ErrorProvider.SetError(m_TextBox, String.Empty)
                Return False
            End If
            ' Reading IsInError writes the current text to the property as a side effect, so the
            ' reported error reflects the latest text.
            WritePropertyValue()
            ' The result is read back from the error provider, so a non-empty CustomError also
            ' counts as an error.
            Return Not String.IsNullOrEmpty(ErrorProvider.GetError(m_TextBox))
        End Get
    End Property

    Public Overrides Function GetActiveControl() As Control
        If Me.DisplayMode = PropertyEditorDisplayMode.Label Then Return m_Label
        Return m_TextBox
    End Function

    Protected Overrides Sub ChangeDisplayMode()
        BuildMainControl()
    End Sub

    Private Sub BuildMainControl()
        ' The old controls are disposed and both references cleared, so only the control of the
        ' current mode is set and GetActiveControl returns it.
        Me.DisposeContainerControls()
        m_TextBox = Nothing
        m_Label = Nothing

        If Me.DisplayMode = PropertyEditorDisplayMode.Label Then
            m_Label = New Label()
            m_Label.AutoSize = True
            m_Label.Anchor = AnchorStyles.Left Or AnchorStyles.Top
            m_Label.TextAlign = ContentAlignment.MiddleLeft
            m_Label.TabIndex = 1
            ControlContainer.Controls.Add(m_Label)
            ' Centres the label vertically. CInt rounds halves to even, so a 25 pixel container
            ' and a 20 pixel control give 2.5, and Top becomes 2.
            m_Label.Top = CInt((ControlContainer.Height - m_Label.Height) / 2)
        Else
            m_TextBox = New TextBox()
            m_TextBox.Anchor = AnchorStyles.Left Or AnchorStyles.Top
            ' Read-only mode still uses a text box, so the text can be selected but not changed.
            m_TextBox.ReadOnly = (Me.DisplayMode = PropertyEditorDisplayMode.Readonly)
            m_TextBox.MaxLength = m_MaxLength
            m_TextBox.CharacterCasing = m_CharacterCasing
            m_TextBox.Width = m_EditingControlWidth
            m_TextBox.TabIndex = 1
            ControlContainer.Controls.Add(m_TextBox)
            m_TextBox.Top = CInt((ControlContainer.Height - m_TextBox.Height) / 2)
        End If

        ApplyEditionColors()
        AddExtraControlsToLayout()
    End Sub

    Protected Overrides Sub LoadPropertyValue()
        If Me.BoundProperty Is Nothing Then Return

        ' The control is built on the first load; later loads only clear the previous error.
        If Me.GetActiveControl() Is Nothing Then
            BuildMainControl()
        Else
            Me.ErrorProvider.SetError(Me.GetActiveControl(), String.Empty)
        End If

        Dim value As Object = Me.BoundProperty.Value
        Me.GetActiveControl().Text = If(value Is Nothing, String.Empty, value.ToString())

        If m_TextBox IsNot Nothing Then
            ' Recomputed on every load because the bound property can be read-only even when the
            ' editor's mode allows editing.
            m_TextBox.ReadOnly = (Me.BoundProperty.IsReadOnly OrElse Me.DisplayMode = PropertyEditorDisplayMode.Readonly)
        End If
        Me.PositionExtraControls()
    End Sub

    Protected Overrides Sub WritePropertyValue()
        If Me.BoundProperty Is Nothing OrElse m_TextBox Is Nothing Then Return
        ' In label mode, for a disabled or hidden editor, and for a read-only property, nothing is
        ' written and the error stays as it was.
        If Not Me.Enabled OrElse Not ProgrammerVisible OrElse Me.BoundProperty.IsReadOnly Then Return

        Try
            If Not m_AllowEmptyString AndAlso String.IsNullOrEmpty(m_TextBox.Text) Then
                Me.ErrorProvider.SetError(m_TextBox, "The value cannot be empty.")
                Return
            End If

            ' Set before the write so a custom error stays shown even when the value is accepted;
            ' an exception below replaces it.
            Me.ErrorProvider.SetError(m_TextBox, Me.CustomError)
            ' Only a changed text is written, so leaving the box without editing does not set the
            ' property again; a Nothing value compares unequal to an empty text.
            If Not String.Equals(CStr(Me.BoundProperty.Value), m_TextBox.Text) Then
                Me.BoundProperty.Value = m_TextBox.Text
            End If
        Catch ex As Exception
            ' A value the property rejects is shown as the error and the property keeps its value.
            Me.ErrorProvider.SetError(m_TextBox, ex.Message)
        End Try
    End Sub

    Private Sub m_TextBox_Leave(sender As Object, e As EventArgs) Handles m_TextBox.Leave
        ' Writes happen only at run time, not in the designer.
        If Not DesignMode Then
            WritePropertyValue()
        End If
    End Sub

End Class
