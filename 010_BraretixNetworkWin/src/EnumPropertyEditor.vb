' Edits a bound property whose value is picked from a list of members. The editor shows a combo
' box in Standard and Readonly modes, a label in Label mode, or a row of bit-mask check editors
' when multiple selection applies. LoadPropertyValue first reads the range limits. LoadEnumValues
' then fills the shared m_EnumMembers list from one source: custom items, a provider attribute, an
' IEnumMemberProvider property, or the enum type. Finally the current value is mapped back to a
' member for display. Writing goes the other way: the combo selection or typed text becomes a
' number, a data object or a string, which is assigned to BoundProperty.Value. The m_Locked flag
' is set while the combo is filled, so selections made during loading are not written back.
Imports System.ComponentModel

Imports Braretix.Win.Controls
Imports Braretix.Shared.Tools
Imports Braretix.Shared.Properties

''' <summary>
''' Provides a specialized property editor for enum based properties.
''' </summary>
Public Class EnumPropertyEditor
    Inherits PropertyEditor

    ''' <summary>
    ''' Use this list to access list of custom enum values.
    ''' </summary>
    Private m_CustomEnumItems As List(Of CustomEnumItem)

    ''' <summary>
    ''' Holds the members that passed the range filter and the AddingEnumMember event. Each
    ''' LoadEnumValues call clears and refills it, and GetEnumMemberForValue and
    ''' BuildMultipleEditionControl search it. Unlike m_CustomEnumItems, this list is never Nothing.
    ''' </summary>
    Private m_EnumMembers As New List(Of CustomEnumItem)
    ''' <summary>
    ''' Indicates whether branch output is updating property value, property value changed handler won't update branch output
    ''' </summary>
    Private m_Locked As Boolean

    ''' <summary>
    ''' Indicates whether the list is sorted by member name. Best for global list of enum member (specified in the component panel)
    ''' </summary>
    Private m_Sorted As Boolean
    ''' <summary>
    ''' Range limits used by AddEnumMember. Each LoadPropertyValue call sets them from the
    ''' property's RangeAttribute, or resets them to the full Double range when there is none.
    ''' </summary>
    Private m_MinimumValue As Double = Double.MinValue
    Private m_MaximumValue As Double = Double.MaxValue
    Private m_AllowEditing As Boolean

    ''' <summary>
    ''' Only the getter's fallback reads this field: a Flags enum with no custom items reports
    ''' multiple selection whatever is stored here.
    ''' </summary>
    Private m_AllowMultipleSelection As Boolean

    ''' <summary>
    ''' Format used when allowing editing for number.
    ''' Effective only in dropdown mode
    ''' </summary>
    ''' <remarks></remarks>
    Private m_NumericFormat As String = "#,0.##"

    ''' <summary>
    ''' When True and a positive text width was measured, LoadEnumValues sets the combo width from
    ''' its widest item.
    ''' </summary>
    Private m_AutoSizeEditingControl As Boolean = True
    ''' <summary>
    ''' Starting combo width applied by BuildComboBox; LoadEnumValues may replace it later.
    ''' </summary>
    Private m_EditingControlWidth As Integer = 121

#Region "Standard mode related declarations"
    ''' <summary>
    ''' Base control used to edit the bound property.
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents m_ComboBox As ComboBox
#End Region

#Region "ReadOnly mode related declarations"
    Private m_Label As Label
#End Region

#Region "MultipleEditor logic"

    ''' <summary>
    ''' Holds one BooleanPropertyEditor for each single-bit member in multiple selection, plus any
    ''' extra controls. Its Layout event drives the height adjustment.
    ''' </summary>
    Private WithEvents m_FlowLayout As FlowLayoutPanel
    ''' <summary>
    ''' Set while a height update is pending, so that Layout or LocationChanged events raised by the
    ''' resize do not queue another update.
    ''' </summary>
    Private m_ResizingHeight As Boolean
    ''' <summary>
    ''' Bottom of the last flow child when the height was last assigned; a new height is assigned
    ''' only when this value differs.
    ''' </summary>
    Private m_CurrentLastControlPosition As Integer
    ''' <summary>
    ''' Last child of the flow panel; declared WithEvents so that its LocationChanged, for example
    ''' when it wraps to a new row, also triggers a height check.
    ''' </summary>
    Private WithEvents m_LastMultipleEditorControl As BooleanPropertyEditor
#End Region

#Region "Auto completion"
    ''' <summary>
    ''' BuildComboBox uses these settings only when the editor is not in free-text string mode.
    ''' </summary>
    Private m_AutoCompletionMode As AutoCompleteMode = AutoCompleteMode.None
    Private m_AutoCompletionSource As AutoCompleteSource = AutoCompleteSource.None
    Private m_AutoCompletionStrings As AutoCompleteStringCollection
