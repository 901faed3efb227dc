' Provides a WinForms control that edits a numeric tree-node field as an on/off value, shown
' either as one check box or as a pair of On/Off radio buttons. The parent's object is narrowed to
' a TreeNodeBase, either through ObjectQuery or directly. LoadField subscribes to that node's
' ValueChanged, so changes made elsewhere come back through LoadValue and ValueToChecked. User
' clicks go the other way: the shared CheckedChanged handler turns the buttons' state into an
' integer with CheckedToValue and writes it into the node. The m_Loading and m_Locked flags keep
' these two paths from feeding each other, and ISupportInitialize holds off layout until EndInit.
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Win

Imports System.ComponentModel

Namespace Lon
''' <summary>
''' Double-clicking the control in the designer wires ValueChanged. OnFieldChanged raises it after
''' every change of the bound field, including changes this control writes itself.
''' </summary>
<DefaultEvent("ValueChanged")> _
Public Class BitFieldEditor
    Implements IObjectBindableControl, ISupportInitialize


#Region " Private fields "

    ''' <summary>
    ''' This is the object handed down by the parent; the field that is actually edited is derived
    ''' from it by LoadObjectFromQuery.
    ''' </summary>
    Private m_ObjectToBind As Object
    ''' <summary>
    ''' When True and ObjectQuery is empty, nothing is loaded. When False and ObjectQuery is empty,
    ''' ObjectToBind itself is loaded.
    ''' </summary>
    Private m_InheritObject As Boolean = True
    Private m_FieldNameVisible As Boolean = True
    ''' <summary>
    ''' This is the node currently shown; LoadField keeps a single ValueChanged subscription on it
    ''' and moves that subscription whenever the node is replaced.
    ''' </summary>
    Private m_LoadedField As TreeNodeBase
    ''' <summary>
    ''' True only while LoadValue copies the field into the buttons, so the CheckedChanged events
    ''' this causes are not written back into the field.
    ''' </summary>
    Private m_Loading As Boolean
    Private m_ObjectQuery As String = String.Empty

    ' Editor
    Private m_EditorStyle As BitFieldEditorStyle = BitFieldEditorStyle.CheckBox
    ''' <summary>
    ''' Decides both how a stored integer is read as checked or unchecked and which integer is
    ''' written back; see ValueToChecked and CheckedToValue.
    ''' </summary>
    Private m_OffValue As BitFieldEditorOffValue = BitFieldEditorOffValue.Zero
    Private m_OnValue As BitFieldEditorOnValue = BitFieldEditorOnValue.Auto
    ''' <summary>
    ''' Used only when OnValue is Custom, and then only for the checked state written by
    ''' CheckedToValue.
    ''' </summary>
    Private m_OnValueCustom As Integer = 1
    ''' <summary>
    ''' Used by the Custom and NonCustom off modes. The property setter never lets it become 0.
    ''' </summary>
    Private m_OffValueCustom As Integer = 1
    ''' <summary>
    ''' Created on first access of ControlList so the designer always finds a list to serialize
    ''' into.
    ''' </summary>
    Private m_ControlList As List(Of CheckBoxlListItem)
    Private m_ControlListEnabled As Boolean = False
    Private m_OffRadioButtonVisible As Boolean = True
    Private m_ReadOnly As Boolean = False
    ''' <summary>
    ''' Set between BeginInit and EndInit, while this control writes the field, and while a
    ''' read-only check box is flipped back. While it is set, layout, user-change handling and
    ''' reloads triggered by field events are all skipped.
    ''' </summary>
    Private m_Locked As Boolean
    Private m_LabelOff As String = "Off"
    Private m_LabelOn As String = "On"
    Private m_FieldName As String = "FieldName:"
    ''' <summary>
    ''' X coordinate shared by the check box and the On radio button; the default leaves room for
    ''' the field-name label to its left.
    ''' </summary>
    Private m_EditorLeft As Integer = 71

    ' ErrorProvider
    Private m_ErrorProvider As ErrorProvider

    ' Programmer
    Private m_ProgrammerVisible As Boolean = True

#End Region

