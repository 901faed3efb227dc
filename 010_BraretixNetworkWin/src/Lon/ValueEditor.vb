' Provides a Windows Forms control that shows and edits the value of one Drf.TreeNodeBase field.
' Setting ObjectToBind starts the chain LoadObjectFromQuery, LoadObject, LoadField and LoadValue,
' which subscribes to the field, applies the custom limits, builds either a combo box (enum or
' custom list) or a text box, and fills the units and range labels. User edits go back to the
' field through ValidateTextBox and WriteTextboxValue, or through the combo box handlers. Field
' changes come back through OnFieldChanged, which reloads the display and raises ValueChanged.
' Numbers are shown as base value times NumericScaling plus NumericOffset, and input is converted
' back with the inverse. The m_Loading flag keeps reloads from being written back, and
' BeginInit/EndInit hold off layout until initialization ends.
Imports System.ComponentModel
Imports Braretix.Shared
Imports Braretix.Shared.Tools
Imports Braretix.Network.Data.Lon

Namespace Lon
<System.ComponentModel.DefaultEvent("ValueChanged")> _
Public Class ValueEditor
    Implements IObjectBindableControl
    Implements System.ComponentModel.ISupportInitialize

#Region "Private declarations"

    ''' <summary>
    ''' The object received from a parent or set directly. LoadObjectFromQuery resolves it, through
    ''' ObjectQuery when one is set, into the field that is actually edited.
    ''' </summary>
    Private m_ObjectToBind As Object
    Private m_InheritObject As Boolean = True
    Private m_FieldNameVisible As Boolean = True
    Private m_UnitsVisible As Boolean = True
    Private m_CustomUnits As String
    Private m_RangeVisible As Boolean = True
    ''' <summary>
    ''' The field currently edited. While a field is held here, OnFieldChanged is subscribed to its
    ''' ValueChanged event, and LoadField moves that subscription whenever the field is replaced.
    ''' </summary>
    Private m_LoadedField As Drf.TreeNodeBase
    ''' <summary>
    ''' True while LoadValue is filling the editors, so the combo box handler and ValidateTextBox
    ''' treat the resulting programmatic changes as display only and do not write them back to the
    ''' field.
    ''' </summary>
    Private m_Loading As Boolean
    Private m_FirstLoad As Boolean
    Private m_ObjectQuery As String
    Private m_NumericFormat As String
    ''' <summary>
    ''' Display value = base value * m_NumericScaling + m_NumericOffset. User input and the custom
    ''' limits are converted back by subtracting the offset and then dividing by the scaling.
    ''' </summary>
    Private m_NumericScaling As Double = 1.0R
    Private m_NumericOffset As Double
    ''' <summary>
    ''' The custom limits are stored in display units and default to the Integer range.
    ''' SetCustomLimits converts them to base units before intersecting them with the field's type
    ''' limits.
    ''' </summary>
    Private m_MinimumValue As Double = Integer.MinValue
    Private m_MaximumValue As Double = Integer.MaxValue
    Private m_CustomEnumItems As ValueEditorList
    Private m_CustomEnumEnabled As Boolean
    ''' <summary>
    ''' Set between BeginInit and EndInit. Property setters made during designer initialization then
    ''' skip layout, and EndInit lays the control out once.
    ''' </summary>
    Private m_Locked As Boolean
    Private m_EditorSize As Size
    ''' <summary>
    ''' X coordinate of the combo box or text box. The field name label sits at the left edge of the
    ''' control, before this position.
    ''' </summary>
    Private m_EditorLeft As Integer = 71
    Private m_FieldName As String = "FieldName:"
    Private m_MaxLength As Integer = 32767
    Private m_ReadOnly As Boolean
    Private m_IsInError As Boolean
    Private m_CharacterCasing As Windows.Forms.CharacterCasing
    Private m_CustomError As String
    Private m_AllowComboEditing As Boolean
    ''' <summary>
    ''' The editor's own provider, used until a parent assigns another one through the ErrorProvider
    ''' property.
    ''' </summary>
    Private m_ErrorProvider As New Windows.Forms.ErrorProvider()
    ''' <summary>
    ''' Besides driving Visible, a false value makes IsInError report False, so a hidden editor
    ''' never blocks its parent.
    ''' </summary>
    Private m_ProgrammerVisible As Boolean = True

#End Region