#End Region

    ''' <summary>
    ''' Defines the custom enum to use. If left empty, the enum
    ''' values will be built from the bound property value enumeration.
    ''' </summary>
    <Category("Braretix"), DesignerSerializationVisibility(DesignerSerializationVisibility.Content), Description("Defines the list of custom enum members.")> _
    Public ReadOnly Property CustomEnumItems() As List(Of CustomEnumItem)
        Get
            ' Created on first read so that designer content serialization and callers always get
            ' a list to add to. LoadEnumValues reads the field directly and treats both Nothing
            ' and an empty list as having no custom items.
            If (m_CustomEnumItems Is Nothing) Then
                m_CustomEnumItems = New List(Of CustomEnumItem)
            End If
            Return m_CustomEnumItems
        End Get
    End Property

    ''' <summary>
    ''' Returns the selected custom enum member or
    ''' attempts to create one if the PropertyEnumMember is available
    ''' and the DataObject is null.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property SelectedItem() As CustomEnumItem
        Get
            If BoundProperty Is Nothing Then Return Nothing

            ' Without a combo (Label mode or multiple selection), the raw property value is
            ' matched against m_EnumMembers, so a prior LoadEnumValues call is needed to get a
            ' result.
            If m_ComboBox Is Nothing Then
                Return GetEnumMemberForValue(BoundProperty.Value)
            End If

            ' TryCast gives Nothing when the combo shows typed text that is not in the list;
            ' WritePropertyValue then treats that text as a number or as an error.
            Return TryCast(m_ComboBox.SelectedItem, CustomEnumItem)
        End Get
    End Property

    ''' <summary>
    ''' Indicates whether the editing control will be resized to fit
    ''' its content.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Category("Braretix"), [Description]("Indicates whether the editing control will be resized to fit its content."), DefaultValue(True)> _
    Public Property AutoSizeEditingControl() As Boolean
        Get
            Return m_AutoSizeEditingControl
        End Get
        Set(ByVal value As Boolean)
            m_AutoSizeEditingControl = value
        End Set
    End Property

    <Category("Braretix")> _
    <Description("Indicates whether to sort the editing control values.")> _
    <DefaultValue(False)> _
    Public Property Sorted() As Boolean
        Get
            Return m_Sorted
        End Get
        Set(ByVal value As Boolean)
            m_Sorted = value

            ' BuildControl creates an empty combo; its items appear only after the next
            ' LoadEnumValues call.
            If DisplayMode = PropertyEditorDisplayMode.Standard OrElse _
                DisplayMode = PropertyEditorDisplayMode.Readonly Then
                Call BuildControl()
            End If
        End Set
    End Property

    <Category("Braretix")> _
    <Description("Indicates whether to allow editing of the dropdown list values.")> _
    <DefaultValue(False)> _
    Public Property AllowEditing() As Boolean
        Get
            ' With no bound property, the stored setting is returned unchanged.
            If (BoundProperty Is Nothing) Then
                Return m_AllowEditing
            End If

            ' A read-only property never allows editing, whatever is stored.
            If (BoundProperty.IsReadOnly) Then
                Return False
            End If

            Dim attr As CustomEnumProviderAttribute = _
                DirectCast(BoundProperty.GetAttribute(GetType(CustomEnumProviderAttribute), True), _
                CustomEnumProviderAttribute)

            ' A CustomEnumProviderAttribute overrides the stored setting: a restrictive provider
            ' forbids typing and a non-restrictive one allows it.
            If Not attr Is Nothing Then
                Return Not attr.Restrictive
            Else
                Return m_AllowEditing
            End If
        End Get
        Set(ByVal value As Boolean)
            m_AllowEditing = value

            ' Only Standard mode rebuilds here; LoadEnumValues later chooses the drop-down style
            ' from this getter.
            If (DisplayMode = PropertyEditorDisplayMode.Standard) Then
                Call BuildControl()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Specify the numbering format to use.If AllowEditing is True and the selected numeric value
    ''' does not exist in the combo, the operator will be able to choose any numeric value according to this
    ''' format that is within the range of the extended property Min/Max values.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Category("Braretix")> _
    <DefaultValue("#,0.##")> _
    <Description("Specify the numbering format to use.  Effective only when AllowEditing is set to True.")> _
    Public Property NumericFormat() As String
        Get
            Return m_NumericFormat
        End Get
        Set(ByVal value As String)
            ' Used as the format part of "{0:format}" when DisplayEnumMemberInCombo shows a value
            ' that has no list entry.
            m_NumericFormat = value
        End Set
    End Property

    <Category("Braretix")> _
    <DefaultValue(121)> _
    <Description("Specifies the width of the editing control.")> _
    Public Property EditingControlWidth() As Integer
        Get
            Return m_EditingControlWidth
        End Get
        Set(ByVal value As Integer)
            m_EditingControlWidth = value

            If (DisplayMode = PropertyEditorDisplayMode.Standard OrElse _
                 DisplayMode = PropertyEditorDisplayMode.Readonly) Then
                Call BuildControl()
            End If
        End Set
    End Property

    <Browsable(False)> _
    Public Overrides ReadOnly Property IsInError() As Boolean
        Get
            ' A hidden or disabled editor is never in error, and any error on its combo is
            ' cleared.
            If (Not ProgrammerVisible OrElse Not Enabled) Then
                If Not m_ComboBox Is Nothing Then
                    ErrorProvider.SetError(m_ComboBox, String.Empty)
                End If

                Return False
            End If

            ' Reading this property writes the combo's current value to the bound property, so the
            ' ErrorProvider text checked next reflects fresh validation. This side effect happens
            ' on every read that gets past the guard above.
            WritePropertyValue()

            ' Only a combo can carry an error here, so Label mode and multiple selection always
            ' report False.
            Return (Not m_ComboBox Is Nothing AndAlso _
                (Not String.IsNullOrEmpty(ErrorProvider.GetError(m_ComboBox))))
        End Get
    End Property

    <Category("Braretix"), DefaultValue(False), Description("Whether multiple elements can be selected. This is often used with Flags enumerations.")> _
    Public Property AllowMultipleSelection() As Boolean
        Get
            ' A Flags enum with no custom items always uses check editors. For example, members
            ' Read=1 and Write=2 give two BooleanPropertyEditors.
            If (CustomEnumItems.Count = 0 AndAlso _
                Not BoundProperty Is Nothing AndAlso _
                BoundProperty.ValueType.IsEnum AndAlso _
                BoundProperty.ValueType.IsDefined(GetType(FlagsAttribute), True)) Then
                Return True
            End If
            Return m_AllowMultipleSelection
        End Get
        Set(ByVal value As Boolean)
            m_AllowMultipleSelection = value
        End Set
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Overrides ReadOnly Property ExtraControlsLeftOffset() As Integer
        Get
            ' In multiple selection, extra controls go into the flow panel (see
            ' AddExtraControlToLayout), so no left offset applies.
            If (AllowMultipleSelection) Then Return 0

            Return MyBase.ExtraControlsLeftOffset
        End Get
    End Property

    <Category("Braretix"), DefaultValue(AutoCompleteMode.None), Description("Specifies the mode for the automatic completion")> _
    Public Property AutoCompletionMode() As AutoCompleteMode
        Get
            Return m_AutoCompletionMode
        End Get
        Set(ByVal value As AutoCompleteMode)
            m_AutoCompletionMode = value
            If DisplayMode = PropertyEditorDisplayMode.Standard Then BuildControl()
        End Set
    End Property

    <Category("Braretix"), DefaultValue(AutoCompleteSource.None), Description("Specifies the source complete strings used for automatic completion")> _
    Public Property AutoCompletionSource() As AutoCompleteSource
        Get
            Return m_AutoCompletionSource
        End Get
        Set(ByVal value As AutoCompleteSource)
            m_AutoCompletionSource = value
            If DisplayMode = PropertyEditorDisplayMode.Standard Then BuildControl()
        End Set
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property AutoCompletionStrings() As AutoCompleteStringCollection
        Get
            ' An assigned collection takes precedence; otherwise a new collection is built on
            ' every read.
            If Not m_AutoCompletionStrings Is Nothing Then Return m_AutoCompletionStrings

            Dim colReturn As New AutoCompleteStringCollection
            Dim objMembers As List(Of PropertyEnumMember)
            ' Names come only from a provider attribute; without one, the returned collection is
            ' empty.
            If Not BoundProperty Is Nothing AndAlso DirectCast(BoundProperty, ObjectMember).HasAttribute(GetType(CustomEnumProviderAttribute), True) Then
                Dim customEnum = DirectCast(DirectCast(BoundProperty, ObjectMember).GetAttribute(GetType(CustomEnumProviderAttribute), True), CustomEnumProviderAttribute)
                objMembers = customEnum.GetEnumMembers(BoundProperty)
                For Each member In objMembers
                    colReturn.Add(member.Name)
                Next

            End If
            Return colReturn
        End Get
        Set(ByVal value As AutoCompleteStringCollection)
            m_AutoCompletionStrings = value
            If DisplayMode = PropertyEditorDisplayMode.Standard Then BuildControl()
        End Set
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property BoundToString() As Boolean
        Get
            ' String-typed properties are edited as free text instead of being mapped to members.
            If BoundProperty Is Nothing Then Return False
            If BoundProperty.ValueType Is GetType(String) Then
                Return True
            End If
            ' An Object-typed property counts as a string only while its current value is a
            ' String, so the result can change as the value changes.
            If BoundProperty.ValueType Is GetType(Object) AndAlso TryCast(BoundProperty.Value, String) IsNot Nothing Then
                Return True
            End If
            Return False
        End Get
    End Property

#Region "AddingEnumMember event"
    Public Delegate Sub AddingEnumMemberEventHandler(ByVal sender As Object, ByVal e As AddingEnumMemberEventArgs)
    Public Event AddingEnumMember As AddingEnumMemberEventHandler

#End Region

#Region "Form Event Handlers"

    ''' <summary>
    ''' In the designer, the control is built at load so that the chosen display mode is visible.
    ''' </summary>
    Private Sub EnumPropertyEditor_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        If (DesignMode) Then
            Call BuildControl()
        End If
    End Sub

    Private Sub m_ComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_ComboBox.SelectedIndexChanged
        ' m_Locked is True while LoadPropertyValue fills and selects the combo, so those
        ' programmatic selections are not written back.
        If (Me.m_Locked) Then
            Exit Sub
        End If

        If (BoundProperty Is Nothing) Then
            Exit Sub
        End If

        Me.m_Locked = True

        ' In read-only cases a user pick is undone by reselecting the member that matches the
        ' bound value. The lock keeps that reselection from running this handler's logic again.
        If (Me.DisplayMode = PropertyEditorDisplayMode.Readonly OrElse BoundProperty.IsReadOnly) Then
            Call DisplayEnumMemberInCombo()
        Else
            Call WritePropertyValue()
        End If

        Me.m_Locked = False
    End Sub
