' Shows a bound property as a two-state widget (a check box, a two-item combo box or a pair of
' radio buttons) and maps that state to and from the property's Boolean or integer value.
' BuildControls creates the widget that EditingStyle selects. LoadPropertyValue pushes the
' property value in through ConvertToBooleanValue, and the change handlers push user edits back
' through WritePropertyValue and ConvertToNumericValue. OffValue, OffValueCustom and OnValue
' decide which numbers count as Off and On. An optional bit mask limits the edit to a group of
' bits and keeps the other bits. The m_Loading and m_Locked flags stop updates made from code from
' being written back as user edits.
Imports System.ComponentModel
Imports Braretix.Shared.Properties

''' <summary>
''' Property editor that can handle Boolean, Integer (with 0 and 1 values) and also Custom Enums (the only two members
''' can be associated with more than one value, for example 0-3 and 8-11).
''' </summary>
Public Class BooleanPropertyEditor

    ''' <summary>
    ''' Pixel gap between the two radio buttons in the vertical layout; ExtraControlsLeftOffset also
    ''' uses it as the gap after the widget.
    ''' </summary>
    Private Const VerticalRadioButtonsSpacing As Integer = 10

    Private m_EditingStyle As BooleanEditingStyle = BooleanEditingStyle.CheckBox
    Private m_OnText As String = "True"
    Private m_OffText As String = "False"
    ''' <summary>
    ''' Only the fields for the current EditingStyle are set; BuildControls clears all four, and
    ''' other members test them for Nothing to find out which widget exists.
    ''' </summary>
    Private WithEvents m_CheckBox As CheckBox
    Private WithEvents m_ComboBox As ComboBox
    ''' <summary>
    ''' m_RadioOff has no handler: both buttons sit in one container, so while AutoCheck is on,
    ''' checking either button changes m_RadioOn and raises its CheckedChanged.
    ''' </summary>
    Private WithEvents m_RadioOn As RadioButton
    Private m_RadioOff As RadioButton
    ''' <summary>
    ''' Set while a read-only revert reloads the value, so the change handlers ignore the control
    ''' events that the reload raises.
    ''' </summary>
    Private m_Locked As Boolean
    Private m_ForceReadOnly As Boolean
    Private m_OffValue As BooleanPropertyEditorOffValue = BooleanPropertyEditorOffValue.Zero
    Private m_OnValue As BooleanPropertyEditorOnValue = BooleanPropertyEditorOnValue.Auto
    ''' <summary>
    ''' Number written for On when OnValue is Custom, whatever OffValue is.
    ''' </summary>
    Private m_OnValueCustom As Integer = 1
    Private m_OffValueCustom As Integer = 1
    Private m_HorizontalRadioButtonsSpacing As Integer = 30
    Private m_BitMask As Long
    Private m_UseBitMask As Boolean
    ''' <summary>
    ''' Set during LoadPropertyValue so that WritePropertyValue ignores the change events raised
    ''' when the widget is filled from the property.
    ''' </summary>
    Private m_Loading As Boolean

#Region "Public Properties"

    ''' <summary>
    ''' Gets or sets a value indicating which editor control to use.
    ''' </summary>
    <Category("Braretix"),
     DefaultValue(GetType(BooleanEditingStyle), "CheckBox")>
    Public Property EditingStyle As BooleanEditingStyle
        Get
            Return m_EditingStyle
        End Get
        Set(ByVal value As BooleanEditingStyle)
            m_EditingStyle = value
            ' Changing the style throws away the current widget and builds the new one; the
            ' property value is not reloaded here.
            BuildControls()
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the On label (ComboBox second item or On radio button).
    ''' </summary>
    <Category("Braretix"),
     Localizable(True),
     DefaultValue("True")>
    Public Property OnText As String
        Get
            Return m_OnText
        End Get
        Set(ByVal value As String)
            m_OnText = value

            ' Only the widget for the current style is updated; in CheckBox style the text is
            ' stored but not shown. The radio buttons auto-size, so a new label changes their
            ' width and the pair has to be repositioned.
            Select Case m_EditingStyle
                Case BooleanEditingStyle.ComboBox
                    m_ComboBox.Items.Item(1) = m_OnText
                Case BooleanEditingStyle.HorizontalRadioButtons, BooleanEditingStyle.VerticalRadioButtons
                    m_RadioOn.Text = m_OnText
                    PositionRadioButtons()
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the Off label (ComboBox first item or Off radio button).
    ''' </summary>
    <Category("Braretix"),
    Localizable(True),
    DefaultValue("False")>
    Public Property OffText As String
        Get
            Return m_OffText
        End Get
        Set(ByVal value As String)
            m_OffText = value

            ' Item 0 is the Off entry, which matches the order BuildComboBoxUI adds the items and
            ' the index LoadPropertyValue selects.
            Select Case m_EditingStyle
                Case BooleanEditingStyle.ComboBox
                    m_ComboBox.Items.Item(0) = m_OffText
                Case BooleanEditingStyle.HorizontalRadioButtons, BooleanEditingStyle.VerticalRadioButtons
                    m_RadioOff.Text = m_OffText
                    PositionRadioButtons()
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets a value indicating whether to force the editing control to read-only regardless of whether the underlying property is.
    ''' </summary>
    <Category("Braretix"),
     DefaultValue(False),
     Description("Indicates whether the editing control will be set as read only.")>
    Public Property ForceReadOnly As Boolean
        Get
            Return m_ForceReadOnly
        End Get
        Set(value As Boolean)
            m_ForceReadOnly = value

            ' With AutoCheck False, clicks no longer change the state. The combo box has no such
            ' switch, so its change handler reverts the edit instead.
            If m_CheckBox IsNot Nothing Then
                m_CheckBox.AutoCheck = (Not Me.ForceReadOnly)
            ElseIf m_RadioOn IsNot Nothing AndAlso m_RadioOff IsNot Nothing Then
                m_RadioOn.AutoCheck = (Not Me.ForceReadOnly)
                m_RadioOff.AutoCheck = (Not Me.ForceReadOnly)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Re-declares the base DisplayMode only to hide it from the designer's property grid; reads
    ''' and writes pass straight through to the base.
    ''' </summary>
    <Browsable(False)>
    Public Property DisplayMode As PropertyEditorDisplayMode
        Get
            Return MyBase.DisplayMode
        End Get
        Set(ByVal value As PropertyEditorDisplayMode)
            MyBase.DisplayMode = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the On value. 
    ''' Custom enum members can have many individual values mapped to a single member. 
    ''' Boolean properties always return a single value (typically 1) to represent True.
    ''' </summary>
    <Category("Braretix"),
     Description("Describes a value which will be considered as On/Checked."),
     DefaultValue(GetType(BooleanPropertyEditorOnValue), "Auto")>
    Public Property OnValue As BooleanPropertyEditorOnValue
        Get
            Return m_OnValue
        End Get
        Set(ByVal value As BooleanPropertyEditorOnValue)
            m_OnValue = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the custom On value.
    ''' </summary>
    <Category("Braretix"),
     Description("When custom on value is used, describes a value which will be considered as On/Checked."),
     DefaultValue(1)>
    Public Property OnValueCustom As Integer
        Get
            Return m_OnValueCustom
        End Get
        Set(ByVal value As Integer)
            m_OnValueCustom = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets how the Off value is determined.
    ''' </summary>
    <Category("Braretix"),
     Description("Describes a value which will be considered as Off/Unchecked."),
     DefaultValue(GetType(BooleanPropertyEditorOffValue), "Zero")>
    Public Property OffValue As BooleanPropertyEditorOffValue
        Get
            Return m_OffValue
        End Get
        Set(ByVal value As BooleanPropertyEditorOffValue)
            m_OffValue = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the Off value when OffValue = BooleanPropertyEditorOffValue.Custom.
    ''' </summary>
    <Category("Braretix"),
     Description("When custom off value is used, describes a value which will be considered as Off/Unchecked. This value cannot be set to 0."),
     DefaultValue(1)>
    Public Property OffValueCustom As Integer
        Get
            Return m_OffValueCustom
        End Get
        Set(ByVal value As Integer)
            ' 0 becomes 1 because in Custom mode ConvertToNumericValue writes 0 for On; an Off
            ' value of 0 would make both states write 0.
            If value = 0 Then
                m_OffValueCustom = 1
            Else
                m_OffValueCustom = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the horizontal spacing between the two radio buttons when EditingStyle is HorizontalRadioButtons.
    ''' </summary>
    <Category("Braretix"),
     Description("Gets or sets the vertical spacing between the two radio buttons when HorizontalRadioButtons editing style is used."),
     DefaultValue(30)>
    Public Property HorizontalRadioButtonsSpacing As Integer
        Get
            Return m_HorizontalRadioButtonsSpacing
        End Get
        Set(ByVal value As Integer)
            ' If the positioning is horizontal, specify the new spacing in pixels between the buttons.

            m_HorizontalRadioButtonsSpacing = value

            ' Only the horizontal layout uses this spacing; the vertical layout uses
            ' VerticalRadioButtonsSpacing.
            If m_EditingStyle = BooleanEditingStyle.HorizontalRadioButtons Then
                m_RadioOff.Left = m_RadioOn.Right + m_HorizontalRadioButtonsSpacing
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets the left offset after which the editing/selection control should be position. For BooleanPropertyEditor is it positionned after the specific widget (checkbox, combobox etc.)
    ''' </summary>
    <Browsable(False),
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
    Public Overrides ReadOnly Property ExtraControlsLeftOffset As Integer
        Get
            Dim ctrlLeft As Control = Nothing

            ' Returns the right edge of the visible widget plus the 10 px gap, or the base offset
            ' if no widget is visible; both radio styles measure the On button.
            Select Case EditingStyle
                Case BooleanEditingStyle.CheckBox
                    ctrlLeft = m_CheckBox
                Case BooleanEditingStyle.ComboBox
                    ctrlLeft = m_ComboBox
                Case BooleanEditingStyle.VerticalRadioButtons
                    ctrlLeft = m_RadioOn
                Case BooleanEditingStyle.HorizontalRadioButtons
                    ctrlLeft = m_RadioOn
            End Select

            If (ctrlLeft IsNot Nothing) AndAlso ctrlLeft.Visible Then
                Return ctrlLeft.Right + VerticalRadioButtonsSpacing
            End If

            Return MyBase.ExtraControlsLeftOffset
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the bitmask to use with numeric values when UseBitmask property is True.
    ''' </summary>
    <Category("Braretix"),
     DefaultValue(0),
     Description("The bitmask to use when editing a bit in a numeric value. Activated when UseBitMask is True.")>
    Public Property BitMask As Long
        Get
            Return m_BitMask
        End Get
        Set(value As Long)
            m_BitMask = value
        End Set
    End Property

    <Category("Braretix"),
     DefaultValue(False),
     Description("Whether to use a bitmask when editing bits in a numeric value. For example, for editing bit 3 and 4 of a byte, set the mask to 0x18 or 00011000.")>
    Public Property UseBitMask As Boolean
        Get
            Return m_UseBitMask
        End Get
        Set(value As Boolean)
            m_UseBitMask = value
        End Set
    End Property

#End Region

#Region "Constructor"

    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' At run time the widget is built later, by LoadPropertyValue or EditingStyle; in the designer
    ''' it is built on load so that the chosen style can be seen.
    ''' </summary>
    Private Sub BooleanPropertyEditor_Load(sender As Object, e As EventArgs) Handles Me.Load
        If Me.DesignMode Then
            BuildControls()
        End If
    End Sub

    ''' <summary>
    ''' All three change handlers follow one pattern. They ignore events while m_Locked is set or
    ''' while nothing is bound. If the editor or the property is read-only, they reload the property
    ''' so the widget snaps back, and m_Locked keeps the reload's own events from coming back in.
    ''' Otherwise they write the new state.
    ''' </summary>
    Private Sub m_ComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles m_ComboBox.SelectedIndexChanged
        If m_Locked Then
            Exit Sub
        End If
        If BoundProperty Is Nothing Then
            Exit Sub
        End If

        If Me.ForceReadOnly OrElse BoundProperty.IsReadOnly Then
            m_Locked = True
            LoadPropertyValue()
            m_Locked = False
        Else
            WritePropertyValue()
        End If
    End Sub

    Private Sub m_CheckedBox_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles m_CheckBox.CheckedChanged
        If m_Locked Then
            Exit Sub
        End If
        If BoundProperty Is Nothing Then
            Exit Sub
        End If

        If Me.ForceReadOnly OrElse BoundProperty.IsReadOnly Then
            m_Locked = True
            LoadPropertyValue()
            m_Locked = False
        Else
            WritePropertyValue()
        End If
    End Sub

    Private Sub m_RadioButton_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles m_RadioOn.CheckedChanged
        If m_Locked Then
            Exit Sub
        End If
        If BoundProperty Is Nothing Then
            Exit Sub
        End If

        If Me.ForceReadOnly OrElse BoundProperty.IsReadOnly Then
            m_Locked = True
            LoadPropertyValue()
            m_Locked = False
        Else
            WritePropertyValue()
        End If
    End Sub

    Protected Overrides Sub LoadPropertyValue()
        ' Tests all four fields so the widget gets built on the first load even if EditingStyle
        ' was never set.
        If m_CheckBox Is Nothing AndAlso m_ComboBox Is Nothing AndAlso m_RadioOn Is Nothing AndAlso m_RadioOff Is Nothing Then
            ' If UI hasn't been built yet do it.
            BuildControls()
        End If

        ' Setting Checked or SelectedIndex raises the change handlers, which call
        ' WritePropertyValue; m_Loading makes that call return at once, and Finally clears the
        ' flag even if the conversion throws.
        m_Loading = True
        Try
            Select Case m_EditingStyle
                Case BooleanEditingStyle.CheckBox
                    m_CheckBox.Checked = ConvertToBooleanValue()
                    m_CheckBox.AutoCheck = (Not Me.BoundProperty.IsReadOnly AndAlso Not Me.ForceReadOnly)

                Case BooleanEditingStyle.ComboBox
                    ' Index 1 is the On item and 0 the Off item. The combo box gets no AutoCheck;
                    ' its read-only case is handled by its change handler.
                    m_ComboBox.SelectedIndex = CInt(IIf(ConvertToBooleanValue(), 1, 0))
                Case BooleanEditingStyle.HorizontalRadioButtons, BooleanEditingStyle.VerticalRadioButtons
                    m_RadioOn.Checked = ConvertToBooleanValue()
                    ' Off is set explicitly because with AutoCheck False the buttons do not
                    ' uncheck each other.
                    m_RadioOff.Checked = (Not m_RadioOn.Checked)
                    m_RadioOn.AutoCheck = (Not Me.BoundProperty.IsReadOnly AndAlso Not Me.ForceReadOnly)
                    m_RadioOff.AutoCheck = (Not Me.BoundProperty.IsReadOnly AndAlso Not Me.ForceReadOnly)
            End Select
        Finally
            m_Loading = False
        End Try
    End Sub

    Protected Overrides Sub WritePropertyValue()
        ' Nothing is written while loading, when no property is bound, when the editor is disabled
        ' or when ProgrammerVisible is False.
        If m_Loading Then
            Exit Sub
        End If
        If BoundProperty Is Nothing Then
            Exit Sub
        End If
        If Me.Enabled = False Then
            Exit Sub
        End If
        If Me.ProgrammerVisible = False Then
            Exit Sub
        End If

        Dim resetCursor As Boolean

        Try
            ' resetCursor records whether the wait cursor was set here, so Finally restores the
            ' cursor only in that case, even when the write fails.
            If BoundProperty.HasAttribute(GetType(TimeConsumingValueChangeAttribute), True, True) Then
                ' This property takes some time to be written.
                Cursor.Current = Cursors.WaitCursor
                resetCursor = True
            End If

            ' A non-empty CustomError is left in place; otherwise any earlier error on the active
            ' widget is cleared before the new attempt.
            If String.IsNullOrEmpty(CustomError) Then
                ' If no custom write error specified, clear any previous error.
                Me.ErrorProvider.SetError(Me.GetActiveControl, String.Empty)
            End If

            ' A Boolean property stores whether the numeric state is non-zero; with OffValue Zero
            ' a checked box gives 1, so True is written.
            If BoundProperty.ValueType Is GetType(Boolean) Then
                BoundProperty.Value = (ConvertToNumericValue() <> 0)
            Else
                ' The new state is shifted into the mask position and merged with the bits outside
                ' the mask, which are kept. The shift is the length of the mask's binary text once
                ' its leading 1 digits are stripped. For mask 0x18 (11000) the shift is 3. With an
                ' old value of 0xFF and a checked box under OffValue Zero, 1 << 3 = 0x08 is ORed
                ' with 0xFF And Not 0x18 = 0xE7, which gives 0xEF.
                If UseBitMask Then
                    Dim newIntValue As Integer
                    newIntValue = ConvertToNumericValue()

                    ' If the property value cannot be converted to Long, the exception lands in
                    ' the Catch and is shown as an error.
                    Dim oldValueWithoutMask As Long = CType(BoundProperty.Value, Long) And (Not BitMask)

                    newIntValue = (newIntValue << Convert.ToString(BitMask, 2).TrimStart("1"c).Length)
                    newIntValue = CInt(oldValueWithoutMask Or newIntValue)
                    BoundProperty.Value = newIntValue
                Else
                    BoundProperty.Value = ConvertToNumericValue()
                End If
            End If
        Catch ex As Exception
            ' Any write failure, including one thrown by the property setter, is shown on the
            ' active widget instead of being rethrown.
            Me.ErrorProvider.SetError(Me.GetActiveControl, ex.Message)
        Finally
            If resetCursor Then
                Cursor.Current = Cursors.Default
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Reads the property as an Integer and picks On or Off by OffValue. Zero treats 0 as Off,
    ''' NonZero treats 0 as On, Custom treats OffValueCustom as Off, and NonCustom treats
    ''' OffValueCustom as On. Every other number gives the opposite state.
    ''' </summary>
    Private Function ConvertToBooleanValue() As Boolean
        Dim intValue As Integer

        Try
            ' Enum member providers supply their numeric value directly, so a custom enum member
            ' is compared by its number.
            If TypeOf (BoundProperty) Is IEnumMemberProvider Then
                intValue = CInt(CType(BoundProperty, IEnumMemberProvider).NumericValue)
            Else
                ' VB converts a Boolean True to -1, which counts as non-zero.
                intValue = CType(BoundProperty.Value, Integer)
            End If
        Catch ex As OverflowException
            ' A value too large for Integer becomes Integer.MaxValue, so it still counts as
            ' non-zero.
            intValue = Integer.MaxValue
        End Try

        ' Keeps only the masked bits and shifts them down by the same amount WritePropertyValue
        ' shifts up. With mask 0x18 and value 0xEF, 0xEF And 0x18 = 0x08, and shifting right by 3
        ' gives 1.
        If UseBitMask Then
            intValue = CInt(intValue And BitMask)
            intValue = intValue >> Convert.ToString(BitMask, 2).TrimStart("1"c).Length
        End If

        Select Case m_OffValue
            Case BooleanPropertyEditorOffValue.Zero
                If intValue = 0 Then
                    Return False
                Else
                    Return True
                End If

            Case BooleanPropertyEditorOffValue.NonZero
                If intValue = 0 Then
                    Return True
                Else
                    Return False
                End If

            Case BooleanPropertyEditorOffValue.Custom
                If intValue = m_OffValueCustom Then
                    Return False
                Else
                    Return True
                End If

            Case BooleanPropertyEditorOffValue.NonCustom
                If intValue = m_OffValueCustom Then
                    Return True
                Else
                    Return False
                End If
        End Select
    End Function

    ''' <summary>
    ''' Does the reverse of ConvertToBooleanValue by turning the widget state into the number to
    ''' store, so a value written and then read back gives the same state. For example, with
    ''' OffValue Custom and OffValueCustom 5, unchecked writes 5, which reads as Off, and checked
    ''' writes 0, which reads as On.
    ''' </summary>
    Private Function ConvertToNumericValue() As Integer
        Dim boolValue As Boolean

        Select Case m_EditingStyle
            Case BooleanEditingStyle.CheckBox
                boolValue = m_CheckBox.Checked

            Case BooleanEditingStyle.ComboBox
                ' SelectedIndex 1 (the On item) gives True and 0 (the Off item) gives False.
                boolValue = Convert.ToBoolean(m_ComboBox.SelectedIndex)

            Case BooleanEditingStyle.HorizontalRadioButtons, BooleanEditingStyle.VerticalRadioButtons
                boolValue = m_RadioOn.Checked
        End Select

        ' OnValue Custom replaces the On number in every OffValue mode; Off still follows
        ' OffValue.
        If boolValue AndAlso m_OnValue = BooleanPropertyEditorOnValue.Custom Then
            Return m_OnValueCustom
        End If

        Select Case m_OffValue
            Case BooleanPropertyEditorOffValue.Zero
                If boolValue Then
                    Return 1
                Else
                    Return 0
                End If

            Case BooleanPropertyEditorOffValue.NonZero
                If boolValue Then
                    Return 0
                Else
                    Return 1
                End If

            Case BooleanPropertyEditorOffValue.Custom
                If boolValue Then
                    Return 0
                Else
                    Return m_OffValueCustom
                End If

            Case BooleanPropertyEditorOffValue.NonCustom
                If boolValue Then
                    Return m_OffValueCustom
                Else
                    Return 0
                End If
        End Select
    End Function


    ''' <summary>
    ''' Clears the old widget through DisposeContainerControls and resets all four references, so
    ''' only the new style's fields are set. It then builds the new widget and calls
    ''' AddExtraControlsToLayout.
    ''' </summary>
    Private Sub BuildControls()
        DisposeContainerControls()

        m_CheckBox = Nothing
        m_ComboBox = Nothing
        m_RadioOn = Nothing
        m_RadioOff = Nothing

        Select Case m_EditingStyle
            Case BooleanEditingStyle.CheckBox
                BuildCheckBoxUI()

            Case BooleanEditingStyle.ComboBox
                BuildComboBoxUI()

            Case BooleanEditingStyle.HorizontalRadioButtons, BooleanEditingStyle.VerticalRadioButtons
                BuildRadioButtonUI()
        End Select

        AddExtraControlsToLayout()
    End Sub

    Private Sub BuildCheckBoxUI()
        m_CheckBox = New CheckBox()
        m_CheckBox.AutoSize = True
        m_CheckBox.Text = String.Empty
        m_CheckBox.Anchor = AnchorStyles.Left
        Me.ControlContainer.Controls.Add(m_CheckBox)
        m_CheckBox.Left = 0
        ' Centers the check box vertically: with a 30 px container and a 17 px box, (30 - 16) / 2
        ' = 7.
        m_CheckBox.Top = CInt((ControlContainer.Height - (m_CheckBox.Height - 1)) / 2)
    End Sub

    Private Sub BuildComboBoxUI()
        m_ComboBox = New ComboBox
        m_ComboBox.Site = Me.Site

        ' Off is added first, so its index is 0 and On's is 1; LoadPropertyValue,
        ' ConvertToNumericValue and the text setters all rely on this order.
        m_ComboBox.Items.Add(m_OffText)
        m_ComboBox.Items.Add(m_OnText)
        ' DropDownList limits the choice to the two items and stops free typing.
        m_ComboBox.DropDownStyle = ComboBoxStyle.DropDownList

        m_ComboBox.Anchor = AnchorStyles.Left
        Me.ControlContainer.Controls.Add(m_ComboBox)
        m_ComboBox.Left = 0
        m_ComboBox.Top = CInt((ControlContainer.Height - m_ComboBox.Height) / 2)
    End Sub

    Private Sub BuildRadioButtonUI()
        m_RadioOn = New RadioButton()
        m_RadioOff = New RadioButton()

        m_RadioOn.Site = Me.Site
        m_RadioOff.Site = Me.Site

        m_RadioOn.AutoSize = True
        m_RadioOff.AutoSize = True

        m_RadioOff.Text = m_OffText
        m_RadioOn.Text = m_OnText
        m_RadioOn.Left = 0
        m_RadioOn.Anchor = AnchorStyles.Left
        m_RadioOff.Anchor = AnchorStyles.Left

        ' Both buttons go into the same container so that they act as one mutually exclusive
        ' group.
        Me.ControlContainer.Controls.Add(m_RadioOn)
        Me.ControlContainer.Controls.Add(m_RadioOff)

        PositionRadioButtons()
    End Sub

    Private Sub PositionRadioButtons()
        Dim heigth As Integer = CInt(ControlContainer.Height / 2)

        ' Horizontal layout: both buttons are centered in the container's height, and Off starts
        ' HorizontalRadioButtonsSpacing pixels to the right of On's right edge.
        If m_EditingStyle = BooleanEditingStyle.HorizontalRadioButtons Then
            ' If the positioning is horizontal, specify the new spacing in pixels between the buttons.

            m_RadioOn.Top = CInt((ControlContainer.Height - m_RadioOn.Height) / 2)
            m_RadioOff.Left = m_RadioOn.Right + HorizontalRadioButtonsSpacing
            m_RadioOff.Top = CInt((ControlContainer.Height - m_RadioOff.Height) / 2)
        Else
            ' Vertical alignement of the two RadioButtons, at the center of the control.
            Dim decal As Integer = CInt((Me.Height - (m_RadioOn.Height + m_RadioOff.Height + VerticalRadioButtonsSpacing)) / 2)

            ' Vertical layout: decal centers the two buttons plus the 10 px gap within the
            ' editor's height. On is placed at decal and Off at half the container height plus
            ' decal. With both heights at 60 and 17 px buttons, decal = (60 - 44) / 2 = 8, so On
            ' sits at 8 and Off at 38.
            m_RadioOn.Top = decal
            m_RadioOff.Left = 0
            m_RadioOff.Top = heigth + decal
        End If
    End Sub

    ''' <summary>
    ''' Returns the widget that receives the error marks in WritePropertyValue; both radio styles
    ''' use the On button.
    ''' </summary>
    Public Overrides Function GetActiveControl() As System.Windows.Forms.Control
        If m_EditingStyle = BooleanEditingStyle.CheckBox Then
            Return m_CheckBox
        ElseIf m_EditingStyle = BooleanEditingStyle.ComboBox Then
            Return m_ComboBox
        Else
            Return m_RadioOn
        End If
    End Function

    ''' <summary>
    ''' Clicking the property name toggles the widget. Setting Checked from code raises the change
    ''' handlers, so a read-only property is reverted and any other is written. The combo box style
    ''' is not toggled.
    ''' </summary>
    Protected Overrides Sub OnPropertyNameMouseUp(e As System.EventArgs)
        Me.Focus()
        If m_CheckBox IsNot Nothing Then
            m_CheckBox.Checked = (Not m_CheckBox.Checked)
        ElseIf m_RadioOff IsNot Nothing Then
            ' Off is set from On explicitly because with AutoCheck False, setting one button does
            ' not clear the other.
            m_RadioOn.Checked = (Not m_RadioOn.Checked)
            m_RadioOff.Checked = (Not m_RadioOn.Checked)
        End If
    End Sub


#End Region
End Class
