' Provides a numeric field editor bound to a property. It shows the value in a text box or a label
' and writes parsed text back, after checking it against a range and clamping it.
' LoadPropertyValue formats the bound value, works out the effective range in the current units,
' and then calls PositionExtendedControls. That method lays out the optional units combo box or
' label and the range label to the right of the editing control. WritePropertyValue parses the
' text, reports range or parse problems through ErrorProvider, and stores the clamped value. The
' m_Locked and m_Loading flags stop rebuilds and re-entrant layout during designer initialization
' and while controls are being filled.
Imports System.ComponentModel
Imports System.Globalization
Imports Braretix.Network.Data.Units
Imports Braretix.Network.Data
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools

Public Class NumericPropertyEditor
    Inherits PropertyEditor
    Implements ISupportInitialize

    ''' <summary>
    ''' Stored display format. The NumericFormat getter ignores it whenever the bound property
    ''' carries a NumericPrecisionAttribute.
    ''' </summary>
    Private m_NumericFormat As String = "#,0.####"

    ''' <summary>
    ''' Configured bounds in the property's base units. Single.MinValue and Single.MaxValue act as
    ''' "unbounded" markers throughout: conversions skip them, and the range label shows infinity
    ''' symbols for them.
    ''' </summary>
    Private m_MaximumValue As Double = Single.MaxValue
    Private m_MinimumValue As Double = Single.MinValue
    'value stored for the enumeration values unit translation (real min-max values)
    Protected m_CurrentMaximumValue As Double = Single.MaxValue
    Protected m_CurrentMinimumValue As Double = Single.MinValue

    Private m_UnitsChangeable As Boolean = True
    Private m_UnitsDisplayMode As UnitsDisplayMode = Braretix.Network.Win.UnitsDisplayMode.ShortName
    Private m_RangeVisible As Boolean = True
    ''' <summary>
    ''' Set while PositionExtendedControls runs. It makes LoadPropertyValue,
    ''' cbUnits_SelectedIndexChanged and nested PositionExtendedControls calls return at once, so
    ''' filling the units combo does not feed back into the property.
    ''' </summary>
    Private m_Loading As Boolean
    ''' <summary>
    ''' Width given to the text box when it is built. Label mode ignores it.
    ''' </summary>
    Private m_EditingControlWidth As Integer = 100
    Private m_NullText As String = "null"
    Private m_CustomUnits As String = ""
    ''' <summary>
    ''' NaN by default, so LoadPropertyValue must test Double.IsNaN separately, because NaN = NaN is
    ''' False.
    ''' </summary>
    Private m_NullValue As Double = Double.NaN
    Private m_NullMode As NumericPropertyEditorNullMode = NumericPropertyEditorNullMode.GenerateOutOfRangeError

    ''' <summary>
    ''' True between BeginInit and EndInit. BuildMainControl and PositionExtendedControls do nothing
    ''' while it is set.
    ''' </summary>
    Private m_Locked As Boolean
    Private m_WriteEmptyStringAsNull As Boolean
#Region "Constructor/Initialization/Dispose"

    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        Me.InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
    End Sub

    ''' <summary>
    ''' Highlights the range label while the editor has focus. Leave greys it again.
    ''' </summary>
    Private Sub NumericPropertyEditor_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Enter
        If Me.lblRange IsNot Nothing Then Me.lblRange.ForeColor = SystemColors.ControlText
    End Sub

    Private Sub NumericPropertyEditor_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Leave
        If Me.lblRange IsNot Nothing Then Me.lblRange.ForeColor = SystemColors.ControlDark
    End Sub