#Region " Methods "

    Public Sub New()

        MyBase.New()
        Me.InitializeComponent()

    End Sub

    ''' <summary>
    ''' Picks what to load from ObjectToBind. With a parent object and a query, it loads the query
    ''' result. Otherwise it loads ObjectToBind itself when InheritObject is False, and nothing when
    ''' it is True.
    ''' </summary>
    Private Sub LoadObjectFromQuery()

        Dim queriedObject As Object = Nothing

        If ((Not m_ObjectToBind Is Nothing) AndAlso (Not String.IsNullOrEmpty(m_ObjectQuery))) Then
            ' The query is resolved against the parent object, so the loaded field can be a member
            ' nested inside it.
            queriedObject = DirectCast(Braretix.Shared.Tools.ObjectTools.GetObjectFromQuery(m_ObjectToBind, m_ObjectQuery), Object)
        ElseIf (Me.m_InheritObject = False) Then
            queriedObject = m_ObjectToBind
        Else
            ' Inheriting without a query leaves the editor unbound; LoadField(Nothing) still drops
            ' the previous subscription.
            queriedObject = Nothing
        End If

        Me.LoadObject(queriedObject)

    End Sub

    Private Sub LoadObject(ByVal obj As Object)

        ' A DataEntity is reduced to its root field node, so binding a whole entity edits that
        ' root value.
        If (TypeOf obj Is DataEntity) Then
            Me.LoadField(CType(obj, DataEntity).RootFieldNode)
        ElseIf (TypeOf obj Is TreeNodeBase) Then
            Me.LoadField(CType(obj, TreeNodeBase))
        ElseIf (obj Is Nothing) Then
            Me.LoadField(Nothing)
        Else
            ' Any other type throws instead of silently unbinding, so a wrong query result shows
            ' up at bind time.
            Throw New ArgumentException(String.Concat("The type """, obj.GetType.ToString, """ is not supported."), "obj")
        End If

    End Sub

    ''' <summary>
    ''' Removing the handler before the swap stops the old node from calling back into this control
    ''' once it is replaced. Passing Nothing just detaches.
    ''' </summary>
    Private Sub LoadField(ByVal field As TreeNodeBase)

        If (Not m_LoadedField Is Nothing) Then
            RemoveHandler m_LoadedField.ValueChanged, AddressOf Me.OnFieldChanged
        End If

        m_LoadedField = field

        If (Not m_LoadedField Is Nothing) Then
            AddHandler m_LoadedField.ValueChanged, AddressOf Me.OnFieldChanged
        End If

        ' LoadValue returns at once when there is no field, so unbinding leaves the buttons at
        ' their last state.
        Me.LoadValue()

    End Sub
    Private Sub LoadValue()

        If (m_LoadedField Is Nothing) Then
            Exit Sub
        End If

        ' Assigning Checked below raises CheckedChanged; the flag makes the handler return without
        ' writing the same value back.
        m_Loading = True

        Select Case m_EditorStyle
            ' BitFieldEditorStyle.Checkbox
            Case BitFieldEditorStyle.CheckBox
                chkValue.Checked = ValueToChecked()
                ' BitFieldEditorStyle.RadioButtonHorizontal & BitFieldEditorStyle.RadioButtonVertical
            Case BitFieldEditorStyle.RadioButtonHorizontal, BitFieldEditorStyle.RadioButtonVertical
                rbtnValueOn.Checked = ValueToChecked()
                If m_OffRadioButtonVisible Then
                    ' The Off button mirrors the On button so that exactly one of the pair appears
                    ' selected. When Off is hidden, it has already been disposed by
                    ' PositionControls.
                    rbtnValueOff.Checked = Not rbtnValueOn.Checked
                End If
        End Select

        ' Dependent controls follow the new state, and layout is refreshed in case the label or
        ' style changed since the last pass.
        Me.SetAllDependentControls()
        Me.PositionControls()

        m_Loading = False

    End Sub


    ''' <summary>
    ''' Re-reads the current field without resolving ObjectQuery again; RefreshValue is the call
    ''' that rebinds.
    ''' </summary>
    Public Sub ReloadValue()
        Me.LoadValue()
    End Sub

    ''' <summary>
    ''' Reads the field as an Integer and applies the OffValue rule. OnValue plays no part here.
    ''' Scalar values go through CInt, so fractional values are rounded and out-of-range values
    ''' throw.
    ''' </summary>
    Private Function ValueToChecked() As Boolean

        Dim uValue As Integer

        ' Make sure we have a valid data format
        If (TypeOf m_LoadedField Is ScalarTreeNode) Then
            uValue = CInt(CType(m_LoadedField, ScalarTreeNode).Value)
        ElseIf (TypeOf m_LoadedField Is EnumTreeNode) Then
            uValue = CInt(CType(m_LoadedField, EnumTreeNode).NumericValue)
        Else
            Throw New System.InvalidOperationException(String.Concat("The field type '", m_LoadedField.GetType().FullName, "' is not supported by this control."))
        End If

        ' Worked cases: Zero reads 0 as unchecked and 5 as checked. NonZero reads 0 as checked and
        ' 5 as unchecked. Custom with OffValueCustom 3 reads 3 as unchecked and 0 as checked.
        ' NonCustom with 3 reads only 3 as checked.
        Select Case m_OffValue
            Case BitFieldEditorOffValue.Zero
                If uValue = 0 Then
                    ValueToChecked = False
                Else ' Any value that is NOT zero
                    ValueToChecked = True
                End If
            Case BitFieldEditorOffValue.NonZero
                If uValue = 0 Then ' Only zero value
                    ValueToChecked = True
                Else
                    ValueToChecked = False
                End If
            Case BitFieldEditorOffValue.Custom
                If uValue = m_OffValueCustom Then
                    ValueToChecked = False
                Else
                    ValueToChecked = True
                End If
            Case BitFieldEditorOffValue.NonCustom
                If uValue = m_OffValueCustom Then
                    ValueToChecked = True
                Else
                    ValueToChecked = False
                End If
        End Select

    End Function

    ''' <summary>
    ''' Turns the current button state into the integer to store. The type check mirrors
    ''' ValueToChecked, so only scalar or enum fields are ever written.
    ''' </summary>
    Private Function CheckedToValue() As Integer

        Dim uOnOff As Boolean
        Dim uValue As Integer

        ' Make sure we have a valid data format
        If (TypeOf m_LoadedField Is ScalarTreeNode) OrElse (TypeOf m_LoadedField Is EnumTreeNode) Then
            ' OK
        Else
            Throw New System.InvalidOperationException(String.Concat("The field type '", m_LoadedField.GetType().FullName, "' is not supported by this control."))
        End If

        Select Case m_EditorStyle
            ' BitFieldEditorStyle.Checkbox
            Case BitFieldEditorStyle.CheckBox
                uOnOff = chkValue.Checked
                ' BitFieldEditorStyle.RadioButtonHorizontal & BitFieldEditorStyle.RadioButtonVertical
            Case BitFieldEditorStyle.RadioButtonHorizontal, BitFieldEditorStyle.RadioButtonVertical
                uOnOff = rbtnValueOn.Checked
        End Select

        ' A Custom OnValue overrides the table below only for the checked state. For example, with
        ' OnValue Custom 7 and OffValue Custom 3, checked writes 7 and unchecked writes 3.
        If uOnOff AndAlso (m_OnValue = BitFieldEditorOnValue.Custom) Then
            Return m_OnValueCustom
        End If

        ' The written values round-trip through ValueToChecked. Zero writes 1 or 0, NonZero writes
        ' 0 or 1, Custom 3 writes 0 or 3, and NonCustom 3 writes 3 or 0, for checked or unchecked
        ' respectively.
        Select Case m_OffValue
            Case BitFieldEditorOffValue.Zero
                If uOnOff = True Then : uValue = 1 : Else : uValue = 0 : End If
            Case BitFieldEditorOffValue.NonZero
                If uOnOff = True Then : uValue = 0 : Else : uValue = 1 : End If
            Case BitFieldEditorOffValue.Custom
                If uOnOff = True Then : uValue = 0 : Else : uValue = m_OffValueCustom : End If
            Case BitFieldEditorOffValue.NonCustom
                If uOnOff = True Then : uValue = m_OffValueCustom : Else : uValue = 0 : End If
        End Select

        CheckedToValue = uValue

    End Function