#End Region

    'Checks if the value put in the combobox exists in the list when
    'AllowEditing is set to True. If not, the value is set according
    'to what is selected in the ComboBox's list
    Private Sub m_ComboBox_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_ComboBox.Leave
        ' When typing is allowed, leaving the control either snaps the text to an exact list
        ' entry, found without regard to case, which writes through the selection handler when the
        ' index changes, or writes the free text through WritePropertyValue as a number or an
        ' error.
        If Not DesignMode AndAlso AllowEditing Then
            Dim index As Integer = m_ComboBox.FindStringExact(m_ComboBox.Text)
            If index = -1 Then
                WritePropertyValue()
            Else
                m_ComboBox.SelectedIndex = index
            End If
        End If
    End Sub

    Protected Overrides Sub ChangeDisplayMode()
        Call BuildControl()
    End Sub

    Private Sub BuildControl()
        ' Previous controls are disposed before new ones are made, so a rebuild leaves at most one
        ' of combo, label or flow panel.
        Call DisposeContainerControls()
        Call DisposeFlowLayoutControl()

        m_ComboBox = Nothing
        m_Label = Nothing

        ' Multiple selection takes precedence over display mode. The flow panel starts empty and
        ' is filled later by BuildMultipleEditionControl.
        If (Not AllowMultipleSelection) Then
            Select Case Me.DisplayMode
                Case PropertyEditorDisplayMode.Standard, PropertyEditorDisplayMode.Readonly
                    Call BuildComboBox()
                Case PropertyEditorDisplayMode.Label
                    Call BuildLabel()
            End Select
        Else
            Call CreateFlowLayoutControl()
        End If

        ' Extra controls are added again after every rebuild; in multiple selection they go into
        ' the flow panel.
        AddExtraControlsToLayout()
    End Sub

    Private Sub BuildComboBox()
        Me.m_ComboBox = New ComboBox()
        ' Shares this editor's site, so the child control sees the same design-time context.
        Me.m_ComboBox.Site = Me.Site
        Me.m_ComboBox.Anchor = (AnchorStyles.Left Or AnchorStyles.Top)
        Me.m_ComboBox.TabIndex = 1
        Me.ControlContainer.Controls.Add(Me.m_ComboBox)
        Me.m_ComboBox.Left = 0
        ' Centers the combo vertically. For example, a container 30 high and a combo 21 high give
        ' CInt(4.5), which banker's rounding makes 4.
        Me.m_ComboBox.Top = CInt((Me.ControlContainer.Height - Me.m_ComboBox.Height) / 2)
        Me.m_ComboBox.Width = Me.EditingControlWidth
        Me.m_ComboBox.Sorted = Me.Sorted

        ' Free-text string editing suggests completions from the combo's own items. Otherwise the
        ' configured settings apply, and AutoCompletionStrings may be built from a provider
        ' attribute.
        If BoundToString AndAlso AllowEditing Then
            Me.m_ComboBox.AutoCompleteMode = AutoCompleteMode.SuggestAppend
            Me.m_ComboBox.AutoCompleteSource = AutoCompleteSource.ListItems
            Me.m_ComboBox.AutoCompleteCustomSource = Nothing
        Else
            Me.m_ComboBox.AutoCompleteMode = Me.AutoCompletionMode
            Me.m_ComboBox.AutoCompleteSource = Me.AutoCompletionSource
            Me.m_ComboBox.AutoCompleteCustomSource = Me.AutoCompletionStrings
        End If

    End Sub

    Private Sub BuildLabel()
        Me.m_Label = New Label()
        Me.m_Label.Site = Me.Site
        Me.m_Label.AutoSize = True
        Me.m_Label.TextAlign = ContentAlignment.MiddleLeft
        ' Placeholder text that SetLabel replaces when a value is loaded.
        Me.m_Label.Text = "Label"
        Me.m_Label.TabIndex = 1
        Me.ControlContainer.Controls.Add(Me.m_Label)
        Me.m_Label.Left = 0
        Me.m_Label.Top = CInt((Me.ControlContainer.Height - Me.m_Label.Height) / 2)
    End Sub

    Private Sub SetLabel()
        ' String-bound values are shown as they are. Other values show the matching member's text,
        ' or blank when no member matches, for example one dropped by the range filter.
        If Me.BoundToString Then
            Me.m_Label.Text = BoundProperty.Value
        Else
            Dim enumMember As CustomEnumItem = GetEnumMemberForValue(BoundProperty.Value)

            If (enumMember Is Nothing) Then
                Me.m_Label.Text = String.Empty
            Else
                Me.m_Label.Text = enumMember.ToString()
            End If
        End If
    End Sub