#Region "Public properties"
    <Description("The size of the editor."), Category("Braretix")> _
    Public Property EditorSize() As Size
        Get
            Return m_EditorSize
        End Get
        Set(ByVal value As Size)
            m_EditorSize = value

            ' Each layout property lays the child controls out again at once, unless the control
            ' is between BeginInit and EndInit.
            PositionControlsWithSuspend()
        End Set
    End Property

    <Description("The left coordinate of the editor."), Category("Braretix"), _
    DefaultValue(71)> _
    Public Property EditorLeft() As Integer
        Get
            Return m_EditorLeft
        End Get
        Set(ByVal value As Integer)
            m_EditorLeft = value

            PositionControlsWithSuspend()
        End Set
    End Property

    <DefaultValue(True), _
    Description("Indicates whether to display the field name in front of the editor."), _
    Category("Braretix")> _
    Public Property FieldNameVisible() As Boolean
        Get
            Return m_FieldNameVisible
        End Get
        Set(ByVal value As Boolean)
            m_FieldNameVisible = value

            PositionControlsWithSuspend()
        End Set
    End Property

    <Description("The name of the field to display in front of the editor."), Category("Braretix"), _
    DefaultValue("FieldName:")> _
    Public Property [FieldName]() As String
        Get
            Return m_FieldName
        End Get
        Set(ByVal value As String)
            m_FieldName = value

            PositionControlsWithSuspend()
        End Set
    End Property

    <DefaultValue(True), _
    Description("Indicates whether to display the measurement units."), _
    Category("Braretix")> _
    Public Property UnitsVisible() As Boolean
        Get
            Return m_UnitsVisible
        End Get
        Set(ByVal value As Boolean)
            m_UnitsVisible = value

            PositionControlsWithSuspend()
        End Set
    End Property

    <DefaultValue(""), _
        Description("The units to be displayed insted of default units from TreeNodeBase object."), _
        Category("Braretix")> _
    Public Property CustomUnits() As String
        Get
            Return m_CustomUnits
        End Get
        Set(ByVal value As String)
            m_CustomUnits = value

            PositionControlsWithSuspend()
        End Set
    End Property

    <Description("Indicates whether to display the range."), Category("Braretix"), DefaultValue(True)> _
    Public Property RangeVisible() As Boolean
        Get
            Return m_RangeVisible
        End Get
        Set(ByVal value As Boolean)
            m_RangeVisible = value

            PositionControlsWithSuspend()
        End Set
    End Property

    <Description("Indicates the object query to perform from a parent object to obtain the entity object to load. The parent object must be an object like an EntityPanel that distributes an object to its children."), Category("Braretix"), DefaultValue("")> _
    Public Property ObjectQuery() As String Implements IObjectBindableControl.ObjectQuery
        Get
            Return m_ObjectQuery
        End Get
        Set(ByVal value As String)
            ' The new query takes effect only the next time ObjectToBind is set or the value is
            ' reloaded.
            m_ObjectQuery = value
        End Set
    End Property

    <Description("Indicates whether the control will inherit the bindable object from its parent."), Category("Braretix"), DefaultValue(True)> _
    Public Property InheritObject() As Boolean Implements IObjectBindableControl.InheritObject
        Get
            Return m_InheritObject
        End Get
        Set(ByVal value As Boolean)
            m_InheritObject = value
        End Set
    End Property

    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property ObjectToBind() As Object Implements IObjectBindableControl.ObjectToBind
        Get
            Return m_ObjectToBind
        End Get
        Set(ByVal value As Object)
            ' Setting the object resolves the query and reloads the editor immediately.
            m_ObjectToBind = value

            LoadObjectFromQuery()
        End Set
    End Property

    <DefaultValue(""), _
        Description("The format to apply on numeric values before displaying it in the text field."), _
        Category("Braretix")> _
    Public Property NumericFormat() As String
        Get
            Return m_NumericFormat
        End Get
        Set(ByVal value As String)
            m_NumericFormat = value

            ' Changing the display transform re-derives the custom limits, redisplays the field's
            ' value, then pushes the current text back through the new inverse transform.
            SetCustomLimits()
            ReloadValue()
            ValidateValue()
        End Set
    End Property

    <DefaultValue(1.0R), _
        Description("The scaling to apply on numeric values before displaying it in the text field."), _
        Category("Braretix")> _
    Public Property NumericScaling() As Double
        Get
            Return m_NumericScaling
        End Get
        Set(ByVal value As Double)
            m_NumericScaling = value

            ' Example: a base value of 250 with scaling 0.1 and offset 0 is displayed as 25, and
            ' typing 30 stores 300.
            SetCustomLimits()
            ReloadValue()
            ValidateValue()
        End Set
    End Property

    <DefaultValue(0.0R), _
        Description("The offset to apply on numeric values before displaying it in the text field."), _
        Category("Braretix")> _
    Public Property NumericOffset() As Double
        Get
            Return m_NumericOffset
        End Get
        Set(ByVal value As Double)
            m_NumericOffset = value

            SetCustomLimits()
            ReloadValue()
            ValidateValue()
        End Set
    End Property

    <DefaultValue(-2147483648.0R), _
        Description("A custom minimum for numeric values. This value will be asigned to the custom limits of the field."), _
        Category("Braretix")> _
    Public Property MinimumValue() As Double
        Get
            Return m_MinimumValue
        End Get
        Set(ByVal value As Double)
            ' The minimum is given in display units. Example: MinimumValue 0, offset -40, scaling
            ' 0.5 gives (0 - (-40)) / 0.5 = 80 in base units, which SetCustomLimits then raises to
            ' the type minimum if needed.
            m_MinimumValue = value

            SetCustomLimits()
            ReloadValue()
            ValidateValue()
        End Set
    End Property

    <DefaultValue(2147483647.0R), _
        Description("A custom maximum for numeric values. This value will be asigned to the custom limits of the field."), _
        Category("Braretix")> _
    Public Property MaximumValue() As Double
        Get
            Return m_MaximumValue
        End Get
        Set(ByVal value As Double)
            m_MaximumValue = value

            SetCustomLimits()
            ReloadValue()
            ValidateValue()
        End Set
    End Property

    <DefaultValue(32767), _
        Description("Specifies the maximum number of characters that can be entered into the text field."), _
        Category("Braretix")> _
    Public Property MaxLength() As Integer
        Get
            Return m_MaxLength
        End Get
        Set(ByVal value As Integer)
            ' Values outside 1 to 32767 are ignored silently, and the previous length is kept.
            If value > 0 And value <= 32767 Then
                m_MaxLength = value

                PositionControlsWithSuspend()
            End If
        End Set
    End Property

    <System.ComponentModel.Editor(GetType(ValueEditorListEditor), GetType(Drawing.Design.UITypeEditor)), _
        DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Content), _
        Description("A list of custom enum members."), _
        Category("Braretix")> _
    Public ReadOnly Property CustomEnumItems() As ValueEditorList
        Get
            ' The list is created on first access so the designer's content serialization always
            ' has a list to fill. From then on the Is Nothing checks on m_CustomEnumItems are
            ' false.
            If m_CustomEnumItems Is Nothing Then
                m_CustomEnumItems = New ValueEditorList()
            End If

            Return m_CustomEnumItems
        End Get
    End Property

    <Description("Enables a custom enum list."), _
        Category("Braretix"), _
        DefaultValue(False)> _
    Public Property CustomEnumEnabled() As Boolean
        Get
            Return m_CustomEnumEnabled
        End Get
        Set(ByVal value As Boolean)
            m_CustomEnumEnabled = value
        End Set
    End Property

    <DefaultValue(GetType(Object), Nothing), _
    Description("The value associated with the loaded field."), Category("Braretix")> _
    Public Property [Value]() As Object
        Get
            ' Returns the field's raw base value, without scaling, offset or format.
            If Not m_LoadedField Is Nothing Then
                Return m_LoadedField.Value
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As Object)
            ' With a text box the value goes through WriteTextboxValue, so range and conversion
            ' errors appear on the error provider instead of being thrown. With a combo box the
            ' value is written to the field directly.
            If Not txtValue Is Nothing Then
                WriteTextboxValue(value)
            ElseIf Not m_LoadedField Is Nothing Then
                m_LoadedField.Value = value
            End If
        End Set
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Overrides Property Text() As String
        Get
            ' Reflects whichever editor currently exists. It is Nothing before the first layout
            ' has created either editor.
            If Not txtValue Is Nothing Then
                Return txtValue.Text
            ElseIf Not cboValue Is Nothing Then
                Return cboValue.Text
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As String)
            If Not txtValue Is Nothing Then
                ' Validating right away parses the new text and writes it to the field, the same
                ' way as when focus leaves the text box.
                txtValue.Text = value
                ValidateValue()
            ElseIf Not cboValue Is Nothing Then
                cboValue.Text = value
            End If
        End Set
    End Property

    <Browsable(False)> _
    Public ReadOnly Property IsInError() As Boolean Implements IObjectBindableControl.IsInError
        Get
            ' Read-only and hidden editors never report an error, so a parent that checks
            ' IsInError does not count them.
            If [ReadOnly] Then
                Return False
            End If

            If Not ProgrammerVisible Then
                Return False
            End If

            Return m_IsInError
        End Get
    End Property

    <Description("The case of the characters to display."), Category("Braretix"), _
    DefaultValue(GetType(Windows.Forms.CharacterCasing), "Normal")> _
    Public Property CharacterCasing() As Windows.Forms.CharacterCasing
        Get
            Return m_CharacterCasing
        End Get
        Set(ByVal value As Windows.Forms.CharacterCasing)
            m_CharacterCasing = value

            If Not txtValue Is Nothing Then
                txtValue.CharacterCasing = value
            End If
        End Set
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property CustomError() As String
        Get
            Return m_CustomError
        End Get
        Set(ByVal value As String)
            m_CustomError = value

            ' Re-validating shows the custom error on the active editor immediately, or clears it
            ' when the new value is empty.
            ValidateValue()
        End Set
    End Property

    <Description("Whether the user can edit data."), Category("Braretix"), DefaultValue(False)> _
    Public Property [ReadOnly]() As Boolean
        Get
            Return m_ReadOnly
        End Get
        Set(ByVal value As Boolean)
            ' LoadValue can also force m_ReadOnly to True when the owner entity is read-only. A
            ' combo box is not disabled; instead its selection handler reverts any change while
            ' read-only.
            m_ReadOnly = value

            If Not txtValue Is Nothing Then
                txtValue.ReadOnly = value
            End If
        End Set
    End Property

    <Browsable(False)> _
    Public ReadOnly Property FieldNameWidth() As Integer
        Get
            If lblFieldName Is Nothing Then
                Return 0
            Else
                ' Width of the auto-sized field name label, or 0 when the label has been removed
                ' because the field name is hidden.
                Return lblFieldName.Width
            End If
        End Get
    End Property

    Public Property AllowComboEditing() As Boolean
        Get
            Return m_AllowComboEditing
        End Get
        Set(ByVal value As Boolean)
            m_AllowComboEditing = value
            If Not cboValue Is Nothing Then
                ' Free text entry is allowed only when editing is allowed and the editor is not
                ' read-only. This applies to an existing combo box, and CreateComboBox applies the
                ' same rule to a new one.
                If m_AllowComboEditing AndAlso Not m_ReadOnly Then
                    cboValue.DropDownStyle = ComboBoxStyle.DropDown
                Else
                    cboValue.DropDownStyle = ComboBoxStyle.DropDownList
                End If
            End If
        End Set
    End Property

    <Browsable(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public Property ErrorProvider() As Windows.Forms.ErrorProvider Implements IObjectBindableControl.ErrorProvider
        Get
            Return m_ErrorProvider
        End Get
        Set(ByVal value As Windows.Forms.ErrorProvider)
            m_ErrorProvider = value
        End Set
    End Property

    <Description("Set the visibility of the control and turn on or off the error management on the control."), _
    Category("Braretix"), _
    DefaultValue(True)> _
    Public Property ProgrammerVisible() As Boolean Implements IObjectBindableControl.ProgrammerVisible
        Get
            Return m_ProgrammerVisible
        End Get
        Set(ByVal value As Boolean)
            m_ProgrammerVisible = value

            ' Visibility and error reporting change together here. SetProgrammerVisible can change
            ' error reporting alone.
            Me.Visible = value
        End Set
    End Property

#End Region

    Public Event AddingEnumMember(ByVal sender As Object, ByVal e As AddingEnumMemberEventArgs)
    Public Event ValueChanged(ByVal sender As Object, ByVal e As EventArgs)

#Region "Control methods"

    Private Sub ValueEditor_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Fits the control's height to the editor plus 2 pixels before the first layout.
        Height = EditorSize.Height + 2

        PositionControlsWithSuspend()
    End Sub

#End Region

#Region "Loading procedures"

    ''' <summary>
    ''' Resolves which object to edit. With an object and a query, the query result is used. Without
    ''' a query, the object is used directly only when InheritObject is False. An inheriting editor
    ''' with no query therefore loads Nothing and unbinds its field.
    ''' </summary>
    Private Sub LoadObjectFromQuery()
        Dim obj As Object = Nothing

        ' If an object is set to bind and a query is specified, uses them to find
        ' the object to bind.
        If m_ObjectToBind IsNot Nothing AndAlso Not String.IsNullOrEmpty(m_ObjectQuery) Then
            obj = ObjectTools.GetObjectFromQuery(m_ObjectToBind, m_ObjectQuery)
        Else
            ' If the object has no parent or does not inherit from it, uses the 
            ' locally set to bind object.
            If Not m_InheritObject Then
                obj = m_ObjectToBind
            End If
        End If

        LoadObject(obj)
    End Sub

    ''' <summary>
    ''' Maps the resolved object to a field: a DataEntity gives its root field node, a TreeNodeBase
    ''' is used as is, Nothing unbinds, and any other type raises ArgumentException.
    ''' </summary>
    Private Sub LoadObject(ByVal obj As Object)
        ' Find the field type to bind from the object type.
        If TypeOf obj Is DataEntity Then
            LoadField(DirectCast(obj, DataEntity).RootFieldNode)
        ElseIf TypeOf obj Is Drf.TreeNodeBase Then
            LoadField(DirectCast(obj, Drf.TreeNodeBase))
        ElseIf obj Is Nothing Then
            LoadField(Nothing)
        Else
            Throw New ArgumentException("The type """ + obj.GetType().ToString() + """ is not supported.", "obj")
        End If
    End Sub

    Private Sub LoadField(ByVal field As Drf.TreeNodeBase)
        ' The handler is removed from the old field first. Otherwise that field would keep
        ' reloading this editor after it is replaced, and reloading the same field would subscribe
        ' it twice.
        If Not m_LoadedField Is Nothing Then
            ' Remove from the field the handler to update display when the field changes.
            RemoveHandler m_LoadedField.ValueChanged, AddressOf OnFieldChanged
        End If

        ' Save the field.
        m_LoadedField = field

        If Not m_LoadedField Is Nothing Then
            ' Add to the field the handler to update display when the field changes.
            AddHandler m_LoadedField.ValueChanged, AddressOf OnFieldChanged

            ' The limits are applied before LoadValue so the range label and later validation
            ' reflect this editor's minimum and maximum.
            SetCustomLimits()
        End If

        ' Load the value of the field in the editor.
        LoadValue()
    End Sub

    Private Sub SetCustomLimits()
        If m_LoadedField Is Nothing Then
            Return
        End If

        If TypeOf m_LoadedField Is Drf.ILimitedRange Then
            ' Retrieve lowest to apply
            Dim minLimit As Double = Math.Max(DirectCast(m_LoadedField, Drf.ILimitedRange).TypeLimits.MinimumBase, (m_MinimumValue - m_NumericOffset) / m_NumericScaling)

            ' Set the new minimum and maximum
            DirectCast(m_LoadedField, Drf.ILimitedRange).CustomLimits.MinimumBase = minLimit

            ' Symmetric to the minimum: Min keeps the custom maximum no higher than the type
            ' maximum.
            Dim maxLimit As Double = Math.Min(DirectCast(m_LoadedField, Drf.ILimitedRange).TypeLimits.MaximumBase, (m_MaximumValue - m_NumericOffset) / m_NumericScaling)
            DirectCast(m_LoadedField, Drf.ILimitedRange).CustomLimits.MaximumBase = maxLimit
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the whole display from m_LoadedField. The order is: choose and place the editor,
    ''' fill it, set units and range, then lay out again so the auto-sized labels are placed by
    ''' their real widths.
    ''' </summary>
    Private Sub LoadValue()
        ' Let the value editor know a loading is in progress.
        m_Loading = True

        If m_LoadedField Is Nothing Then
            Return
        End If

        ' A read-only owner entity forces the editor to read-only. Nothing in this method sets it
        ' back to False.
        If Not m_LoadedField.OwnerEntity Is Nothing Then
            If m_LoadedField.OwnerEntity.ReadOnly Then
                m_ReadOnly = True
            End If
        End If

        ' Suspends all layout events.
        SuspendLayout()

        ' If this is the first load
        If m_FirstLoad Then
            ' Position the controls.
            PositionControls()

            ' Prevent another position to occur.
            m_FirstLoad = False
        End If

        ' Make sure the editor matching the field type exists before the value is loaded into it.
        PositionControls()

        ' A custom list takes precedence over the field's kind. This is the same condition
        ' PositionControls uses to decide that a combo box exists.
        Dim useCustomList As Boolean = m_CustomEnumEnabled And Not m_CustomEnumItems Is Nothing
        If useCustomList Then
            LoadComboBoxValue()
        Else
            If TypeOf m_LoadedField Is Drf.EnumTreeNode Then
                LoadComboBoxValue()
            Else
                LoadTextBoxValue()
            End If
        End If

        If m_UnitsVisible Then
            ' VB string comparison treats Nothing as equal to String.Empty, so unset custom units
            ' fall back to the field's own units.
            If m_CustomUnits <> String.Empty Then
                lblUnits.Text = m_CustomUnits
            Else
                lblUnits.Text = m_LoadedField.Units
            End If
        End If

        ' Set the range label properties
        If TypeOf m_LoadedField Is Drf.ILimitedRange And m_RangeVisible Then
            ' Example: absolute limits 0 and 100, scaling 0.1, offset 0, format "0.0" give "[0.0 -
            ' 10.0]".
            lblRange.Text = "[" + GetFormattedNumericValue(DirectCast(m_LoadedField, Drf.ILimitedRange).AbsoluteMinimum) + " - " + GetFormattedNumericValue(DirectCast(m_LoadedField, Drf.ILimitedRange).AbsoluteMaximum) + "]"
        End If

        ' Make sure controls are correctly laid out.
        PositionControls()

        ' Reprise des processus de positionnement des contrôles
        ResumeLayout()

        ' Loading complete
        m_Loading = False
    End Sub

#Region "Special Value Loading Procedures"
    Private Sub LoadTextBoxValue()
        Try
            ' Scalar fields are shown through the display transform. Any other field kind assigns
            ' its raw value to Text.
            If TypeOf m_LoadedField Is Drf.ScalarTreeNode Then
                txtValue.Text = GetFormattedNumericValue(CDbl(m_LoadedField.Value))
            Else
                txtValue.Text = m_LoadedField.Value
            End If

            ' The editor's own ErrorProvider is used until a parent assigns one. It is used here
            ' and in CreateComboBox and CreateTextBox without a null check.
            m_ErrorProvider.SetError(txtValue, String.Empty)
            m_IsInError = False
        Catch ex As Exception
            m_ErrorProvider.SetError(txtValue, ex.Message)
            m_IsInError = True
        End Try

        ' Re-applied on every load because m_ReadOnly may have been forced by the owner entity
        ' since the text box was created.
        txtValue.ReadOnly = m_ReadOnly
    End Sub

    Private Sub LoadComboBoxValue()
        Dim list As ValueEditorList

        ' If custom value is enabled
        If m_CustomEnumEnabled And Not m_CustomEnumItems Is Nothing Then
            ' Use the customs items.
            list = m_CustomEnumItems
        Else
            list = New ValueEditorList
            ' Charge les membres de la liste
            For Each member As KeyValuePair(Of Integer, Drf.EnumMemberInfo) In DirectCast(m_LoadedField, Drf.EnumTreeNode).Members
                Dim item As New ValueEditorItem(member.Value)
                list.Add(item)
            Next
        End If

        ' Optionnally add other enum member that have not been already added
        list = GetComboBoxItemsToDisplay(list)

        ' Replacing the DataSource can raise SelectedIndexChanged. The handler ignores it because
        ' m_Loading is set during every call path into this method.
        cboValue.DataSource = list

        ' Essaie d'assigner la valeur actuelle
        Try
            Dim index As Integer

            If TypeOf m_LoadedField Is Drf.EnumTreeNode Then
                ' An enum field is matched by its numeric value. A non-enum field shown through a
                ' custom list is matched by its Value converted to Double.
                index = GetListIndexFromNumericValue(DirectCast(m_LoadedField, Drf.EnumTreeNode).NumericValue, list)
            Else
                index = GetListIndexFromNumericValue(CDbl(m_LoadedField.Value), list)
            End If

            ' -2 means no item matched. An editable combo box then shows the raw value as text. In
            ' DropDownList style, assigning -2 to SelectedIndex raises
            ' ArgumentOutOfRangeException, which is handled below.
            If index = -2 AndAlso cboValue.DropDownStyle = ComboBoxStyle.DropDown Then
                Dim d As Double
                If Double.TryParse(CStr(m_LoadedField.Value), d) Then
                    ' Numeric text is rounded to 4 decimals, for example 12.345678 is shown as
                    ' "12.3457". Non-numeric text is shown unchanged.
                    cboValue.Text = CStr(Math.Round(d, 4))
                Else
                    cboValue.Text = CStr(m_LoadedField.Value)
                End If
            Else
                cboValue.SelectedIndex = index
            End If

            m_ErrorProvider.SetError(cboValue, String.Empty)
            m_IsInError = False

        Catch argEx As ArgumentOutOfRangeException
            ' Reached when the field's value matches no item. The selection is cleared and the
            ' editor is flagged as in error.
            cboValue.SelectedIndex = -1
            m_ErrorProvider.SetError(cboValue, "The old value was invalid for this list")
            m_IsInError = True
        Catch ex As Exception
            m_ErrorProvider.SetError(cboValue, ex.Message)
            m_IsInError = True
        End Try
    End Sub

    ''' <summary>
    ''' Raises AddingEnumMember for each item and collects those not cancelled into a new list. The
    ''' caller's list, which may be CustomEnumItems, is left unchanged.
    ''' </summary>
    Private Function GetComboBoxItemsToDisplay(ByVal currentList As ValueEditorList) As ValueEditorList
        Dim list As New ValueEditorList
        For Each i As ValueEditorItem In currentList
            Dim e As New AddingEnumMemberEventArgs(i)
            RaiseEvent AddingEnumMember(Me, e)

            If Not e.Cancel Then
                list.Add(i)
            End If
        Next

        Return list
    End Function
#End Region
#End Region

#Region "Value and setting procedures"
    ''' <summary>
    ''' Re-resolves the bound object and rebuilds the display, then re-validates so pending text or
    ''' a custom error is applied.
    ''' </summary>
    Public Sub ReloadValue()
        LoadObjectFromQuery()

        ValidateValue()
    End Sub

    ''' <summary>
    ''' Converts a base value to display text by applying scaling, offset and format. Example: 250
    ''' with scaling 0.1, offset -5 and format "0.00" gives 250*0.1-5 = 20, shown as "20.00".
    ''' </summary>
    Private Function GetFormattedNumericValue(ByVal value As Double) As String
        Dim str As String = CStr(value)

        value *= m_NumericScaling
        value += m_NumericOffset

        If Not String.IsNullOrEmpty(m_NumericFormat) Then
            str = String.Format("{0:" + m_NumericFormat + "}", value)
        Else
            str = CStr(value)
        End If

        Return str
    End Function

    ''' <summary>
    ''' Returns the index of the first item whose NumericValue equals the value when both are
    ''' rounded to 4 decimals, or -2 when none matches.
    ''' </summary>
    Private Function GetListIndexFromNumericValue(ByVal value As Double, ByVal list As ValueEditorList) As Integer
        Dim result As Integer = -2

        ' Fix for values greater than 2^Size / 2
        If TypeOf m_LoadedField Is Drf.EnumTreeNode AndAlso value >= (System.Math.Pow(256, m_LoadedField.NodeInfo.Size) / 2) Then
            value = -(Math.Pow(256, m_LoadedField.NodeInfo.Size) - value)
        End If

        ' Tente de trouver l'item recherché.
        For i As Integer = 0 To list.Count - 1
            If Math.Round(list(i).NumericValue, 4) = Math.Round((CDbl(value)), 4) Then
                ' Dès qu'une correspondance est trouvée, passe cette valeur.
                result = i
                Exit For
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' A text box is fully parsed and written to the field. A combo box is only checked for a
    ''' custom error, or cleared when an item is selected. With no selection, the previous error
    ''' state is kept.
    ''' </summary>
    Public Sub ValidateValue()
        If Not txtValue Is Nothing Then
            ValidateTextBox()
        ElseIf Not cboValue Is Nothing Then
            If Not String.IsNullOrEmpty(m_CustomError) Then
                m_ErrorProvider.SetError(cboValue, m_CustomError)
                m_IsInError = True
            ElseIf cboValue.SelectedIndex >= 0 Then
                m_ErrorProvider.SetError(cboValue, String.Empty)
                m_IsInError = False
            End If
        End If
    End Sub

    Private Sub ValidateTextBox()
        If txtValue Is Nothing Then
            Return
        End If

        ' Text set during a load is display only and must not be written back to the field.
        If m_Loading Then
            Return
        End If

        If txtValue.ReadOnly Then
            Return
        End If

        ' An empty scalar entry counts as display value 0, which still goes through the inverse
        ' transform. Example: with offset 5 and scaling 1 the field receives -5.
        If String.IsNullOrEmpty(txtValue.Text) AndAlso TypeOf m_LoadedField Is Drf.ScalarTreeNode Then
            txtValue.Text = "0"
        End If

        Try
            Dim newValue As String = txtValue.Text

            If TypeOf m_LoadedField Is Drf.ScalarTreeNode Then
                ' Both '.' and ',' become the current culture's decimal separator, so "1.5" and
                ' "1,5" both parse as one and a half.
                newValue = newValue.Replace(".", Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
                newValue = newValue.Replace(",", Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
                ' Inverse of the display transform. Example: text "20" with offset -5 and scaling
                ' 0.1 gives (20+5)/0.1 = 250.
                newValue = CStr((CDbl(newValue) - m_NumericOffset) / m_NumericScaling)

                ' Apply format
                newValue = String.Format("{0:" & NumericFormat & "}", CDbl(newValue))

                ' If the entry equals a limit rounded by the same format, the exact limit is used
                ' instead. Example: maximum 99.996 with format "0.00" rounds to 100.00, so an
                ' entry of 100 is stored as 99.996 and stays in range.
                Dim formattedMin As Double = CDbl(String.Format("{0:" & NumericFormat & "}", DirectCast(m_LoadedField, Drf.ScalarTreeNode).AbsoluteMinimum))
                Dim formattedMax As Double = CDbl(String.Format("{0:" & NumericFormat & "}", DirectCast(m_LoadedField, Drf.ScalarTreeNode).AbsoluteMaximum))

                If CDbl(newValue) = formattedMin Then
                    newValue = CStr(DirectCast(m_LoadedField, Drf.ScalarTreeNode).AbsoluteMinimum)
                ElseIf CDbl(newValue) = formattedMax Then
                    newValue = CStr(DirectCast(m_LoadedField, Drf.ScalarTreeNode).AbsoluteMaximum)
                End If
            End If

            WriteTextboxValue(newValue)
        Catch ex As InvalidCastException
            m_ErrorProvider.SetError(txtValue, "Cannot convert " + txtValue.Text + " to a numeric value.")
            m_IsInError = True
        End Try
    End Sub

    ''' <summary>
    ''' Writes to the field, which checks the range, and then reloads the text box so it shows the
    ''' stored value in display form. A custom error still overrides a successful write.
    ''' </summary>
    Private Sub WriteTextboxValue(ByVal value As Object)

        If m_LoadedField Is Nothing Then
            Return
        End If

        Try
            ' The field's setter may raise ValueChanged, which reloads the editor through
            ' OnFieldChanged before LoadTextBoxValue runs here.
            m_LoadedField.Value = value
            LoadTextBoxValue()
            m_ErrorProvider.SetError(txtValue, String.Empty)

            If Not String.IsNullOrEmpty(m_CustomError) Then
                m_ErrorProvider.SetError(txtValue, m_CustomError)
                m_IsInError = True
            Else
                m_IsInError = False
            End If
        Catch fvoore As Drf.FieldValueOutOfRangeException
            ' The message uses display units, so the user sees the bad value and the limits in the
            ' same scale and format as the editor.
            Dim result As String = "The value " _
                            + GetFormattedNumericValue(CDbl(fvoore.BadValue)) _
                            + " is not between " _
                            + GetFormattedNumericValue(DirectCast(m_LoadedField, Drf.ILimitedRange).AbsoluteMinimum) _
                            + " and " _
                            + GetFormattedNumericValue(DirectCast(m_LoadedField, Drf.ILimitedRange).AbsoluteMaximum)

            m_ErrorProvider.SetError(txtValue, result)
            m_IsInError = True
        Catch ex As InvalidCastException
            m_ErrorProvider.SetError(txtValue, "Cannot convert " + value.ToString + " to a numeric value.")
            m_IsInError = True
        End Try

    End Sub
#End Region

#Region "Event Handlers"
    ''' <summary>
    ''' Writes the selected item's numeric value to the field, unless a load is in progress. When
    ''' read-only, the previous selection is restored instead.
    ''' </summary>
    Private Sub cboValue_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboValue.SelectedIndexChanged
        ' If this is a loading operation
        If m_Loading Then
            Return
        End If

        If m_ReadOnly Then
            ' Restore value
            m_Loading = True
            Try
                LoadComboBoxValue()
            Finally
                m_Loading = False
            End Try
        Else
            Try
                Dim enumm As Drf.EnumTreeNode = TryCast(m_LoadedField, Drf.EnumTreeNode)
                ' With a custom list on an enum field, an item whose number is not yet an enum
                ' member is added to the enum before the value is assigned.
                If enumm IsNot Nothing AndAlso m_CustomEnumEnabled AndAlso m_CustomEnumItems IsNot Nothing AndAlso Not enumm.Members.ContainsKey(CInt(DirectCast(cboValue.SelectedItem, ValueEditorItem).NumericValue)) Then
                    enumm.AddMember(New Drf.EnumMemberInfo(CInt(DirectCast(cboValue.SelectedItem, ValueEditorItem).NumericValue), DirectCast(cboValue.SelectedItem, ValueEditorItem).MemberName))
                End If

                ' The field's change event then reloads the editor and raises ValueChanged.
                m_LoadedField.Value = DirectCast(cboValue.SelectedItem, ValueEditorItem).NumericValue

                m_ErrorProvider.SetError(cboValue, String.Empty)
                m_IsInError = False
            Catch ex As Exception
                m_ErrorProvider.SetError(cboValue, ex.Message)
                m_IsInError = True
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Handles free text typed into an editable combo box. The text is given to the field as a
    ''' string after the decimal separator is normalized as in ValidateTextBox.
    ''' </summary>
    Private Sub cboValue_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles cboValue.Validated
        ' Return if editing is not allowed
        If cboValue.DropDownStyle = ComboBoxStyle.DropDownList Then
            Return
        End If

        Dim text As String = cboValue.Text

        If TypeOf m_LoadedField Is Drf.ScalarTreeNode OrElse TypeOf m_LoadedField Is Drf.EnumTreeNode Then
            text = text.Replace(".", Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
            text = text.Replace(",", Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
        End If

        Try
            m_LoadedField.Value = text
            m_ErrorProvider.SetError(cboValue, String.Empty)
            m_IsInError = False
        Catch ex As Exception
            m_ErrorProvider.SetError(cboValue, ex.Message)
            m_IsInError = True
        End Try
    End Sub

    ''' <summary>
    ''' Leaving the text box commits its text through the full validation path.
    ''' </summary>
    Private Sub txtValue_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtValue.Validated
        ValidateValue()
    End Sub

    ''' <summary>
    ''' Any change of the bound field, including one made by this editor, rebuilds the display and
    ''' then raises ValueChanged.
    ''' </summary>
    Private Sub OnFieldChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' Since OnFieldChanged can be called in another thread, use BeginInvoke to send the operation to the main thread to avoid errors.
        If InvokeRequired Then
            ' BeginInvoke queues the call on the UI thread and returns at once, so the reload runs
            ' after the calling thread continues.
            BeginInvoke(New EventHandler(AddressOf OnFieldChanged), sender, e)
        Else
            ' Load and refresh the display
            LoadValue()

            ' Calls event
            OnValueChanged(e)
        End If
    End Sub

#End Region

#Region "Layout and other procedures"
    ''' <summary>
    ''' Creates or disposes the child controls according to the flags and the field's kind, then
    ''' places them left to right with 10-pixel gaps. Example: EditorLeft 71 and editor width 100
    ''' put the units at 181; units 20 wide put the range at 211.
    ''' </summary>
    Private Sub PositionControls()
        If m_Locked Then
            Return
        End If

        If m_FieldNameVisible Then
            ' If a label to display the type name is not created.
            If lblFieldName Is Nothing Then
                CreateLabelFieldName()
            End If

            ' Set field name label properties
            lblFieldName.Size = m_EditorSize
            lblFieldName.Text = m_FieldName
        Else
            ' If the field label was created.
            If Not lblFieldName Is Nothing Then
                ' Remove the label from the controls and release its resources.
                Me.Controls.Remove(lblFieldName)
                lblFieldName.Dispose()
                lblFieldName = Nothing
            End If
        End If

        Dim currentEnd As Integer

        ' And binds tighter than Or, so this reads as (custom list enabled and present) Or enum
        ' field.
        If m_CustomEnumEnabled And Not m_CustomEnumItems Is Nothing Or TypeOf m_LoadedField Is Drf.EnumTreeNode Then
            ' If the combo is not created yet
            If cboValue Is Nothing Then
                ' Create the control
                CreateComboBox()
            End If

            ' Set the control properties
            cboValue.Location = New Point(m_EditorLeft, 0)
            cboValue.Size = m_EditorSize

            ' Prepare for subsequent controls
            currentEnd = cboValue.Right + 10

            ' If the text box is not destroyed yet
            If Not txtValue Is Nothing Then
                ' Remove the text box from the controls
                Me.Controls.Remove(txtValue)

                ' Release its resources
                txtValue.Dispose()
                ' Switching kinds disposes the other editor, so at most one of txtValue and
                ' cboValue exists. Many members use their Nothing checks to tell which editor is
                ' active.
                txtValue = Nothing
            End If
        Else
            ' If the field is a value (Single or Double or Byte)
            ' If the combo is not destroyed yet
            If Not cboValue Is Nothing Then
                ' Remove the combo from the controls
                Me.Controls.Remove(cboValue)

                ' Release its resources
                cboValue.Dispose()
                cboValue = Nothing
            End If

            If txtValue Is Nothing Then
                CreateTextBox()
            End If

            ' Set the control properties
            txtValue.Location = New Point(m_EditorLeft, 0)
            txtValue.Size = m_EditorSize
            txtValue.MaxLength = m_MaxLength

            ' Prepare for subsequent controls
            currentEnd = txtValue.Right + 10
        End If

        If m_UnitsVisible Then
            ' Si une l'étiquette n'est pas créée
            If lblUnits Is Nothing Then
                ' Créer le contrôle
                CreateLabelUnits()
            End If

            ' Only custom units are set here. The field's own units are written by LoadValue.
            If m_CustomUnits <> String.Empty Then
                lblUnits.Text = m_CustomUnits
            End If

            ' If no units
            If lblUnits.Text.Length = 0 Then
                ' Hide the control
                lblUnits.Visible = False
            Else
                lblUnits.Visible = True

                ' Assign its left
                lblUnits.Left = currentEnd

                ' Prepare for subsequent controls
                currentEnd = lblUnits.Right + 10
            End If
        Else
            ' If the field label was created.
            If Not lblUnits Is Nothing Then
                ' Remove the label from the controls and release its resources.
                Me.Controls.Remove(lblUnits)
                lblUnits.Dispose()
                lblUnits = Nothing
            End If
        End If

        If m_RangeVisible Then
            ' Si la propriété range est à true et que le lblRange n'est pas encore créer
            If lblRange Is Nothing Then
                ' Créer le contrôle
                CreateLabelRange()
            End If

            ' Assign its left
            lblRange.Left = currentEnd
        Else
            ' If the field label was created.
            If Not lblRange Is Nothing Then
                ' Remove the label from the controls and release its resources.
                Me.Controls.Remove(lblRange)
                lblRange.Dispose()
                lblRange = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' Layout entry point for property setters and EndInit. LoadValue calls PositionControls
    ''' directly because it has already suspended layout.
    ''' </summary>
    Private Sub PositionControlsWithSuspend()
        If m_Locked Then
            Return
        End If

        ' Suspends all layout events
        SuspendLayout()

        PositionControls()

        ' Resumes all layout events
        ResumeLayout()
    End Sub

#Region "Create Controls"
    ''' <summary>
    ''' The label is auto-sized and padded 5 pixels on the left. Its width is what FieldNameWidth
    ''' reports.
    ''' </summary>
    Private Sub CreateLabelFieldName()
        lblFieldName = New Label
        lblFieldName.AutoSize = True
        lblFieldName.Location = New Point(-4, 3)
        lblFieldName.Name = "lblFieldName"
        lblFieldName.Padding = New Padding(5, 0, 0, 0)
        lblFieldName.TabIndex = 7
        Me.Controls.Add(lblFieldName)
    End Sub

    Private Sub CreateComboBox()
        cboValue = New ComboBox
        ' Same editing rule as the AllowComboEditing setter, applied when the combo box is
        ' created.
        If m_AllowComboEditing AndAlso Not m_ReadOnly Then
            cboValue.DropDownStyle = ComboBoxStyle.DropDown
        Else
            cboValue.DropDownStyle = ComboBoxStyle.DropDownList
        End If
        cboValue.FormattingEnabled = True
        cboValue.Name = "cboValue"
        cboValue.TabIndex = 5
        Me.Controls.Add(cboValue)

        ' A new editor starts without an error, which also clears any state left by the editor it
        ' replaced.
        m_ErrorProvider.SetError(cboValue, String.Empty)
        m_IsInError = False
    End Sub

    Private Sub CreateTextBox()
        txtValue = New TextBox
        txtValue.Name = "txtValue"
        txtValue.TabIndex = 4
        ' The casing is copied at creation because the CharacterCasing setter can only update a
        ' text box that already exists.
        txtValue.CharacterCasing = m_CharacterCasing
        Me.Controls.Add(txtValue)

        m_ErrorProvider.SetError(txtValue, String.Empty)
        m_IsInError = False
    End Sub

    ''' <summary>
    ''' The placeholder text and location are replaced by LoadValue and PositionControls.
    ''' </summary>
    Private Sub CreateLabelUnits()
        lblUnits = New Label
        lblUnits.AutoSize = True
        lblUnits.ForeColor = SystemColors.ControlText
        lblUnits.Location = New Point(263, 3)
        lblUnits.Name = "lblUnits"
        lblUnits.Size = New Size(31, 13)
        lblUnits.TabIndex = 2
        lblUnits.Text = "Units"
        Me.Controls.Add(lblUnits)
    End Sub

    Private Sub CreateLabelRange()
        lblRange = New Label
        lblRange.AutoSize = True
        lblRange.ForeColor = SystemColors.ControlDark
        lblRange.Location = New Point(305, 3)
        lblRange.Name = "lblRange"
        lblRange.Size = New Size(39, 13)
        lblRange.TabIndex = 3
        lblRange.Text = "Range"
        Me.Controls.Add(lblRange)
    End Sub
#End Region

    ''' <summary>
    ''' Saves the whole owner entity when there is one, so related fields are saved together.
    ''' Otherwise only the field itself is saved.
    ''' </summary>
    Public Sub Save() Implements IObjectBindableControl.Save
        If m_LoadedField Is Nothing Then
            Return
        End If

        If Not m_LoadedField.OwnerEntity Is Nothing Then
            m_LoadedField.OwnerEntity.Save()
        Else
            m_LoadedField.Save()
        End If
    End Sub

    ''' <summary>
    ''' Delegates to the field. The display is refreshed through the field's change event if the
    ''' field raises one.
    ''' </summary>
    Public Sub Cancel() Implements IObjectBindableControl.Cancel
        If m_LoadedField Is Nothing Then
            Return
        End If

        m_LoadedField.Cancel()
    End Sub

    ''' <summary>
    ''' Pending text is committed first when the control has focus, so the reload below does not
    ''' overwrite what the user typed.
    ''' </summary>
    Public Sub RefreshValue() Implements IObjectBindableControl.RefreshValue
        ' If the control has the focus, its value may not be validated yet, so validate it first.
        If Me.Focused Then
            ValidateValue()
        End If

        ' If any value changed from the object, load it.
        LoadObjectFromQuery()
    End Sub

    ''' <summary>
    ''' The range label is highlighted while the mouse is over it or while the text box has focus.
    ''' </summary>
    Private Sub lblRange_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblRange.MouseEnter, txtValue.GotFocus
        If m_RangeVisible Then
            ' Highlight the range
            lblRange.ForeColor = SystemColors.ControlText
        End If
    End Sub

    Private Sub lblRange_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblRange.MouseLeave, txtValue.LostFocus
        ' si la propriété range est à true et que le textbox est absent ou n'a pas le focus, sera mis la couleur existante
        If m_RangeVisible AndAlso
            (txtValue Is Nothing OrElse
           Not txtValue.Focused) Then

            lblRange.ForeColor = SystemColors.ControlDark
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Until EndInit, layout requests from property setters are ignored.
    ''' </summary>
    Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        m_Locked = True
    End Sub

    Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        m_Locked = False

        ' A single layout that uses all properties set during initialization.
        PositionControlsWithSuspend()
    End Sub

    ''' <summary>
    ''' Derived controls can override this to react before or instead of raising ValueChanged.
    ''' </summary>
    Protected Overridable Sub OnValueChanged(ByVal e As EventArgs)
        RaiseEvent ValueChanged(Me, e)
    End Sub

    ''' <summary>
    ''' Lets a parent turn error reporting on or off while leaving visibility unchanged when
    ''' modifyControlVisibility is False.
    ''' </summary>
    Public Sub SetProgrammerVisible(ByVal visible As Boolean, ByVal modifyControlVisibility As Boolean) Implements IObjectBindableControl.SetProgrammerVisible
        m_ProgrammerVisible = visible

        If modifyControlVisibility Then
            Me.Visible = visible
        End If
    End Sub
End Class
End Namespace