#Region " Handlers "
    ''' <summary>
    ''' All three buttons share this handler. It writes the field, raises CheckedChanged and updates
    ''' dependent controls, or undoes the click.
    ''' </summary>
    Private Sub checkbox_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) _
        Handles rbtnValueOn.CheckedChanged, rbtnValueOff.CheckedChanged, chkValue.CheckedChanged

        ' Returns early for programmatic loads, for designer activity, and for changes this
        ' control makes while locked; otherwise those would loop back into the field.
        If (m_Loading = True) Or (Me.DesignMode) Or (Me.m_Locked = True) Then
            Exit Sub
        End If

        ' Check the loaded field
        If (Not Me.m_LoadedField Is Nothing) Then
            ' If the owning entity is read-only, reloading puts the buttons back to the stored
            ' value, which undoes the click.
            If (Me.m_LoadedField.OwnerEntity IsNot Nothing) AndAlso (Me.m_LoadedField.OwnerEntity.ReadOnly) Then
                ' Reset the value
                Me.LoadValue()
            ElseIf Not (m_ReadOnly AndAlso (sender Is chkValue)) Then
                ' Update the value for the loaded field
                m_Locked = True
                ' m_Locked is set around this assignment. If the field raises ValueChanged during
                ' it, OnFieldChanged sees the lock, skips LoadValue and only raises ValueChanged.
                ' The ReadOnly exclusion above applies only to the check box, so radio-button
                ' clicks are written here whatever m_ReadOnly is.
                Me.m_LoadedField.Value = Me.CheckedToValue()
                m_Locked = False
            End If
        End If

        ' Check the sender object (because Me.m_ReadOnly can change the value to its previous value)
        If (sender Is rbtnValueOn) Or (sender Is rbtnValueOff) Then
            ' Radio Button
            Me.OnCheckedChanged(EventArgs.Empty)
            ' Radio button changes always reach listeners and dependents; only the check box path
            ' looks at m_ReadOnly.
            Me.SetAllDependentControls()
        Else
            If (Not m_ReadOnly) Then
                ' Check Box
                Me.OnCheckedChanged(EventArgs.Empty)
                ' An editable check box reports the change exactly like a radio button.
                Me.SetAllDependentControls()
            Else
                If sender Is chkValue Then
                    m_Locked = True
                    ' A read-only check box is toggled back to undo the click. The lock makes the
                    ' CheckedChanged raised by this toggle stop at the guard at the top of the
                    ' handler.
                    chkValue.Checked = Not chkValue.Checked
                    m_Locked = False
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' The controls are centered vertically and the horizontal Off button depends on Width, so
    ''' every resize needs a new layout.
    ''' </summary>
    Private Sub BitFieldEditor_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Me.PositionControls()
    End Sub


    ''' <summary>
    ''' The field may change on a worker thread. BeginInvoke re-enters this handler on the UI thread
    ''' and returns without waiting for it.
    ''' </summary>
    Private Sub OnFieldChanged(ByVal sender As Object, ByVal e As EventArgs)

        If Me.InvokeRequired Then
            Me.BeginInvoke(New EventHandler(AddressOf Me.OnFieldChanged), New Object() {sender, e})
            Exit Sub
        End If

        ' Reload the value if the change didn't come from this control.
        If (m_Locked = False) Then
            Me.LoadValue()
        End If

        ' Listeners are notified even when the reload was skipped because the change came from
        ' this control.
        Me.OnValueChanged(e)

    End Sub