#Region "Property Value Loading"

    Protected Overrides Sub OnBoundPropertyValueChanged(ByVal sender As Object, ByVal e As Braretix.Shared.Properties.PropertyValueChangedEventArgs)
        'ReadOnly mode using list box for multiple sections doesn't redraw every time
        If AllowMultipleSelection AndAlso Not Object.Equals(e.RootEvent.OldValue, e.RootEvent.NewValue) Then
            Exit Sub
        End If
        MyBase.OnBoundPropertyValueChanged(sender, e)
    End Sub

    Protected Overrides Sub LoadPropertyValue()
        If (BoundProperty Is Nothing) Then
            Exit Sub
        End If

        ' The range is read before the list is built, because AddEnumMember filters against it.
        Dim attr As RangeAttribute = DirectCast( _
            BoundProperty.GetAttribute(GetType(RangeAttribute), True), _
            RangeAttribute)

        If (Not attr Is Nothing) Then
            Me.m_MinimumValue = attr.MinimumValue
            Me.m_MaximumValue = attr.MaximumValue
        Else
            Me.m_MinimumValue = Double.MinValue
            Me.m_MaximumValue = Double.MaxValue
        End If

        If (Not AllowMultipleSelection) Then
            Select Case Me.DisplayMode
                Case PropertyEditorDisplayMode.Standard, PropertyEditorDisplayMode.Readonly
                    ' An existing combo is reused and refilled; it is built only when missing.
                    If (Me.m_ComboBox Is Nothing) Then
                        Call BuildControl()
                    End If

                    ' Blocks the selection handler while items are cleared, added and selected.
                    Me.m_Locked = True

                    Call LoadEnumValues()
                    Call DisplayEnumMemberInCombo()

                    Me.m_Locked = False

                Case PropertyEditorDisplayMode.Label
                    If (Me.m_Label Is Nothing) Then
                        Call BuildControl()
                    End If

                    Call LoadEnumValues()
                    ' Clears any earlier error on the label before its text is set.
                    ErrorProvider.SetError(m_Label, String.Empty)
                    Call SetLabel()
            End Select
        Else
            ' Members are collected first; BuildMultipleEditionControl then makes one flag editor
            ' for each single-bit member.
            Call LoadEnumValues()
            Call BuildMultipleEditionControl()
        End If

        ' Extra controls are positioned only after the main content has been built and sized.
        PositionExtraControls()
    End Sub

    Private Sub LoadEnumValues()
        'This method is called each time the combo values need to
        'be reloaded (e.g. the list of valid enums changes dynamically
        'during the editor's lifetime).

        Dim width As Integer = -1

        Dim g As Graphics = Nothing

        'Prepare the combobox data or
        'prepare the string used to set the label's text
        'If flags, create the necessary editors

        If (Not Me.m_ComboBox Is Nothing) Then
            ' Graphics from the combo are used to measure item text and are disposed by the Using
            ' block. Without a combo, g stays Nothing, which Using allows, and AddEnumMember never
            ' measures.
            g = Me.m_ComboBox.CreateGraphics()

            Me.m_ComboBox.Items.Clear()

            'must always be done or the combo selected value will sometimes
            'be erased in window data refresh
            Call Braretix.Win.Controls.LayoutLogic.SuspendLayout(Me)

            ' DropDown lets the user type values; DropDownList limits the choice to list items.
            Me.m_ComboBox.DropDownStyle = If(AllowEditing, ComboBoxStyle.DropDown, ComboBoxStyle.DropDownList)

            Call Braretix.Win.Controls.LayoutLogic.ResumeLayout(Me)
        End If

        ' Cleared on every call, so reloading never duplicates members, even when there is no
        ' combo.
        Me.m_EnumMembers.Clear()

        Using g

            ' Sources are tried in order: non-empty custom items, an IEnumMemberProvider property,
            ' a provider attribute, then the enum type. If none applies, the list stays empty and
            ' width stays -1.
            If Not Me.m_CustomEnumItems Is Nothing AndAlso _
                Me.m_CustomEnumItems.Count > 0 Then

                'Use custom enum members
                width = Me.BuildComboFromCustomItems(g)

            ElseIf TypeOf BoundProperty Is IEnumMemberProvider Then
                ' BuildComboFromPropertyEnumMembers checks the attribute first, so a property that
                ' is both a provider and attributed gets the attribute's members.
                width = Me.BuildComboFromPropertyEnumMembers(g)
            ElseIf DirectCast(BoundProperty, ObjectMember).HasAttribute(GetType(CustomEnumProviderAttribute), True) Then
                width = Me.BuildComboFromPropertyEnumMembers(g)
            ElseIf BoundProperty.ValueType.IsEnum Then
                'Use Enum
                width = Me.BuildComboFromEnum(g)
            End If
        End Using

        ' Free-text string editing uses a fixed width of 200.
        If BoundToString AndAlso AllowEditing AndAlso (Not Me.m_ComboBox Is Nothing) Then
            Me.m_ComboBox.Width = 200
        ElseIf (width > 0) AndAlso Me.AutoSizeEditingControl AndAlso (Not Me.m_ComboBox Is Nothing) Then
            ' For example, a widest item of 90, a right margin of 3 and a scroll bar width of 17
            ' give a width of 110.
            Me.m_ComboBox.Width = width + Me.m_ComboBox.Margin.Right + SystemInformation.VerticalScrollBarWidth
        End If
    End Sub

    ''' <summary>
    ''' Custom items are added unchanged, keeping their own display mode and DataObject.
    ''' </summary>
    Private Function BuildComboFromCustomItems(ByVal g As Graphics) As Integer
        'Integer width is only used for single selection logic
        Dim width As Integer = 0

        For Each member In Me.m_CustomEnumItems
            Call AddEnumMember(member, g, width)
        Next

        Return width
    End Function

    Private Function BuildComboFromPropertyEnumMembers(ByVal g As Graphics) As Integer
        'Integer width is only used for single selection logic
        Dim width As Integer = 0

        Dim members As New List(Of PropertyEnumMember)

        If DirectCast(BoundProperty, ObjectMember).HasAttribute(GetType(CustomEnumProviderAttribute), True) Then
            'Use CustomEnumProviderAttribute
            Dim customEnum As CustomEnumProviderAttribute = DirectCast(DirectCast(BoundProperty, ObjectMember).GetAttribute(GetType(CustomEnumProviderAttribute), True), CustomEnumProviderAttribute)
            ' The attribute produces its members from the bound property.
            members = customEnum.GetEnumMembers(BoundProperty)
        ElseIf TypeOf BoundProperty Is IEnumMemberProvider Then
            'Use enum members defined in the BoundProperty
            members = CType(BoundProperty, IEnumMemberProvider).GetMembers()
        End If

        For Each member As PropertyEnumMember In members
            ' Generated items have no DataObject, so GetEnumMemberForValue matches them by numeric
            ' value, and writes store NumericValue.
            Dim item As CustomEnumItem = New CustomEnumItem(member.NumericValue, member.Name, String.Empty)
            item.DisplayMode = CustomEnumDisplayMode.MemberName
            Call AddEnumMember(item, g, width)
        Next

        Return width
    End Function

    Private Function BuildComboFromEnum(ByVal g As Graphics) As Integer
        'Integer width is only used for single selection logic
        Dim width As Integer = 0

        ' Each pair supplies a Long member value and the display text returned by EnumTools.
        For Each pair As KeyValuePair(Of Long, String) In EnumTools.GetEnumMembersUsingDescription(Me.BoundProperty.ValueType)
            Dim item As CustomEnumItem = New CustomEnumItem(pair.Key, pair.Value, String.Empty)
            item.DisplayMode = CustomEnumDisplayMode.MemberName
            Call AddEnumMember(item, g, width)
        Next

        Return width
    End Function

    Private Sub AddEnumMember(ByVal member As CustomEnumItem, ByVal g As Graphics, ByRef currentSize As Integer)
        ' Out-of-range members are dropped before the event is raised, so handlers never see them.
        ' For example, with a RangeAttribute of 0 to 10, a member valued 12 is skipped.
        If member.NumericValue < Me.m_MinimumValue Then
            Exit Sub
        End If

        If member.NumericValue > Me.m_MaximumValue Then
            Exit Sub
        End If

        Dim args As AddingEnumMemberEventArgs = New AddingEnumMemberEventArgs(member)
        Dim size As Integer = 0

        ' Subscribers may set Cancel to keep a member out of both lists.
        OnAddingEnumMember(args)

        If Not args.Cancel Then
            ' Kept members go into m_EnumMembers even without a combo, because Label mode and
            ' multiple selection look values up there.
            m_EnumMembers.Add(member)
            If Not Me.m_ComboBox Is Nothing Then
                Me.m_ComboBox.Items.Add(member)
                ' Text is measured in the combo's font, and the ByRef currentSize keeps the
                ' maximum across calls.
                size = CInt(g.MeasureString(member.ToString(), Me.m_ComboBox.Font).Width)
                If (size > currentSize) Then
                    currentSize = size
                End If
            End If
        End If
    End Sub

    Private Sub BuildMultipleEditionControl()
        ' An existing panel is reused with only its children disposed; otherwise a new one is
        ' created.
        If (Me.m_FlowLayout Is Nothing) Then
            Call CreateFlowLayoutControl()
        Else
            Call DisposeContainerControls(Me.m_FlowLayout)
        End If

        'Create the children editors
        For Each item As CustomEnumItem In Me.m_EnumMembers
            ' The binary text with trailing zeros trimmed has length 1 only when exactly one bit
            ' is set. For example, 4 gives "100", then "1", and gets an editor, while 6 gives "11"
            ' and 0 gives "", so neither combined masks nor zero get editors.
            If Convert.ToString(CType(item.NumericValue, Long), 2).TrimEnd("0"c).Length = 1 Then
                Me.CreateFlagEditor(item)
            End If
        Next
    End Sub

    Private Sub CreateFlagEditor(ByVal item As CustomEnumItem)
        'This method is only called for powers of two
        Dim editor As BooleanPropertyEditor = _
            New BooleanPropertyEditor()

        ' Each editor toggles its own bit of the shared bound property.
        editor.UseBitMask = True
        editor.BitMask = CType(item.NumericValue, Long)
        editor.PropertyName = item.ToString()
        editor.AutoResizePropertyNameInContainer = False
        editor.Top = 0
        editor.BoundProperty = Me.BoundProperty

        ' Places the check control just to the right of the name label's preferred width.
        editor.RuntimeEditingControlsLeftOffset = editor.lblPropertyName.PreferredWidth + 1

        ' Each editor takes the panel's height and no margin, so editors sit flush in a row.
        editor.Height = Me.m_FlowLayout.Height
        editor.Margin = New Padding(0, 0, 0, 0)

        Me.AddToFlowLayoutControl(editor)
    End Sub

    Private Sub CreateFlowLayoutControl()
        ' Disposes any earlier panel and its children before the new one is created.
        Me.DisposeFlowLayoutControl()

        Me.m_FlowLayout = New FlowLayoutPanel
        Me.m_FlowLayout.FlowDirection = FlowDirection.LeftToRight
        Me.m_FlowLayout.Padding = New Padding(0)
        ' The panel fills the container and wraps children left to right; wrapping is what later
        ' triggers the height adjustment.
        Me.m_FlowLayout.AutoSize = True
        Me.m_FlowLayout.Dock = DockStyle.Fill
        Me.ControlContainer.Padding = New Padding(0)
        Me.ControlContainer.Controls.Add(Me.m_FlowLayout)
    End Sub

    Private Sub DisposeFlowLayoutControl()
        If Me.m_FlowLayout Is Nothing Then Exit Sub

        Call DisposeContainerControls(Me.m_FlowLayout)
        Me.m_FlowLayout.Dispose()
        Me.m_FlowLayout = Nothing
        ' Clearing the WithEvents field also detaches its LocationChanged handler.
        Me.m_LastMultipleEditorControl = Nothing
    End Sub

    Private Sub AddToFlowLayoutControl(ByVal control As BooleanPropertyEditor)
        If Me.m_FlowLayout Is Nothing Then Exit Sub

        If Not Me.m_FlowLayout.Controls.Contains(control) Then
            Me.m_FlowLayout.Controls.Add(control)
        End If

        ' Each control is widened to its preferred width plus 8.
        control.Width = control.PreferredSize.Width + 8

        ' The panel's last child becomes the watched control, which is not always the control just
        ' passed in when that control was already present.
        Me.m_LastMultipleEditorControl = CType(Me.m_FlowLayout.Controls(Me.m_FlowLayout.Controls.Count - 1), BooleanPropertyEditor)
    End Sub

    Private Sub HandleMultipleSelectionHeightAdjustments() Handles m_FlowLayout.Layout, m_LastMultipleEditorControl.LocationChanged
        ' Skips the check if an update is pending, or if the panel, parent, handle or children are
        ' missing; BeginInvoke below needs the handle.
        If Me.m_ResizingHeight Then Exit Sub
        If (Me.m_FlowLayout Is Nothing) Then Exit Sub
        If (Me.Parent Is Nothing) Then Exit Sub
        If (Not Me.IsHandleCreated) Then Exit Sub
        If Me.m_FlowLayout.Controls.Count = 0 Then Exit Sub

        ' Acts only when the last child's bottom has moved since the last assignment.
        If Me.m_FlowLayout.Controls(Me.m_FlowLayout.Controls.Count - 1).Bottom <> _
            Me.m_CurrentLastControlPosition Then

            Dim parentForm As Form = Me.FindForm()

            If (Not parentForm Is Nothing) Then
                ' With a form, form layout is suspended and the height is assigned later through
                ' BeginInvoke, after the current layout pass. AssignMultipleSectionEditorHeight
                ' clears the flag in its Finally block.
                Me.m_ResizingHeight = True
                Call Braretix.Win.Controls.LayoutLogic.SuspendLayout(parentForm, True)
                Me.BeginInvoke(New Action(AddressOf Me.AssignMultipleSectionEditorHeight))
            Else
                Call AssignMultipleSectionEditorHeight()
            End If
        End If
    End Sub

    Private Sub AssignMultipleSectionEditorHeight()
        Try
            If Me.m_FlowLayout Is Nothing OrElse Me.m_FlowLayout.Controls.Count = 0 Then Exit Sub

            Dim firstControl As Control = Me.m_FlowLayout.Controls(0)
            Dim lastControl As Control = Me.m_FlowLayout.Controls(Me.m_FlowLayout.Controls.Count - 1)
            ' Several rows are detected when the last child sits lower than the first. For
            ' example, bottoms of 24 and 48 give a height of 56, while a single row with bottom 24
            ' gives 24.
            Dim isMultiLine As Boolean = firstControl.Bottom < lastControl.Bottom

            If isMultiLine Then
                'expand for flag child in second line
                Me.Height = lastControl.Bottom + 8
            Else
                Me.Height = lastControl.Bottom
            End If

            ' Remembered so that a later layout with the same bottom does not resize again.
            Me.m_CurrentLastControlPosition = lastControl.Bottom
        Finally
            ' Resumes form layout and clears the flag even after an early exit or an exception,
            ' matching the suspension made in the handler.
            Dim parentForm As Form = Me.FindForm()

            If (Not parentForm Is Nothing) Then
                Braretix.Win.Controls.LayoutLogic.ResumeLayout(parentForm, True)
            End If

            Me.m_ResizingHeight = False
        End Try
    End Sub

    Private Sub RemoveFromFlowLayoutControl(ByVal control As Control)
        If Me.m_FlowLayout Is Nothing Then Exit Sub

        ' A control is removed only when it is present, so removing a missing control does
        ' nothing.
        If Me.m_FlowLayout.Controls.Contains(control) Then
            Me.m_FlowLayout.Controls.Remove(control)
        End If
    End Sub

#End Region

#Region "Write values"

    Protected Overrides Sub WritePropertyValue()
        If (Not Me.BoundProperty Is Nothing) Then
            ' Nothing is written when the editor is disabled, hidden, not in Standard mode, or in
            ' multiple selection.
            If (Not Me.Enabled) Then
                Exit Sub
            End If

            If (Not ProgrammerVisible) Then
                Exit Sub
            End If

            If (DisplayMode <> PropertyEditorDisplayMode.Standard) Then
                Exit Sub
            End If

            If (AllowMultipleSelection) Then Exit Sub

            Dim isBusy As Boolean

            Try
                ' Shows a wait cursor for properties marked TimeConsumingValueChangeAttribute; the
                ' Finally block restores it.
                If DirectCast(BoundProperty, ObjectMember).HasAttribute(GetType(TimeConsumingValueChangeAttribute), True, True) Then
                    System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
                    isBusy = True
                End If
                Dim enumMember As CustomEnumItem = Me.SelectedItem
                If Me.BoundToString Then
                    ' String-bound editors write the raw text; Return still runs the Finally
                    ' block.
                    Me.BoundProperty.Value = Me.m_ComboBox.Text
                    Return
                End If
                Dim tempNumber As Double
                ' Typed text not in the list is accepted only when editing is allowed and the text
                ' parses. For example, "12.5" is stored as the Double 12.5, with no range check
                ' here.
                If enumMember Is Nothing AndAlso AllowEditing AndAlso NumberTools.TryParseDouble(Me.m_ComboBox.Text, tempNumber) Then
                    Me.BoundProperty.Value = tempNumber
                    Exit Sub
                ElseIf enumMember Is Nothing Then
                    ' Sets an "Invalid value" error only when no custom error is already set.
                    If (Not Me.m_ComboBox Is Nothing) AndAlso String.IsNullOrEmpty(CustomError) Then
                        ErrorProvider.SetError(Me.m_ComboBox, "Invalid value")
                        Exit Sub
                    End If
                Else
                    If (Not Me.m_ComboBox Is Nothing) AndAlso String.IsNullOrEmpty(CustomError) Then
                        ErrorProvider.SetError(Me.m_ComboBox, String.Empty)
                    End If

                    ' A member's DataObject takes precedence; otherwise its NumericValue is
                    ' written.
                    If (enumMember.DataObject Is Nothing) Then
                        Me.BoundProperty.Value = enumMember.NumericValue
                    Else
                        Me.BoundProperty.Value = enumMember.DataObject
                    End If
                End If

            Catch ex As Exception
                ' Any exception from the assignment becomes the combo's error text.
                ErrorProvider.SetError(Me.m_ComboBox, ex.Message)
            Finally
                If (isBusy) Then System.Windows.Forms.Cursor.Current = Cursors.Default
            End Try
        End If
    End Sub
#End Region

#Region "Value to combobox entry translation"
    Private Sub DisplayEnumMemberInCombo()
        If (Me.m_ComboBox Is Nothing) Then
            Exit Sub
        End If

        ' The error is cleared first, so a valid value removes a stale error.
        ErrorProvider.SetError(Me.m_ComboBox, String.Empty)

        If BoundToString Then
            Me.m_ComboBox.Text = BoundProperty.Value
        ElseIf TypeOf BoundProperty Is IEnumMemberProvider Then
            ' IEnumMemberProvider properties are matched by their NumericValue instead of by
            ' Value.
            Me.m_ComboBox.SelectedItem = GetEnumMemberForValue(DirectCast(BoundProperty, IEnumMemberProvider).NumericValue)
        Else
            Me.m_ComboBox.SelectedItem = GetEnumMemberForValue(BoundProperty.Value)
        End If

        ' When nothing matched and typing is allowed, the raw value is shown formatted. For
        ' example, 1234.5 with "#,0.##" shows as 1,234.5, with culture-dependent separators. Enum
        ' values are converted with CInt first.
        If (AllowEditing AndAlso Me.m_ComboBox.SelectedIndex = -1) Then
            If BoundToString Then Exit Sub
            'This allows setting the property to a value that was not originally in the list
            If TypeOf BoundProperty.Value Is System.Enum Then
                'Cast enum property value to an integer
                Me.m_ComboBox.Text = String.Format("{0:" & NumericFormat & "}", CInt(BoundProperty.Value))
            Else
                Me.m_ComboBox.Text = String.Format("{0:" & NumericFormat & "}", BoundProperty.Value)
            End If
        ElseIf Me.Enabled AndAlso Me.m_ComboBox.SelectedIndex = -1 Then
            ' Otherwise an unmatched value is flagged, but only while the editor is enabled.
            ErrorProvider.SetError(Me.m_ComboBox, "Invalid value")
        End If
    End Sub

    Private Function GetEnumMemberForValue(ByVal value As Object) As CustomEnumItem
        ' A Nothing value never matches a member.
        If value Is Nothing Then Return Nothing

        For Each item As CustomEnumItem In Me.m_EnumMembers
            If Not item.DataObject Is Nothing Then
                'Use DataObject if available
                If value.Equals(item.DataObject) Then
                    Return item
                End If
            Else
                If TypeOf value Is IConvertible Then
                    Try
                        ' Otherwise the value is converted to Double in the invariant culture and
                        ' compared with the item's NumericValue. Values that fail to convert are
                        ' skipped without an error.
                        Dim converted As Double = CType(value, IConvertible).ToDouble(System.Globalization.CultureInfo.InvariantCulture)

                        If converted.Equals(item.NumericValue) Then
                            Return item
                        End If
                    Catch ex As Exception
                    End Try
                End If
            End If
        Next

        ' The first match wins; Nothing means no member matched.
        Return Nothing
    End Function
#End Region

    Protected Overridable Sub OnAddingEnumMember(ByVal e As AddingEnumMemberEventArgs)
        ' Raised once for each in-range member while the list loads, before the member is stored.
        RaiseEvent AddingEnumMember(Me, e)
    End Sub

    Public Overrides Function GetActiveControl() As Control
        ' Readonly mode also uses the combo. Other cases return the label, which is Nothing when
        ' none was built.
        If DisplayMode = PropertyEditorDisplayMode.Standard OrElse DisplayMode = PropertyEditorDisplayMode.Readonly Then
            Return m_ComboBox
        End If

        Return m_Label
    End Function

    Protected Overrides Sub OnPropertyNameDoubleClicked(ByVal e As System.EventArgs)
        MyBase.OnPropertyNameDoubleClicked(e)

        ' Double-clicking the name moves to the next item and wraps from last to first. For
        ' example, with 3 items, index 2 becomes 0, and no selection (-1) becomes 0. In read-only
        ' cases the selection handler reverts the pick.
        If (Not Me.m_ComboBox Is Nothing) AndAlso (Me.m_ComboBox.Items.Count > 0) Then
            If (Me.m_ComboBox.SelectedIndex = Me.m_ComboBox.Items.Count - 1) Then
                Me.m_ComboBox.SelectedIndex = 0
            Else
                Me.m_ComboBox.SelectedIndex += 1
            End If
        End If
    End Sub

    Protected Overrides Function GetDefaultReadOnlyDisplayMode() As PropertyEditorDisplayMode
        ' Read-only properties show as a label by default.
        Return PropertyEditorDisplayMode.Label
    End Function

    Protected Overrides Sub AddExtraControlToLayout(ByVal control As Control)
        ' In multiple selection, extra controls must be BooleanPropertyEditor instances for the
        ' DirectCast to succeed.
        If (AllowMultipleSelection) Then
            Call AddToFlowLayoutControl(DirectCast(control, BooleanPropertyEditor))
        Else
            Call MyBase.AddExtraControlToLayout(control)
        End If
    End Sub

    Protected Overrides Sub RemoveExtraControlFromLayout(ByVal control As Control)
        ' Removal mirrors AddExtraControlToLayout, so a control leaves the container it was added
        ' to.
        If (AllowMultipleSelection) Then
            Call RemoveFromFlowLayoutControl(control)
        Else
            Call MyBase.RemoveExtraControlFromLayout(control)
        End If
    End Sub
End Class
