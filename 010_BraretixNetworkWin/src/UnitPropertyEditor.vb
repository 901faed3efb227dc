' Shows an engineering-units property either as a label or as a drop-down list of units, and
' rebuilds that control whenever the display mode changes. LoadPropertyValue builds the control
' when none exists and looks up the current unit through UnitsManager. It then either writes the
' unit's text into the label or refills the combo with the units of every group whose id is within
' MaximumUnitIdValue. A committed choice is written through WritePropertyValue and then announced
' with SelectedUnitChanged. The m_Loading flag is set while the list is refilled, so the selection
' handler ignores that time.
Imports System.ComponentModel
Imports Braretix.Network.Data.Units
Imports Infragistics.Win.UltraWinTree

''' <summary>
''' Edits an engineering units property: a list of the units, by group, whose identifier does not
''' exceed <see cref="MaximumUnitIdValue"/>.
''' </summary>
Public Class UnitPropertyEditor
    Inherits PropertyEditor

    ''' <summary>
    ''' Only one of m_ComboBox and m_Label exists at a time; BuildMainControl clears both first.
    ''' WithEvents attaches the SelectionChangeCommitted handler to each new combo.
    ''' </summary>
    Private WithEvents m_ComboBox As ComboBox
    Private m_Label As Label
    Private m_EditingControlWidth As Integer = 200
    Private m_UnitsDisplayMode As UnitNameDisplayMode = UnitNameDisplayMode.FullName
    ''' <summary>
    ''' Defaults to 255, the largest Byte value.
    ''' </summary>
    Private m_MaximumUnitIdValue As Integer = Byte.MaxValue
    ''' <summary>
    ''' True only while LoadPropertyValue refills the combo; the Finally block resets it even if the
    ''' refill throws.
    ''' </summary>
    Private m_Loading As Boolean

    ''' <summary>
    ''' Raised when the user picks a unit; the selection holds one node whose Tag is the unit.
    ''' </summary>
    Public Event SelectedUnitChanged(sender As Object, e As SelectEventArgs)

    ''' <summary>
    ''' Specifies the width of the editing control.
    ''' </summary>
    <Category("Braretix"), Description("Specifies the width of the editing control."), DefaultValue(200)> _
    Public Property EditingControlWidth As Integer
        Get
            Return m_EditingControlWidth
        End Get
        Set(value As Integer)
            m_EditingControlWidth = value
            ' Applies the width to an existing combo at once; a combo built later takes the stored
            ' value in BuildMainControl.
            If m_ComboBox IsNot Nothing Then m_ComboBox.Width = value
        End Set
    End Property

    ''' <summary>
    ''' Specifies whether units show their full name or their short name.
    ''' </summary>
    <Category("Braretix"), Description("Specifies the display format of the unit."), DefaultValue(GetType(UnitNameDisplayMode), "FullName")> _
    Public Property UnitsDisplayMode As UnitNameDisplayMode
        Get
            Return m_UnitsDisplayMode
        End Get
        Set(value As UnitNameDisplayMode)
            m_UnitsDisplayMode = value
            ' Reloads so the label or list texts switch between full and short names.
            LoadPropertyValue()
        End Set
    End Property

    ''' <summary>
    ''' The largest unit identifier offered, so that the identifier fits where it is stored.
    ''' </summary>
    <Category("Braretix"), Description("The maximum value of a unit ID."), DefaultValue(255)> _
    Public Property MaximumUnitIdValue As Integer
        Get
            Return m_MaximumUnitIdValue
        End Get
        Set(value As Integer)
            m_MaximumUnitIdValue = value
            ' Reloads so the list is filtered again by the new limit.
            LoadPropertyValue()
        End Set
    End Property

    ''' <summary>
    ''' Returns Nothing until BuildMainControl has run; LoadPropertyValue relies on that to build
    ''' the control on first use.
    ''' </summary>
    Public Overrides Function GetActiveControl() As Control
        If Me.DisplayMode = PropertyEditorDisplayMode.Label Then Return m_Label
        Return m_ComboBox
    End Function

    Protected Overrides Sub ChangeDisplayMode()
        BuildMainControl()
    End Sub

    Private Sub BuildMainControl()
        ' The old controls are disposed and both fields cleared, so later code never reaches a
        ' disposed control.
        Me.DisposeContainerControls()
        m_ComboBox = Nothing
        m_Label = Nothing

        If Me.DisplayMode = PropertyEditorDisplayMode.Label Then
            m_Label = New Label()
            m_Label.AutoSize = True
            m_Label.TextAlign = ContentAlignment.MiddleLeft
            ControlContainer.Controls.Add(m_Label)
            ' Centres the label vertically; e.g. container height 30 and label height 23 give
            ' CInt(3.5) = 4.
            m_Label.Top = CInt((ControlContainer.Height - m_Label.Height) / 2)
        Else
            m_ComboBox = New ComboBox()
            ' DropDownList lets the user pick only a listed unit, never type free text.
            m_ComboBox.DropDownStyle = ComboBoxStyle.DropDownList
            m_ComboBox.Width = m_EditingControlWidth
            m_ComboBox.TabIndex = 1
            ControlContainer.Controls.Add(m_ComboBox)
            m_ComboBox.Top = CInt((ControlContainer.Height - m_ComboBox.Height) / 2)
        End If

        ApplyEditionColors()
        AddExtraControlsToLayout()
    End Sub

    Private Function GetUnitText(unit As Unit) As String
        ' For a group named "G" and a unit with short name "u" in ShortName mode, the text is "G -
        ' u".
        Dim name As String = If(m_UnitsDisplayMode = UnitNameDisplayMode.ShortName, unit.ShortName, unit.Name)
        Return String.Format("{0} - {1}", unit.Group.Name, name)
    End Function

    Protected Overrides Sub LoadPropertyValue()
        If Me.BoundProperty Is Nothing Then Return
        If Me.GetActiveControl() Is Nothing Then BuildMainControl()

        ' The stored value is cast to EngineeringUnits to find the Unit; when current is Nothing,
        ' the label is empty and the combo has no selection.
        Dim current As Unit = UnitsManager.GetUnit(CType(Me.BoundProperty.Value, EngineeringUnits))

        If m_Label IsNot Nothing Then
            ' Label mode ends here because no list is needed.
            m_Label.Text = If(current Is Nothing, String.Empty, GetUnitText(current))
            Return
        End If

        m_Loading = True
        Try
            m_ComboBox.Items.Clear()
            For Each group As UnitGroup In UnitsManager.Groups
                For Each unit As Unit In group.Units
                    ' A unit above the limit is still listed when it is the current one, so the
                    ' stored value stays visible; e.g. with limit 255 and current id 300, only
                    ' that unit above 255 appears.
                    If CInt(unit.Id) <= m_MaximumUnitIdValue OrElse unit Is current Then
                        m_ComboBox.Items.Add(New UnitItem(unit, GetUnitText(unit)))
                    End If
                Next
            Next
            ' Matches by reference; when no item matches, FirstOrDefault yields Nothing and
            ' nothing is selected.
            m_ComboBox.SelectedItem = m_ComboBox.Items.Cast(Of UnitItem)().FirstOrDefault(Function(item) item.Unit Is current)
            m_ComboBox.Enabled = Not (Me.BoundProperty.IsReadOnly OrElse Me.DisplayMode = PropertyEditorDisplayMode.Readonly)
        Finally
            m_Loading = False
        End Try
        Me.PositionExtraControls()
    End Sub

    Protected Overrides Sub WritePropertyValue()
        ' Nothing is written in label mode, with no bound property, or with no selection.
        If Me.BoundProperty Is Nothing OrElse m_ComboBox Is Nothing OrElse m_ComboBox.SelectedItem Is Nothing Then Return
        ' Writing is also skipped when the editor is disabled, not ProgrammerVisible, or the
        ' property is read-only.
        If Not Me.Enabled OrElse Not ProgrammerVisible OrElse Me.BoundProperty.IsReadOnly Then Return

        ' Stores the unit's Id, not the Unit object.
        Me.BoundProperty.Value = DirectCast(m_ComboBox.SelectedItem, UnitItem).Unit.Id
    End Sub

    Private Sub m_ComboBox_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles m_ComboBox.SelectionChangeCommitted
        If m_Loading OrElse m_ComboBox.SelectedItem Is Nothing Then Return

        WritePropertyValue()

        ' Listeners get the chosen unit as the Tag of a single tree node inside a selection
        ' collection.
        Dim node As New UltraTreeNode()
        node.Tag = DirectCast(m_ComboBox.SelectedItem, UnitItem).Unit
        RaiseEvent SelectedUnitChanged(Me, New SelectEventArgs(New SelectedNodesCollection({node})))
    End Sub

    ''' <summary>
    ''' A unit as listed, with its text.
    ''' </summary>
    Private Class UnitItem

        ''' <summary>
        ''' Kept so that the selected item leads back to its Unit in WritePropertyValue and in the
        ''' change event.
        ''' </summary>
        Public ReadOnly Unit As Unit
        Private ReadOnly m_Text As String

        Public Sub New(unit As Unit, text As String)
            Me.Unit = unit
            m_Text = text
        End Sub

        ''' <summary>
        ''' The combo shows items through ToString, so the text is fixed when the item is made; a
        ''' display-mode change needs a reload, which the UnitsDisplayMode setter does.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return m_Text
        End Function

    End Class

End Class