#End Region

    ''' <summary>
    ''' Creates, disposes and places child controls to match EditorStyle, FieldNameVisible and
    ''' OffRadioButtonVisible, so chkValue or rbtnValueOn exists only for the style in use. It is
    ''' skipped while locked; EndInit runs it once initialization finishes.
    ''' </summary>
    Private Sub PositionControls()

        If (Me.m_Locked) Then
            Exit Sub
        End If

        Me.SuspendLayout()

        ' Show or hide  lblFieldName
        If (m_FieldNameVisible) Then
            If (Me.lblFieldName Is Nothing) Then
                Me.CreateLabel()
            End If

            Me.lblFieldName.Text = m_FieldName
        ElseIf (Me.lblFieldName IsNot Nothing) Then
            ' Hiding the name disposes the label, after which FieldNameWidth reports 0.
            Me.Controls.Remove(Me.lblFieldName)
            Me.lblFieldName.Dispose()
            Me.lblFieldName = Nothing
        End If


        Select Case m_EditorStyle

            ' BitFieldEditorStyle.Checkbox
            Case BitFieldEditorStyle.CheckBox

                ' Make sure that the control chkValue exists
                If (Me.chkValue Is Nothing) Then
                    Me.CreateCheckBox()
                End If

                ' Position the Circular Button
                chkValue.Location = New Point(m_EditorLeft, (Me.Height - chkValue.Height) / 2)
                ' The Location set just above centers the control vertically: with Height 21 and a
                ' 17-pixel check box, Y is (21 - 17) / 2 = 2.
                chkValue.Text = m_LabelOn
                chkValue.ReadOnly = Me.m_ReadOnly

                ' Make sure that the controls rbtnValueOn and rbtnValueOff are removed
                If (Me.rbtnValueOn IsNot Nothing) Then
                    ' Switching to the check box style disposes both radio buttons; Checked and
                    ' LoadValue then use chkValue only.
                    Me.Controls.Remove(Me.rbtnValueOn)
                    Me.rbtnValueOn.Dispose()
                    Me.rbtnValueOn = Nothing
                End If
                If (Me.rbtnValueOff IsNot Nothing) Then
                    Me.Controls.Remove(Me.rbtnValueOff)
                    Me.rbtnValueOff.Dispose()
                    Me.rbtnValueOff = Nothing
                End If

                ' BitFieldEditorStyle.RadioButtonHorizontal
            Case BitFieldEditorStyle.RadioButtonHorizontal

                ' Make sure that the control chkValue is removed
                If (Me.chkValue IsNot Nothing) Then
                    Me.Controls.Remove(Me.chkValue)
                    Me.chkValue.Dispose()
                    Me.chkValue = Nothing
                End If

                ' Make sure that the controls rbtnValueOn and rbtnValueOff exist
                If (Me.rbtnValueOn Is Nothing) Then
                    ' The On button is centered vertically at EditorLeft, in the same way as the
                    ' check box.
                    CreateRadioButtonOn()
                End If

                ' Position On Radion Button
                rbtnValueOn.Location = New Point(m_EditorLeft, (Me.Height - rbtnValueOn.Height) / 2)
                Me.rbtnValueOn.Text = m_LabelOn
                rbtnValueOn.ReadOnly = Me.m_ReadOnly

                ' Position Off Radion Button
                If m_OffRadioButtonVisible Then
                    If (Me.rbtnValueOff Is Nothing) Then
                        CreateRadioButtonOff()
                    End If
                    ' The Off button starts halfway between the On button's left edge and the
                    ' control's right edge, at the same top. For example, Width 200 and Left 71
                    ' give (200 + 71) \ 2 = 135 with integer division.
                    rbtnValueOff.Location = New Point((Me.Width + rbtnValueOn.Left) \ 2, rbtnValueOn.Top)
                    rbtnValueOff.Text = m_LabelOff
                    rbtnValueOff.ReadOnly = Me.m_ReadOnly
                Else
                    If (Me.rbtnValueOff IsNot Nothing) Then
                        Me.Controls.Remove(Me.rbtnValueOff)
                        Me.rbtnValueOff.Dispose()
                        Me.rbtnValueOff = Nothing
                    End If
                End If

                ' BitFieldEditorStyle.RadioButtonVertical
            Case BitFieldEditorStyle.RadioButtonVertical

                ' Make sure that the control chkValue is removed
                If (Me.chkValue IsNot Nothing) Then
                    Me.Controls.Remove(Me.chkValue)
                    Me.chkValue.Dispose()
                    Me.chkValue = Nothing
                End If
                ' Make sure that the controls rbtnValueOn and rbtnValueOff exist
                If (Me.rbtnValueOn Is Nothing) Then

                    CreateRadioButtonOn()
                End If

                ' Position On Radion Button
                rbtnValueOn.Location = New Point(m_EditorLeft, (Me.Height - rbtnValueOn.Height) / 2)
                Me.rbtnValueOn.Text = m_LabelOn
                rbtnValueOn.ReadOnly = Me.m_ReadOnly

                ' Position Off Radion Button
                If m_OffRadioButtonVisible Then

                    If (Me.rbtnValueOff Is Nothing) Then
                        CreateRadioButtonOff()
                    End If

                    ' The Off button sits directly below the On button, separated by the two
                    ' buttons' facing paddings. For example, Top 2, Height 17 and zero padding
                    ' give Y 19.
                    rbtnValueOff.Location = New Point(rbtnValueOn.Left, rbtnValueOn.Height + rbtnValueOn.Top + rbtnValueOn.Padding.Bottom + rbtnValueOff.Padding.Top)
                    rbtnValueOff.Text = m_LabelOff
                    rbtnValueOff.ReadOnly = Me.m_ReadOnly
                Else
                    If (Me.rbtnValueOff IsNot Nothing) Then
                        Me.Controls.Remove(Me.rbtnValueOff)
                        Me.rbtnValueOff.Dispose()
                        Me.rbtnValueOff = Nothing
                    End If
                End If

        End Select

        Me.ResumeLayout()

    End Sub

    ''' <summary>
    ''' Builds the label with fixed design-time settings. The left padding of 5 at X -4 puts its
    ''' text near the control's left edge.
    ''' </summary>
    Private Sub CreateLabel()
        ' lblFieldName
        Me.lblFieldName = New System.Windows.Forms.Label()
        Me.lblFieldName.AutoSize = True
        Me.lblFieldName.Location = New System.Drawing.Point(-4, 3)
        Me.lblFieldName.Name = "lblFieldName"
        Me.lblFieldName.Padding = New System.Windows.Forms.Padding(5, 0, 0, 0)
        Me.lblFieldName.Size = New System.Drawing.Size(65, 13)
        Me.lblFieldName.TabIndex = 7

        Me.Controls.Add(Me.lblFieldName)
    End Sub

    ''' <summary>
    ''' Only size and behaviour are set here; Location and Text come from PositionControls right
    ''' after creation.
    ''' </summary>
    Private Sub CreateCheckBox()
        ' chkValue
        Me.chkValue = New Braretix.Win.Controls.CheckBox()
        Me.chkValue.AutoSize = True
        Me.chkValue.Name = "chkValue"
        Me.chkValue.Size = New System.Drawing.Size(40, 17)
        Me.chkValue.TabIndex = 8
        Me.chkValue.UseVisualStyleBackColor = True

        Me.Controls.Add(Me.chkValue)
    End Sub

    ''' <summary>
    ''' The On button takes TabIndex 1 and the Off button TabIndex 2, so tabbing visits On before
    ''' Off.
    ''' </summary>
    Private Sub CreateRadioButtonOn()
        ' rbtnValueOn
        Me.rbtnValueOn = New Braretix.Win.Controls.RadioButton()
        Me.rbtnValueOn.AutoSize = True
        Me.rbtnValueOn.Name = "rbtnValueOn"
        Me.rbtnValueOn.Size = New System.Drawing.Size(39, 17)
        Me.rbtnValueOn.TabIndex = 1
        Me.rbtnValueOn.TabStop = True
        Me.rbtnValueOn.UseVisualStyleBackColor = True
        Me.rbtnValueOn.Visible = True

        Me.Controls.Add(Me.rbtnValueOn)
    End Sub

    Private Sub CreateRadioButtonOff()
        ' rbtnValueOff
        Me.rbtnValueOff = New Braretix.Win.Controls.RadioButton()
        Me.rbtnValueOff.AutoSize = True
        Me.rbtnValueOff.Name = "rbtnValueOff"
        Me.rbtnValueOff.Size = New System.Drawing.Size(39, 17)
        Me.rbtnValueOff.TabIndex = 2
        Me.rbtnValueOff.TabStop = True
        Me.rbtnValueOff.UseVisualStyleBackColor = True
        Me.rbtnValueOff.Visible = True

        Me.Controls.Add(Me.rbtnValueOff)

    End Sub

    ''' <summary>
    ''' When the node belongs to an entity, the whole entity is saved; otherwise only the node is.
    ''' </summary>
    Public Sub Save() Implements IObjectBindableControl.Save

        ' Save the loaded field.
        If (Not Me.m_LoadedField Is Nothing) Then
            If (Not Me.m_LoadedField.OwnerEntity Is Nothing) Then
                Me.m_LoadedField.OwnerEntity.Save()
            Else
                Me.m_LoadedField.Save()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Cancel always goes to the node itself, even when Save would have gone to its owner entity.
    ''' </summary>
    Public Sub Cancel() Implements IObjectBindableControl.Cancel

        ' Cancel the loaded field.
        If (Not Me.m_LoadedField Is Nothing) Then
            Me.m_LoadedField.Cancel()
        End If
    End Sub

    ''' <summary>
    ''' Resolves ObjectQuery again against the current ObjectToBind, so a parent whose contents
    ''' changed binds the new node.
    ''' </summary>
    Public Sub RefreshValue() Implements IObjectBindableControl.RefreshValue
        Me.LoadObjectFromQuery()
    End Sub

    ''' <summary>
    ''' Each list entry is applied in list order against the current Checked state, but only when
    ''' the list exists and ControlListEnabled is True.
    ''' </summary>
    Private Sub SetAllDependentControls()

        If (Not m_ControlList Is Nothing) And (m_ControlListEnabled = True) Then
            For Each ctl As CheckBoxlListItem In m_ControlList
                SetSingleDependentControl(ctl)
            Next ctl
        End If

    End Sub

    Private Sub SetSingleDependentControl(ByVal ctl As CheckBoxlListItem)

        ' Entries with no target control are ignored. Design mode is skipped so sibling controls
        ' keep their designed Enabled and Visible values.
        If (DesignMode) Or (m_ControlListEnabled = False) Or (ctl.ControlItem Is Nothing) Then
            Exit Sub
        End If

        Select Case ctl.ControlAction
            Case CheckBoxControlAction.EnabledWhenChecked
                ' Checked reads chkValue or rbtnValueOn, depending on the current EditorStyle.
                ctl.ControlItem.Enabled = Me.Checked
            Case CheckBoxControlAction.EnabledWhenUnhecked
                ctl.ControlItem.Enabled = Not Me.Checked
            Case CheckBoxControlAction.VisibleWhenChecked
                ctl.ControlItem.Visible = Me.Checked
            Case CheckBoxControlAction.VisibleWhenUnchecked
                ctl.ControlItem.Visible = Not Me.Checked
        End Select

    End Sub

#Region " ISupportInitialize Interface Implementation "

    ''' <summary>
    ''' Setting the lock during designer-generated initialization stops each property setter from
    ''' laying out or writing the field.
    ''' </summary>
    Private Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        ' Set locked = true
        m_Locked = True
    End Sub

    ''' <summary>
    ''' Clearing the lock before PositionControls is required, because PositionControls returns
    ''' immediately while m_Locked is set.
    ''' </summary>
    Private Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        ' Set locked = false
        m_Locked = False

        ' Position the controls
        PositionControls()
    End Sub

#End Region

#Region " Events & Delegates "

    Public Event ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    ''' <summary>
    ''' This is raised from OnFieldChanged on the UI thread for every change of the bound field.
    ''' </summary>
    Protected Overridable Sub OnValueChanged(ByVal e As System.EventArgs)
        RaiseEvent ValueChanged(Me, e)
    End Sub

    Public Event CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    ''' <summary>
    ''' This is raised only from the button handler, after a user change that was not undone.
    ''' </summary>
    Protected Overridable Sub OnCheckedChanged(ByVal e As System.EventArgs)
        RaiseEvent CheckedChanged(Me, e)
    End Sub

#End Region

#Region " Overridden methods "
    ''' <summary>
    ''' While the control is hidden, the field subscription is removed so field changes do not
    ''' reload it. The field reference is then put back without a handler, so showing the control
    ''' re-subscribes through LoadField and loads the current value.
    ''' </summary>
    Protected Overrides Sub OnVisibleChanged(ByVal e As System.EventArgs)

        MyBase.OnVisibleChanged(e)

        Dim lField As TreeNodeBase = m_LoadedField

        If (Me.Visible = False) Then
            If (Not Me.m_LoadedField Is Nothing) Then
                ' Remove the references to the members of the field.
                Me.LoadField(Nothing)
                ' Re-affect the loaded field after having cleared all members
                Me.m_LoadedField = lField
            End If
        Else
            If (Not Me.m_LoadedField Is Nothing) Then
                ' Load the members if the field is not nothing.
                LoadField(Me.m_LoadedField)
            End If
        End If
    End Sub