#End Region

    ''' <summary>
    ''' At design time no property is loaded, so the controls are built and laid out here so the
    ''' designer has something to show.
    ''' </summary>
    Private Sub NumericPropertyEditor_Load(sender As Object, e As EventArgs) Handles Me.Load
        If (DesignMode) Then
            BuildMainControl()
            PositionExtendedControls()
        End If
    End Sub

    ''' <summary>
    ''' Specifies the format used to display numeric values. <example>#,0.####</example>
    ''' </summary>
    ''' <value>This property is initialized with the default numeric format (#,0.####)</value>
    <Category("Braretix")> _
    <DefaultValue("#,0.####")> _
    Public Property NumericFormat() As String
        Get
            ' A NumericPrecisionAttribute on the bound property takes precedence over the stored
            ' format. Setting this property then has no visible effect until the property changes.
            If Me.BoundProperty IsNot Nothing AndAlso BoundProperty.HasAttribute(GetType(NumericPrecisionAttribute), True) Then
                Return BoundProperty.GetAttribute(Of NumericPrecisionAttribute)(True).GetNumericFormat
            End If
            Return m_NumericFormat
        End Get
        Set(ByVal Value As String)
            m_NumericFormat = Value
        End Set
    End Property


    ''' <summary>
    ''' Specifies the maximum value that the editor can take.
    ''' </summary>
    <Category("Braretix")> _
    <DefaultValue(Single.MaxValue)> _
    Public Property MaximumValue() As Double
        Get
            Return m_MaximumValue
        End Get
        Set(ByVal Value As Double)
            ' Resetting the current bound to the configured one keeps the range label consistent
            ' until LoadPropertyValue converts it into the active units again.
            m_MaximumValue = Value
            m_CurrentMaximumValue = m_MaximumValue
            Me.SetRangeLabel()
        End Set
    End Property
    ''' <summary>
    ''' Specifies the minimum value that the editor can take.
    ''' </summary>
    <Category("Braretix")> _
    <DefaultValue(Single.MinValue)> _
    Public Property MinimumValue() As Double
        Get
            Return m_MinimumValue
        End Get
        Set(ByVal Value As Double)
            ' Same reset as MaximumValue. A later LoadPropertyValue or unit change overwrites
            ' m_CurrentMinimumValue with a converted or narrowed value.
            m_MinimumValue = Value
            m_CurrentMinimumValue = m_MinimumValue
            Me.SetRangeLabel()
        End Set
    End Property

    <Browsable(False)> _
    Public Overrides ReadOnly Property IsInError() As Boolean
        Get
            ' A hidden or disabled editor never reports an error, and any stale error icon is
            ' cleared so it does not linger.
            If Not ProgrammerVisible OrElse Not Enabled Then
                If m_TextBox IsNot Nothing Then ErrorProvider.SetError(m_TextBox, String.Empty)
                Return False
            End If
            ' Reading this property writes the current text to the bound property, so the error
            ' state reflects the text as it is now, not the last committed value.
            WritePropertyValue()
            If m_TextBox IsNot Nothing Then
                ' The error text is whatever WritePropertyValue left on the active control: a
                ' range message, an exception message or CustomError.
                Return Not String.IsNullOrEmpty(ErrorProvider.GetError(m_TextBox))
            Else
                Return m_Label IsNot Nothing AndAlso Not String.IsNullOrEmpty(ErrorProvider.GetError(m_Label))
            End If
        End Get
    End Property

    ''' <summary>
    ''' Specifies whether the unit editor is visible to the user and whether the unit can be changed.
    ''' </summary>
    ''' <value>If set to false, the unit combobox is disabled and the default property unit is used.</value>
    <Description("Indicates whether the measurement units can be changed.")> _
    <Category("Braretix")> _
    <DefaultValue(True)> _
    Public Property UnitsChangeable() As Boolean
        Get
            Return m_UnitsChangeable
        End Get
        Set(ByVal Value As Boolean)
            ' When no active control exists yet, the controls are built first because
            ' PositionExtendedControls reads the active control's right edge.
            m_UnitsChangeable = Value
            If Me.GetActiveControl Is Nothing Then
                Me.BuildMainControl()
            End If
            Me.PositionExtendedControls()
        End Set
    End Property

    ''' <summary>
    ''' Specifies how to display the units.
    ''' </summary>
    ''' <value>The default value is UnitsDisplayMode.ShortName.</value>
    <Description("Indicates how to dislpay the measurement units.")> _
<Category("Braretix")> _
    <DefaultValue(GetType(UnitsDisplayMode), "ShortName")> Public Property UnitsDisplayMode() As UnitsDisplayMode
        Get
            Return m_UnitsDisplayMode
        End Get
        Set(ByVal Value As UnitsDisplayMode)
            ' The display mode chooses which Unit property supplies the text in the combo box and
            ' the units label, so the layout is refreshed.
            m_UnitsDisplayMode = Value
            If Me.GetActiveControl Is Nothing Then
                Me.BuildMainControl()
            End If
            Me.PositionExtendedControls()
        End Set
    End Property

    ''' <summary>
    ''' Specifies whether the range is displayed or not
    ''' </summary>
    <Description("Indicates whether to display the range.")> _
<DefaultValue(True)> _
<Category("Braretix")> _
 Public Property RangeVisible() As Boolean
        Get
            Return m_RangeVisible
        End Get
        Set(ByVal Value As Boolean)
            ' Toggling creates or disposes the range label in PositionExtendedControls, which also
            ' shifts any extra controls placed after it.
            m_RangeVisible = Value
            If Me.GetActiveControl Is Nothing Then
                Me.BuildMainControl()
            End If
            Me.PositionExtendedControls()
        End Set
    End Property

    ''' <summary>
    ''' Specifies the width of the editing control
    ''' </summary>
    <Description("Specifies the width of the editing control.")> _
    <DefaultValue(100)> _
  <Category("Braretix")> _
    Public Property EditingControlWidth() As Integer
        Get
            Return Me.m_EditingControlWidth
        End Get
        Set(ByVal value As Integer)
            ' Only the text-box modes use this width, so only those modes rebuild. The rebuild
            ' discards the old text box and its text until the value is loaded again.
            Me.m_EditingControlWidth = value
            If Me.DisplayMode = PropertyEditorDisplayMode.Standard OrElse Me.DisplayMode = PropertyEditorDisplayMode.Readonly Then
                Me.BuildMainControl()
                Me.PositionExtendedControls()
            End If
        End Set
    End Property

    <DefaultValue("null")> _
    <Category("Braretix")> _
    <Description("Specifies the text associated to the property null value.")> _
    Public Property NullText() As String
        Get
            Return Me.m_NullText
        End Get
        Set(ByVal value As String)
            Me.m_NullText = value
        End Set
    End Property

    ''' <summary>
    ''' Specifies the property null value
    ''' </summary>
    <DefaultValue(Double.NaN)> _
<Category("Braretix")> _
    <Description("Specifies the property null value.")> _
    Public Property NullValue() As Double
        Get
            Return Me.m_NullValue
        End Get
        Set(ByVal value As Double)
            Me.m_NullValue = value
        End Set
    End Property

    ''' <summary>
    ''' Specifies how to handle the null value
    ''' </summary>
    <Category("Braretix")> _
    <Description("Specifies how to handle the null value.")> _
    <DefaultValue(GetType(NumericPropertyEditorNullMode), "GenerateOutOfRangeError")> _
    Public Property NullMode() As NumericPropertyEditorNullMode
        Get
            Return m_NullMode
        End Get
        Set(ByVal value As NumericPropertyEditorNullMode)
            Me.m_NullMode = value
        End Set
    End Property

    <Category("Braretix")> _
    <Description("Specifies the custom units used to override the property units.")> _
  <DefaultValue("")> _
    Public Property CustomUnits() As String
        Get
            Return Me.m_CustomUnits
        End Get
        Set(ByVal value As String)
            Me.m_CustomUnits = value
            ' If no units label exists yet, a full rebuild and reload is needed to create it.
            ' Otherwise, relabelling the existing one is enough.
            If Me.lblUnits Is Nothing AndAlso Not String.IsNullOrEmpty(Me.m_CustomUnits) Then
                BuildMainControl()
                PositionExtendedControls()
                LoadPropertyValue()
            Else
                Me.SetUnitsLabel()
            End If
        End Set
    End Property

    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Overrides ReadOnly Property ExtraControlsLeftOffset() As Integer
        Get
            ' The range label sits right of the units control, so when it is visible its right
            ' edge is the furthest one. Extra controls start 10 pixels past whichever control is
            ' visible and furthest right.
            If Me.lblRange IsNot Nothing AndAlso Me.lblRange.Visible Then
                Return Me.lblRange.Right + 10
            ElseIf Me.lblUnits IsNot Nothing AndAlso Me.lblUnits.Visible Then
                Return Me.lblUnits.Right + 10
            ElseIf Me.cbUnits IsNot Nothing AndAlso Me.cbUnits.Visible Then
                Return Me.cbUnits.Right + 10
            Else
                Return MyBase.ExtraControlsLeftOffset
            End If
        End Get
    End Property


#Region "Form Events"

    ''' <summary>
    ''' Editing control used in Label display mode. It is Nothing in the text-box modes, where
    ''' m_TextBox is used instead.
    ''' </summary>
    Private m_Label As Label

#End Region



#Region "Override of the Property Editor declaration"

    ''' <summary>
    ''' Designer property assignments made between BeginInit and EndInit hit the m_Locked checks, so
    ''' the controls are built once in EndInit instead of after every setter.
    ''' </summary>
    Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        'No specific init required. Just avoid rebuilding controls until we end controls initialization
        m_Locked = True
    End Sub

    Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        'Unlock and rebuild controls
        m_Locked = False
        BuildMainControl()
        PositionExtendedControls()
    End Sub

#End Region

    ''' <summary>
    ''' Commits the text when focus leaves. It reformats the text from the stored value only when no
    ''' error remains, so invalid input stays visible next to its error icon.
    ''' </summary>
    Private Sub m_TextBox_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_TextBox.Leave
        If Not DesignMode Then
            WritePropertyValue()
            If Not IsInError Then
                LoadPropertyValue()
            End If
        End If
    End Sub

    Private Sub cbUnits_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbUnits.SelectedIndexChanged
        If (Me.m_Loading) Then Return

        ' The range is defined in base units when the property has them, and otherwise in its
        ' current units. Either way it is converted into the newly selected unit; unbounded ends
        ' stay unchanged.
        Dim rangeUnits As Unit = If(CType(BoundProperty, IPropertyWithUnits).BaseUnits, CType(BoundProperty, IPropertyWithUnits).Units)
        If (BoundProperty.HasAttribute(GetType(RangeAttribute), True)) Then
            Dim RangeAttribute As RangeAttribute = CType(BoundProperty.GetAttribute(GetType(RangeAttribute), True), RangeAttribute)
            If (RangeAttribute.MinimumValue > Single.MinValue) Then
                Me.m_CurrentMinimumValue = rangeUnits.ConvertValue(RangeAttribute.MinimumValue, CType(cbUnits.SelectedItem, Unit))
            End If
            If (RangeAttribute.MaximumValue < Single.MaxValue) Then
                Me.m_CurrentMaximumValue = rangeUnits.ConvertValue(RangeAttribute.MaximumValue, CType(cbUnits.SelectedItem, Unit))
            End If
        Else
            If (MinimumValue > Single.MinValue) Then
                Me.m_CurrentMinimumValue = rangeUnits.ConvertValue(MinimumValue, CType(cbUnits.SelectedItem, Unit))
            End If
            If (MaximumValue < Single.MaxValue) Then
                Me.m_CurrentMaximumValue = rangeUnits.ConvertValue(MaximumValue, CType(cbUnits.SelectedItem, Unit))
            End If
        End If
        ' The units are assigned only after the range has been converted, because without base
        ' units the conversion is called on the Units object that is still current.
        CType(BoundProperty, IPropertyWithUnits).Units = CType(cbUnits.SelectedItem, Unit)
    End Sub

    Private Sub lblRange_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblRange.MouseEnter
        If Me.lblRange IsNot Nothing Then Me.lblRange.ForeColor = SystemColors.ControlText
    End Sub

#Region "Private methods"

    Private Sub lblRange_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblRange.MouseLeave
        If Me.lblRange IsNot Nothing Then
            If (Me.m_TextBox Is Nothing) OrElse (Me.m_TextBox IsNot Nothing AndAlso Not Me.m_TextBox.Focused) Then

                Me.lblRange.ForeColor = SystemColors.ControlDark
            End If
        End If
    End Sub

    ''' <summary>
    ''' A display mode change can switch between a text box and a label, so everything is rebuilt
    ''' rather than adjusted.
    ''' </summary>
    Protected Overrides Sub ChangeDisplayMode()
        BuildMainControl()
        PositionExtendedControls()
    End Sub

    Private Sub BuildMainControl()
        ' The container is cleared and every control field is set to Nothing. This forces the
        ' Create helpers, which only build when their field is Nothing, to make fresh controls
        ' tied to the new active control.
        If (Me.m_Locked) Then Return
        'unload previous controls
        Me.DisposeContainerControls()
        Me.m_TextBox = Nothing
        Me.m_Label = Nothing
        cbUnits = Nothing
        Me.lblUnits = Nothing
        Me.lblRange = Nothing
        ' Display modes other than Standard, Readonly and Label build no editing control, and
        ' GetActiveControl then returns Nothing.
        Select Case DisplayMode
            Case PropertyEditorDisplayMode.Readonly, PropertyEditorDisplayMode.Standard
                BuildTextBox()
            Case PropertyEditorDisplayMode.Label
                BuildLabel()
        End Select
        AddExtraControlsToLayout()
    End Sub

    Private Sub BuildTextBox()
        m_TextBox = New TextBox
        m_TextBox.Site = Me.Site
        m_TextBox.Anchor = AnchorStyles.Left Or AnchorStyles.Top
        m_TextBox.ReadOnly = (DisplayMode = PropertyEditorDisplayMode.Readonly)
        Me.m_TextBox.TabIndex = 1
        ControlContainer.Controls.Add(m_TextBox)
        m_TextBox.Left = 0
        ' Centres the box vertically. For example, a container 30 high and a box 20 high give a
        ' top of 5.
        m_TextBox.Top = (Me.ControlContainer.Height - m_TextBox.Height) / 2
        m_TextBox.Width = Me.EditingControlWidth
    End Sub

    Private Sub BuildLabel()
        m_Label = New Label
        m_Label.Site = Me.Site
        m_Label.AutoSize = True
        m_Label.Anchor = AnchorStyles.Left Or AnchorStyles.Top
        m_Label.TextAlign = ContentAlignment.MiddleLeft
        ' Placeholder text. LoadPropertyValue replaces it with the formatted value.
        m_Label.Text = "Label"
        Me.m_Label.TabIndex = 1
        ControlContainer.Controls.Add(m_Label)
        m_Label.Left = 0
        m_Label.Top = (Me.ControlContainer.Height - m_Label.Height) / 2
    End Sub


    Protected Overrides Sub LoadPropertyValue()
        ' Returns while PositionExtendedControls is running, so a reload triggered during layout
        ' does not rebuild the controls out from under it.
        If (Me.m_Loading) Then Return
        If (Me.BoundProperty Is Nothing) Then Return
        ' If no control exists yet, one is built. Otherwise only the previous error is cleared, so
        ' a reload always starts error-free.
        If (Me.GetActiveControl Is Nothing) Then
            Me.BuildMainControl()
        Else
            Me.ErrorProvider.SetError(Me.GetActiveControl, String.Empty)
        End If
        Dim value As Object = Me.BoundProperty.Value
        ' For enumeration-backed properties, the numeric member value is shown instead of the
        ' enumeration object.
        If (TypeOf (Me.BoundProperty) Is IEnumMemberProvider) Then
            value = CType(Me.BoundProperty, IEnumMemberProvider).NumericValue
        End If
        Dim format As NumericRepresentationAttribute = Me.BoundProperty.GetAttribute(Of NumericRepresentationAttribute)()
        ' Either the configured null value or NaN displays NullText. The NaN test is needed
        ' because a NaN NullValue never compares equal.
        If value = Me.NullValue OrElse Double.IsNaN(value) Then
            Me.GetActiveControl.Text = Me.NullText
        ElseIf (format IsNot Nothing) AndAlso format.Representation <> NumericRepresentation.Decimal Then
            If format.Representation = NumericRepresentation.Binary Then
                ' Binary representation shows the value truncated to a whole number in base 2; for
                ' example, 5 shows as 101.
                Me.GetActiveControl.Text = Convert.ToString(CLng(value), 2)
            Else
                Me.GetActiveControl.Text = String.Format("{0:X1}", value)
            End If
        Else
            ' The format string is built as "{0:#,0.####}", for example, so 1234.56789 displays as
            ' 1,234.5679 under the default format.
            Me.GetActiveControl.Text = String.Format("{0:" & Me.NumericFormat & "}", value)
        End If
        If TypeOf (Me.GetActiveControl) Is TextBox Then
            ' The box is read-only either because the property is read-only or because the editor
            ' is in Readonly mode.
            CType(Me.GetActiveControl, TextBox).ReadOnly = (Me.BoundProperty.IsReadOnly OrElse Me.DisplayMode = PropertyEditorDisplayMode.Readonly)
        End If
        ' The configured bounds are in base units and are converted into the property's current
        ' units. Without base units they are used as they stand.
        If (TypeOf (Me.BoundProperty) Is IPropertyWithUnits AndAlso Not (CType(Me.BoundProperty, IPropertyWithUnits).BaseUnits Is Nothing)) Then
            If (Me.MinimumValue > Single.MinValue) Then
                Me.m_CurrentMinimumValue = CType(Me.BoundProperty, IPropertyWithUnits).BaseUnits.ConvertValue(Me.MinimumValue, CType(Me.BoundProperty, IPropertyWithUnits).Units)
            End If
            If (Me.MaximumValue < Single.MaxValue) Then
                Me.m_CurrentMaximumValue = CType(Me.BoundProperty, IPropertyWithUnits).BaseUnits.ConvertValue(Me.MaximumValue, CType(Me.BoundProperty, IPropertyWithUnits).Units)
            End If
        Else
            Me.m_CurrentMinimumValue = Me.m_MinimumValue
            Me.m_CurrentMaximumValue = Me.m_MaximumValue
        End If
        ' A property that reports its own limits can only narrow the range computed above. A
        ' RangeAttribute instead replaces it, and is considered only when no such limits exist.
        Dim limited As ILimitedValue = TryCast(Me.BoundProperty, ILimitedValue)
        If (limited IsNot Nothing) Then
            If (limited.MaximumValue < Me.m_CurrentMaximumValue) Then
                Me.m_CurrentMaximumValue = limited.MaximumValue
            End If
            If (limited.MinimumValue > Me.m_CurrentMinimumValue) Then
                Me.m_CurrentMinimumValue = limited.MinimumValue
            End If
        ElseIf (BoundProperty.HasAttribute(GetType(RangeAttribute), True)) Then
            Dim RangeAttribute As RangeAttribute = CType(BoundProperty.GetAttribute(GetType(RangeAttribute), True), RangeAttribute)
            ' The attribute bounds are converted only when base units exist, and only for finite
            ' ends. Otherwise both ends are copied as they are, including unbounded markers.
            If (TypeOf (BoundProperty) Is IPropertyWithUnits AndAlso CType(BoundProperty, IPropertyWithUnits).BaseUnits IsNot Nothing) Then
                If (RangeAttribute.MinimumValue > Single.MinValue) Then
                    Me.m_CurrentMinimumValue = CType(BoundProperty, IPropertyWithUnits).BaseUnits.ConvertValue(RangeAttribute.MinimumValue, CType(BoundProperty, IPropertyWithUnits).Units)
                End If
                If (RangeAttribute.MaximumValue < Single.MaxValue) Then
                    Me.m_CurrentMaximumValue = CType(BoundProperty, IPropertyWithUnits).BaseUnits.ConvertValue(RangeAttribute.MaximumValue, CType(BoundProperty, IPropertyWithUnits).Units)
                End If
            Else
                Me.m_CurrentMinimumValue = RangeAttribute.MinimumValue
                Me.m_CurrentMaximumValue = RangeAttribute.MaximumValue
            End If
        End If
        ' Laying out again also refreshes the range label with the bounds just computed.
        Me.PositionExtendedControls()
    End Sub

    ''' <summary>
    ''' Specifies whether an empty text writes null to the property.
    ''' </summary>
    <Browsable(False), DefaultValue(False)> _
    Public Property WriteEmptyStringAsNull As Boolean
        Get
            Return m_WriteEmptyStringAsNull
        End Get
        Set(value As Boolean)
            m_WriteEmptyStringAsNull = value
        End Set
    End Property

    Protected Overrides Sub WritePropertyValue()
        If (Me.BoundProperty IsNot Nothing) Then
            ' Hidden, disabled or read-only editors never write, which also means IsInError leaves
            ' their error state untouched here.
            If Not Me.Enabled Then Return
            If Not ProgrammerVisible Then Return
            If (Me.BoundProperty.IsReadOnly) Then Return
            Dim oldCursor As Boolean
            Try
                ' For properties marked as slow to change, the wait cursor is shown. The Finally
                ' block restores it whatever the outcome.
                If (Me.BoundProperty.HasAttribute(GetType(TimeConsumingValueChangeAttribute), True, True)) Then
                    System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
                    oldCursor = True
                End If
                ' An empty text writes null when the editor is asked to.
                If m_WriteEmptyStringAsNull AndAlso Me.GetActiveControl.Text.Trim.Length = 0 Then
                    Me.ErrorProvider.SetError(Me.GetActiveControl, Me.CustomError)
                    Me.BoundProperty.Value = Nothing
                    Return
                End If
                Dim newValue As Double
                Dim numericFormat As NumericRepresentationAttribute = Me.BoundProperty.GetAttribute(Of NumericRepresentationAttribute)()
                ' Typing the null text in any letter case, such as NULL, selects NullValue, which
                ' is NaN by default.
                If String.Equals(Me.GetActiveControl.Text.Trim, Me.NullText, StringComparison.InvariantCultureIgnoreCase) Then
                    newValue = Me.NullValue
                ElseIf (numericFormat IsNot Nothing) AndAlso numericFormat.Representation <> NumericRepresentation.Decimal Then
                    If numericFormat.Representation = NumericRepresentation.Binary Then
                        ' Non-decimal text is parsed as a whole number, for example "101" as 5 in
                        ' binary or "FF" as 255 in hexadecimal. Invalid digits throw and end in
                        ' the Catch block.
                        newValue = Convert.ToInt64(Me.GetActiveControl.Text, 2)
                    Else
                        newValue = Convert.ToInt64(Me.GetActiveControl.Text, 16)
                    End If
                Else
                    newValue = NumberTools.ParseDouble(Me.GetActiveControl.Text)
                End If
                ' The check uses the current bounds, which are already expressed in the units
                ' being displayed.
                If Me.IsValueOutOfRange(newValue, Me.m_CurrentMinimumValue, Me.m_CurrentMaximumValue) Then
                    Dim max As String
                    Dim min As String
                    If (numericFormat IsNot Nothing) AndAlso numericFormat.Representation <> NumericRepresentation.Decimal Then
                        If numericFormat.Representation = NumericRepresentation.Binary Then
                            min = Convert.ToString(CLng(Me.m_CurrentMinimumValue), 2)
                            max = Convert.ToString(CLng(Me.m_CurrentMaximumValue), 2)
                        Else
                            min = Convert.ToString(CLng(Me.m_CurrentMinimumValue), 16).ToUpper()
                            max = Convert.ToString(CLng(Me.m_CurrentMaximumValue), 16).ToUpper()
                        End If
                    Else
                        ' Unbounded ends are shown with the culture's infinity symbols. With min 0
                        ' and no max, the message reads "The value must be between 0 and ∞." under
                        ' a culture using that symbol.
                        If (Me.m_CurrentMinimumValue <= Single.MinValue) Then
                            min = CultureInfo.CurrentCulture.NumberFormat.NegativeInfinitySymbol
                        Else
                            min = String.Format("{0:" & Me.NumericFormat & "}", Me.m_CurrentMinimumValue)
                        End If
                        If (Me.m_CurrentMaximumValue >= Single.MaxValue) Then
                            max = CultureInfo.CurrentCulture.NumberFormat.PositiveInfinitySymbol
                        Else
                            max = String.Format("{0:" & Me.NumericFormat & "}", Me.m_CurrentMaximumValue)
                        End If
                    End If

                    ' The value is not written when it is out of range, so the property keeps its
                    ' previous value while the error is shown.
                    Me.ErrorProvider.SetError(Me.GetActiveControl, String.Format("The value must be between {0} and {1}.", min, max))
                Else
                    If Me.BoundProperty IsNot Nothing Then
                        ' Setting the custom error text, rather than clearing it, lets a
                        ' caller-defined message stay attached while the value is valid.
                        Me.ErrorProvider.SetError(Me.GetActiveControl, Me.CustomError)
                        ' Saturation still runs after the range check, because the check compares
                        ' against rounded bounds and because NaN passes the check and is then
                        ' mapped by NullMode.
                        newValue = Me.SaturateValue(newValue, Me.m_CurrentMinimumValue, Me.m_CurrentMaximumValue)
                        Me.BoundProperty.Value = newValue
                    End If
                End If
            Catch ex As Exception
                ' Any parse or conversion failure, and any exception from the property setter,
                ' becomes the error text instead of propagating.
                Me.ErrorProvider.SetError(Me.GetActiveControl, ex.Message)
            Finally
                If oldCursor Then System.Windows.Forms.Cursor.Current = Cursors.Default
            End Try
        End If

    End Sub

    ''' <summary>
    ''' With other null modes, or with an unbounded end, NaN falls through to the comparisons. Those
    ''' are always False for NaN, so NaN counts as in range.
    ''' </summary>
    Private Function IsValueOutOfRange(ByVal value As Double, ByVal min As Double, ByVal max As Double) As Boolean
        'a NaN value is out of range if NullMode = GenerateOutOfRangeError and the property min and max are not equal to their natural min-max limits
        If Double.IsNaN(value) AndAlso Me.NullMode = NumericPropertyEditorNullMode.GenerateOutOfRangeError AndAlso min <> Single.MinValue AndAlso max <> Single.MaxValue Then Return True

        ' The bounds are rounded to the display format first, so a value typed at displayed
        ' precision is accepted. For example, a max of 1.23456 shows as 1.2346, and typing 1.2346
        ' is not rejected.
        If value > Me.GetRoundedValue(max) OrElse value < Me.GetRoundedValue(min) Then Return True

        Return False
    End Function

    Private Function GetRoundedValue(ByVal value As Double) As Double

        ' The Double extremes are returned unchanged without going through the format and parse
        ' round trip.
        If value = Double.MinValue OrElse value = Double.MaxValue Then Return value

        ' The bound is formatted with NumericFormat and parsed back, which leaves it with only the
        ' precision the user can see.
        Return NumberTools.ParseDouble(String.Format("{0:" & Me.NumericFormat & "}", value))
    End Function

    ''' <summary>
    ''' Clamps a value that already passed the range check. A value accepted only against a rounded
    ''' bound is pulled back to the exact bound, so 1.2346 becomes 1.23456 in the example above.
    ''' </summary>
    Private Function SaturateValue(ByVal value As Double, ByVal min As Double, ByVal max As Double) As Double

        'Return the null value specified in the saturation option
        If Double.IsNaN(value) AndAlso Me.NullMode = NumericPropertyEditorNullMode.SaturateToMinValue Then Return min
        ' With any other null mode, NaN passes both comparisons below and comes back as NaN from
        ' Math.Round, so it is written as is.
        If Double.IsNaN(value) AndAlso Me.NullMode = NumericPropertyEditorNullMode.SaturateToMaxValue Then Return max

        If (value > max) Then Return max
        If (value < min) Then Return min
        ' Rounding to ten decimals removes binary noise, so 0.1 + 0.2, which is
        ' 0.30000000000000004, is stored as 0.3.
        Return Math.Round(value, 10)

    End Function

#End Region

#Region "Units handling"

    Private Sub CreateUnitsComboBox()
        If Me.cbUnits Is Nothing Then
            Me.cbUnits = New ComboBox()
            ' The combo box is placed right of the active control, so the active control must
            ' exist before this is called.
            Me.cbUnits.Location = New System.Drawing.Point(GetActiveControl.Right + 10, 2)
            Me.cbUnits.Name = "cbUnits"
            Me.cbUnits.TabIndex = 1
            Me.cbUnits.DropDownStyle = ComboBoxStyle.DropDownList
            ' The description of the chosen display mode is used as the name of a Unit property.
            ' The combo box shows that property of each unit, and LoadUnits measures it.
            Me.cbUnits.DisplayMember = EnumTools.GetEnumMemberDescription(GetType(UnitsDisplayMode), Me.UnitsDisplayMode)
            Me.ControlContainer.Controls.Add(Me.cbUnits)
        End If
    End Sub

    ''' <summary>
    ''' The control is removed from the container before disposal, and the field is cleared so
    ''' CreateUnitsComboBox builds a new one next time.
    ''' </summary>
    Private Sub DisposeUnitsComboBox()
        If Me.cbUnits IsNot Nothing Then
            Me.ControlContainer.Controls.Remove(Me.cbUnits)
            Me.cbUnits.Dispose()
            Me.cbUnits = Nothing
        End If
    End Sub

    Private Sub LoadUnits()
        ' Items are added only while the list is empty. Later layouts keep the existing list and
        ' selection rather than refilling it.
        If TypeOf (Me.BoundProperty) Is IPropertyWithUnits AndAlso CType(Me.BoundProperty, IPropertyWithUnits).Units IsNot Nothing AndAlso Me.cbUnits.Items.Count = 0 Then
            Dim width As Integer = 0
            Using g As Graphics = Me.CreateGraphics
                ' The list is filled with every unit in the group of the property's current unit,
                ' so only compatible units can be chosen.
                For Each unit As Unit In CType(Me.BoundProperty, IPropertyWithUnits).Units.Group.Units
                    Me.cbUnits.Items.Add(unit)
                    ' Each display string is read by reflection through the property named in
                    ' DisplayMember, and the widest one is kept.
                    If g.MeasureString(CType(GetType(Unit).GetProperty(Me.cbUnits.DisplayMember).GetValue(unit, Nothing), String), Me.cbUnits.Font).Width > width Then
                        width = g.MeasureString(CType(GetType(Unit).GetProperty(Me.cbUnits.DisplayMember).GetValue(unit, Nothing), String), Me.cbUnits.Font).Width
                    End If
                Next
            End Using
            ' Selecting the current unit raises SelectedIndexChanged. The handler returns because
            ' PositionExtendedControls has set m_Loading, so no conversion happens here.
            Me.cbUnits.SelectedItem = CType(Me.BoundProperty, IPropertyWithUnits).Units
            ' The width is the widest text plus the margins plus room for the drop-down arrow,
            ' approximated by the vertical scroll bar width.
            Me.cbUnits.Width = width + Me.cbUnits.Margin.Horizontal + System.Windows.Forms.SystemInformation.VerticalScrollBarWidth
        End If
    End Sub

    Private Sub CreateUnitsLabel()
        If Me.lblUnits Is Nothing Then
            Me.lblUnits = New Label()
            Me.lblUnits.AutoSize = False
            Me.lblUnits.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            Me.lblUnits.Anchor = AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Bottom
            Me.lblUnits.Top = 0
            ' Placed 10 pixels right of the active control. PositionExtendedControls reads its
            ' right edge to place the range label.
            Me.lblUnits.Left = GetActiveControl.Right + 10
            Me.lblUnits.Name = "lblUnits"
            Me.lblUnits.TabIndex = 2
            Me.lblUnits.Text = "Units"
            Me.ControlContainer.Controls.Add(Me.lblUnits)
        End If
    End Sub

    Private Sub DisposeUnitsLabel()
        If Me.lblUnits IsNot Nothing Then
            Me.ControlContainer.Controls.Remove(Me.lblUnits)
            Me.lblUnits.Dispose()
            Me.lblUnits = Nothing
        End If
    End Sub

    Private Sub SetUnitsLabel()
        If Me.lblUnits IsNot Nothing Then
            ' Custom units take precedence over the property's own units. The label is hidden when
            ' neither supplies text.
            If Not String.IsNullOrEmpty(Me.CustomUnits) Then
                Me.lblUnits.Text = Me.CustomUnits
                Me.lblUnits.Visible = True
            ElseIf TypeOf (Me.BoundProperty) Is IPropertyWithUnits AndAlso CType(Me.BoundProperty, IPropertyWithUnits).Units IsNot Nothing Then
                Dim unitsDisplayMode As String = EnumTools.GetEnumMemberDescription(GetType(UnitsDisplayMode), Me.UnitsDisplayMode)
                ' The text comes from the Unit property whose name is the description of the
                ' selected display mode, the same lookup the combo box uses.
                Me.lblUnits.Text = CType(GetType(Unit).GetProperty(unitsDisplayMode).GetValue(CType(Me.BoundProperty, IPropertyWithUnits).Units, Nothing), String)
                Me.lblUnits.Visible = True
            Else
                Me.lblUnits.Visible = False
            End If
            ' Four pixels are added to the preferred width so the text is not clipped, since
            ' AutoSize is off.
            Me.lblUnits.Width = Me.lblUnits.PreferredWidth + 4
        End If
    End Sub

#End Region

#Region "Range handling"

    Private Sub CreateRangeLabel()
        If Me.lblRange Is Nothing Then
            Me.lblRange = New Label()
            Me.lblRange.AutoSize = False
            Me.lblRange.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            Me.lblRange.Anchor = AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Bottom
            Me.lblRange.Top = 0
            ' The initial position is only provisional. PositionExtendedControls moves the label
            ' past any units control.
            Me.lblRange.Left = GetActiveControl.Right + 10
            Me.lblRange.ForeColor = SystemColors.ControlDark
            Me.lblRange.Name = "lblRange"
            Me.lblRange.TabIndex = 2
            Me.lblRange.Text = "Range"
            Me.ControlContainer.Controls.Add(Me.lblRange)
        End If
    End Sub

    Private Sub DisposeRangeLabel()
        If Me.lblRange IsNot Nothing Then
            Me.ControlContainer.Controls.Remove(Me.lblRange)
            Me.lblRange.Dispose()
            Me.lblRange = Nothing
        End If
    End Sub

    Private Sub SetRangeLabel()
        If Me.lblRange IsNot Nothing Then

            ' At design time no property supplies converted bounds, so the configured ones are
            ' shown. At run time the converted and narrowed bounds are shown.
            Dim min As Double = Me.m_MinimumValue
            Dim max As Double = Me.m_MaximumValue
            If Not DesignMode Then
                min = Me.m_CurrentMinimumValue
                max = Me.m_CurrentMaximumValue
            End If

            Dim minString As String
            Dim maxString As String
            Dim minInfinity As Boolean
            Dim maxInfinity As Boolean
            Dim numericFormat As NumericRepresentationAttribute = Nothing
            If Me.BoundProperty IsNot Nothing Then numericFormat = Me.BoundProperty.GetAttribute(Of NumericRepresentationAttribute)()
            If (numericFormat IsNot Nothing) AndAlso numericFormat.Representation <> NumericRepresentation.Decimal Then
                ' Non-decimal ranges show whole-number bounds in base 2 or upper-case base 16,
                ' with infinity symbols for unbounded ends.
                If (min <= Single.MinValue) Then
                    minString = CultureInfo.CurrentCulture.NumberFormat.NegativeInfinitySymbol
                    minInfinity = True
                ElseIf numericFormat.Representation = NumericRepresentation.Binary Then
                    minString = Convert.ToString(CLng(min), 2)
                Else
                    minString = Convert.ToString(CLng(min), 16).ToUpper()
                End If
                If (max >= Single.MaxValue) Then
                    maxString = CultureInfo.CurrentCulture.NumberFormat.PositiveInfinitySymbol
                    maxInfinity = True
                ElseIf numericFormat.Representation = NumericRepresentation.Binary Then
                    maxString = Convert.ToString(CLng(max), 2)
                Else
                    maxString = Convert.ToString(CLng(max), 16).ToUpper()
                End If
            Else
                If (min <= Single.MinValue) Then
                    minString = CultureInfo.CurrentCulture.NumberFormat.NegativeInfinitySymbol
                    minInfinity = True
                Else
                    minString = String.Format("{0:" & Me.NumericFormat & "}", min)
                End If
                If (max >= Single.MaxValue) Then
                    maxString = CultureInfo.CurrentCulture.NumberFormat.PositiveInfinitySymbol
                    maxInfinity = True
                Else
                    maxString = String.Format("{0:" & Me.NumericFormat & "}", max)
                End If
            End If
            ' For example, min 0 with no max gives [0 ... ∞] under a culture using that symbol.
            Me.lblRange.Text = String.Format("[{0} ... {1}]", minString, maxString)
            Me.lblRange.Width = Me.lblRange.PreferredWidth
            Me.lblRange.ForeColor = SystemColors.ControlDark
            ' A fully unbounded range carries no information, so the label is hidden only when
            ' both ends are infinite.
            Me.lblRange.Visible = Not (minInfinity AndAlso maxInfinity)
        End If
    End Sub

#End Region

#Region "Position extended controls"

    Private Sub PositionExtendedControls()
        If (Me.m_Locked) Then Return
        If (Me.m_Loading) Then Return
        ' The flag is set for the rest of the layout. It suppresses the reload and unit-change
        ' handlers triggered by the combo box, and it is cleared at the end.
        Me.m_Loading = True

        ' Each control is placed 10 pixels right of the previous one, starting from the editing
        ' control. This line requires an active control to exist.
        Dim offset As Integer = Me.GetActiveControl.Right + 10

        If (Not String.IsNullOrEmpty(Me.CustomUnits)) OrElse TypeOf (Me.BoundProperty) Is IPropertyWithUnits AndAlso Not (CType(Me.BoundProperty, IPropertyWithUnits).Units Is Nothing) Then
            If Me.UnitsDisplayMode <> Win.UnitsDisplayMode.Hidden Then
                Dim freezeUnits As Boolean = If(TypeOf BoundProperty Is IPropertyWithUnits, CType(BoundProperty, IPropertyWithUnits).FreezeUnits, False)
                ' The combo box is used only when units may change, are not frozen, and the
                ' property has units. In that case CustomUnits is ignored, and in every other case
                ' a read-only label is shown instead.
                If (Me.m_UnitsChangeable AndAlso Not freezeUnits AndAlso TypeOf BoundProperty Is IPropertyWithUnits AndAlso CType(BoundProperty, IPropertyWithUnits).Units IsNot Nothing) Then
                    Me.DisposeUnitsLabel()
                    Me.CreateUnitsComboBox()
                    Me.LoadUnits()
                    offset = Me.cbUnits.Right + 10
                Else
                    Me.DisposeUnitsComboBox()
                    Me.CreateUnitsLabel()
                    Me.SetUnitsLabel()
                    offset = Me.lblUnits.Right + 10
                End If
            Else
                ' The Hidden display mode removes both units controls, even when custom units are
                ' set.
                Me.DisposeUnitsLabel()
                Me.DisposeUnitsComboBox()
            End If
        Else
            Me.DisposeUnitsLabel()
            Me.DisposeUnitsComboBox()
        End If

        If Me.m_RangeVisible Then
            Me.CreateRangeLabel()
            Me.SetRangeLabel()
            ' The range label follows the units control when there is one, and otherwise the
            ' editing control.
            Me.lblRange.Left = offset
        Else
            Me.DisposeRangeLabel()
        End If

        ' Extra controls are placed afterwards because their left edge comes from
        ' ExtraControlsLeftOffset, which reads the controls just positioned.
        Me.PositionExtraControls()
        Me.m_Loading = False
    End Sub

#End Region

    ''' <summary>
    ''' Returns the text box for Standard and Readonly modes, and the label otherwise. Either may be
    ''' Nothing until BuildMainControl has run.
    ''' </summary>
    Public Overrides Function GetActiveControl() As Control
        If Me.DisplayMode = PropertyEditorDisplayMode.Standard OrElse Me.DisplayMode = PropertyEditorDisplayMode.Readonly Then Return Me.m_TextBox
        Return Me.m_Label
    End Function
End Class