#End Region

#End Region

#Region " Properties "

    ''' <summary>
    ''' Changing the left coordinate lays the editor out again at once.
    ''' </summary>
    <Category("Braretix")> _
    <Description("The left coordinate of the editor.")> _
    <DefaultValue(71)> _
    Public Property EditorLeft() As Integer
        Get
            Return Me.m_EditorLeft
        End Get
        Set(ByVal value As Integer)
            Me.m_EditorLeft = value
            Me.PositionControls()
        End Set
    End Property

    <Category("Braretix")> _
    <Description("Indicates whether to display the field name in front of the editor.")> _
    <DefaultValue(True)> _
    Public Property FieldNameVisible() As Boolean
        Get
            Return m_FieldNameVisible
        End Get
        Set(ByVal value As Boolean)

            Me.m_FieldNameVisible = value
            Me.PositionControls()

        End Set
    End Property

    ''' <summary>
    ''' Affects only what CheckedToValue writes for the checked state. Reading still goes through
    ''' OffValue alone.
    ''' </summary>
    <Category("Braretix")> _
    <Description("Describes a value which will be considered as On/Checked.")> _
    <DefaultValue(GetType(BitFieldEditorOnValue), "Auto")> _
    Public Property OnValue() As BitFieldEditorOnValue
        Get
            Return m_OnValue
        End Get
        Set(ByVal value As BitFieldEditorOnValue)
            m_OnValue = value
        End Set
    End Property

    <Category("Braretix")> _
    <Description("When custom on value is used, describes a value which will be considered as On/Checked.")> _
    <DefaultValue(1)> _
    Public Property OnValueCustom() As Integer
        Get
            Return m_OnValueCustom
        End Get
        Set(ByVal value As Integer)
            m_OnValueCustom = value
        End Set
    End Property


    <Category("Braretix")> _
    <Description("Describes a value which will be considered as Off/Unchecked.")> _
    <DefaultValue(GetType(BitFieldEditorOffValue), "Zero")> _
    Public Property OffValue() As BitFieldEditorOffValue
        Get
            Return m_OffValue
        End Get
        Set(ByVal value As BitFieldEditorOffValue)
            m_OffValue = value
        End Set
    End Property


    ''' <summary>
    ''' An attempt to set 0 stores 1 instead; Zero and NonZero already cover the 0 case.
    ''' </summary>
    <Category("Braretix")> _
    <Description("When custom off value is used, describes a value which will be considered as Off/Unchecked. This value cannot be set to 0.")> _
    <DefaultValue(1)> _
    Public Property OffValueCustom() As Integer
        Get
            Return m_OffValueCustom
        End Get
        Set(ByVal value As Integer)
            If value <> 0 Then
                m_OffValueCustom = value
            Else
                m_OffValueCustom = 1
            End If
        End Set
    End Property

    <Category("Braretix")> _
    <Description("The name of the field to display in front of the editor.")> _
    <DefaultValue("FieldName:")> _
    Public Property FieldName() As String
        Get
            Return Me.m_FieldName
        End Get
        Set(ByVal value As String)
            Me.m_FieldName = value
            Me.PositionControls()
        End Set
    End Property

    <Category("Braretix")> _
    <Description("The text of the 'On' or Checkbox label to display.")> _
    <DefaultValue("On")> _
    Public Property LabelOn() As String
        Get
            Return Me.m_LabelOn
        End Get
        Set(ByVal value As String)
            Me.m_LabelOn = value
            Me.PositionControls()
        End Set
    End Property

    <Category("Braretix")> _
    <Description("The text of the 'Off' label to display.")> _
    <DefaultValue("Off")> _
    Public Property LabelOff() As String
        Get
            Return Me.m_LabelOff
        End Get
        Set(ByVal value As String)
            Me.m_LabelOff = value
            Me.PositionControls()
        End Set
    End Property

    ''' <summary>
    ''' PositionControls swaps the child controls for the new style but does not call LoadValue, so
    ''' newly created buttons keep their default state until the next load.
    ''' </summary>
    <Category("Braretix")> _
    <Description("Sets the style of the editor.")> _
    <DefaultValue(GetType(BitFieldEditorStyle), "CheckBox")> _
    Public Property EditorStyle() As BitFieldEditorStyle
        Get
            Return Me.m_EditorStyle
        End Get
        Set(ByVal value As BitFieldEditorStyle)

            Me.m_EditorStyle = value

            ' Position the controls
            Me.PositionControls()

        End Set

    End Property

    ''' <summary>
    ''' Setting the query does not reload anything; it takes effect on the next ObjectToBind
    ''' assignment or RefreshValue call.
    ''' </summary>
    <Category("Braretix")> _
    <Description("Indicates the object query to perform from a parent object to obtain the entity object to load. The parent object must be an object like an EntityPanel that distributes an object to its children.")> _
    <DefaultValue("")> _
    Public Property ObjectQuery() As String Implements IObjectBindableControl.ObjectQuery
        Get
            Return m_ObjectQuery
        End Get
        Set(ByVal value As String)
            Me.m_ObjectQuery = value
        End Set
    End Property

    ''' <summary>
    ''' Like ObjectQuery, a change here only matters at the next ObjectToBind assignment or
    ''' RefreshValue call.
    ''' </summary>
    <Category("Braretix")> _
    <Description("Indicates whether the control will inherit the bindable object from its parent.")> _
    <DefaultValue(True)> _
    Public Property InheritObject() As Boolean Implements IObjectBindableControl.InheritObject
        Get
            Return m_InheritObject
        End Get
        Set(ByVal value As Boolean)
            Me.m_InheritObject = value
        End Set
    End Property

    <Browsable(False),
    DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property ObjectToBind() As Object Implements IObjectBindableControl.ObjectToBind
        Get
            Return m_ObjectToBind
        End Get
        Set(ByVal value As Object)

            ' Assigning the parent object resolves and loads the field straight away.
            Me.m_ObjectToBind = value
            Me.LoadObjectFromQuery()

        End Set
    End Property

    ''' <summary>
    ''' Checked reads or sets the button that matches EditorStyle. Setting it raises CheckedChanged,
    ''' so unless the control is loading or locked, the new state is also written into the bound
    ''' field.
    ''' </summary>
    <Category("Braretix")> _
    <Description("Indicates whether the component is in the checked state. For radio button style On value is used.")> _
    <DefaultValue(False)> _
    Public Property Checked() As Boolean
        Get

            Select Case m_EditorStyle
                Case BitFieldEditorStyle.CheckBox
                    Return chkValue.Checked
                Case BitFieldEditorStyle.RadioButtonHorizontal, BitFieldEditorStyle.RadioButtonVertical
                    Return rbtnValueOn.Checked
            End Select

        End Get
        Set(ByVal value As Boolean)

            Select Case m_EditorStyle
                Case BitFieldEditorStyle.CheckBox
                    chkValue.Checked = value
                Case BitFieldEditorStyle.RadioButtonHorizontal, BitFieldEditorStyle.RadioButtonVertical
                    rbtnValueOn.Checked = value
            End Select

        End Set
    End Property

    ''' <summary>
    ''' PositionControls passes the flag on to each child button. For the check box, the handler
    ''' also flips back any change that still gets through.
    ''' </summary>
    <Category("Braretix"), _
    Description("Controls whether the Checked state of CheckBox or RadioButton can be changed or not."), _
    DefaultValue(False)> _
    Public Property [ReadOnly]() As Boolean
        Get
            Return m_ReadOnly
        End Get
        Set(ByVal value As Boolean)
            m_ReadOnly = value
            PositionControls()
        End Set
    End Property

    <Category("Braretix"), _
    Description("Sets the collection of controls of which ""Visible"" or ""Enabled"" property can be modified when ""Checked"" property of CheckBox or ""On"" value of RadioButton changes."), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
    Public ReadOnly Property ControlList() As List(Of CheckBoxlListItem)
        Get
            ' The list is created lazily, so a designer using Content serialization always has a
            ' list to add items to.
            If m_ControlList Is Nothing Then
                m_ControlList = New List(Of CheckBoxlListItem)
            End If
            Return m_ControlList
        End Get
    End Property

    <Category("Braretix"), _
    Description("Enables a control list."), _
    DefaultValue(False)> _
    Public Property ControlListEnabled() As Boolean
        Get
            Return m_ControlListEnabled
        End Get
        Set(ByVal value As Boolean)
            m_ControlListEnabled = value
        End Set
    End Property

    ''' <summary>
    ''' When False, the Off button is disposed and LoadValue leaves it alone. With radio styles the
    ''' user can then only select On; clearing it is left to code, for example the Checked setter.
    ''' </summary>
    <Category("Braretix"), _
    Description("Hides Off radio button.  Note that all checked/unchecked actions must be handled by the application."), _
    DefaultValue(True)> _
    Public Property OffRadioButtonVisible() As Boolean
        Get
            Return Me.m_OffRadioButtonVisible
        End Get
        Set(ByVal value As Boolean)
            Me.m_OffRadioButtonVisible = value
            Me.PositionControls()
        End Set
    End Property

    ''' <summary>
    ''' Always False; this control reports no validation errors through IObjectBindableControl.
    ''' </summary>
    <Browsable(False)> _
    Public ReadOnly Property IsInError() As Boolean Implements IObjectBindableControl.IsInError
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Reports 0 when the label is hidden, so callers can line up editors whether or not the name
    ''' is shown.
    ''' </summary>
    <Browsable(False)> _
    Public ReadOnly Property FieldNameWidth() As Integer
        Get
            If (lblFieldName Is Nothing) Then
                Return 0
            Else
                Return lblFieldName.Width
            End If
        End Get
    End Property

    <Browsable(False),
    DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property ErrorProvider() As System.Windows.Forms.ErrorProvider Implements IObjectBindableControl.ErrorProvider
        Get
            Return Me.m_ErrorProvider
        End Get
        Set(ByVal value As System.Windows.Forms.ErrorProvider)
            Me.m_ErrorProvider = value
        End Set
    End Property

    ''' <summary>
    ''' Setting this also sets Visible, which runs OnVisibleChanged and detaches or reattaches the
    ''' field.
    ''' </summary>
    <Category("Braretix"), _
    DefaultValue(True), _
    Description("Set the visibility of the control and turn on or off the error management on the control.")> _
    Public Property ProgrammerVisible() As Boolean Implements IObjectBindableControl.ProgrammerVisible
        Get
            Return Me.m_ProgrammerVisible
        End Get
        Set(ByVal value As Boolean)
            Me.m_ProgrammerVisible = value
            Me.Visible = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' This overload records the flag without touching Visible when modifyControlVisibility is
    ''' False.
    ''' </summary>
    Public Sub SetProgrammerVisible(ByVal visible As Boolean, ByVal modifyControlVisibility As Boolean) Implements IObjectBindableControl.SetProgrammerVisible
        Me.m_ProgrammerVisible = visible
        If modifyControlVisibility Then
            Me.Visible = visible
        End If
    End Sub
End Class
End Namespace
