' Lets the user mark each state of a multi-state enumeration as a fault state, an alarm state or
' neither, one grid row per member. AlarmObject must be set before the form loads, because loading
' builds the rows from its resource's enumeration and ticks boxes from the semicolon-separated
' FaultStateNames and AlarmStateNames. Ticking one box in a row clears the other. OK writes the
' ticked member texts back as semicolon-joined lists, and Cancel writes nothing.
Imports System.Windows.Forms
Imports TimeSpanEx = Braretix.Shared.Time.TimeSpanEx
Imports DateTimeEx = Braretix.Shared.Time.DateTimeEx
Imports Braretix.Gpl.UI.UIPlatforms.Bacnet.Configuration.ViewModel
Imports Braretix.Gpl.Model.Configuration.Bacnet.ViewModel
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Shared.Collections
Imports Braretix.Gpl.Model.CustomEnumerations

Namespace UIPlatforms.Bacnet
Public Class BacnetMultiStateFaultAndAlarmConfiguration
    ''' <summary>
    ''' Only the first 32 members get rows, so later members are neither shown nor saved.
    ''' </summary>
    Private Const NumberOfStatesSupportingAlarm As Integer = 32
    Private m_AlarmObject As BacnetMultiStateAlarmViewModel
    Public Sub New()
        InitializeComponent()
    End Sub

    Public Property AlarmObject As BacnetMultiStateAlarmViewModel
        Get
            Return m_AlarmObject
        End Get

        Set(value As BacnetMultiStateAlarmViewModel)
            m_AlarmObject = value
        End Set
    End Property

    Private Sub MultiStateFaultAndAlarmConfiguration_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        InitializeView()
    End Sub

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        ' Saving happens only on OK, before closing, so Cancel leaves AlarmObject untouched.
        SaveFaultAndAlarmConfiguration()

        DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub dgvEnumMembers_CurrentCellDirtyStateChanged(sender As Object, e As EventArgs) Handles dgvEnumMembers.CurrentCellDirtyStateChanged
        If (dgvEnumMembers.IsCurrentCellDirty) Then
            'commit the check box edit so that the value change is raised at once
            dgvEnumMembers.CommitEdit(DataGridViewDataErrorContexts.Commit)
        End If
    End Sub

    ''' <summary>
    ''' Reentrancy guard: clearing the other box raises CellValueChanged again. Without the guard,
    ''' ticking Alarm would clear Fault, and that change would then clear Alarm, undoing the user's
    ''' tick.
    ''' </summary>
    Private m_Locked As Boolean
    Private Sub dgvEnumMembers_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles dgvEnumMembers.CellValueChanged
        If m_Locked = False Then
            m_Locked = True
            ' Any change to one column, ticking or unticking, clears the other, so at most one box
            ' per row is ever ticked.
            If dgvEnumMembers.Columns(e.ColumnIndex).Name = "Alarm" Then
                CType(dgvEnumMembers.Rows(e.RowIndex).Cells("Fault"), DataGridViewCheckBoxCell).Value = False
            ElseIf dgvEnumMembers.Columns(e.ColumnIndex).Name = "Fault" Then
                CType(dgvEnumMembers.Rows(e.RowIndex).Cells("Alarm"), DataGridViewCheckBoxCell).Value = False
            End If
            m_Locked = False
            dgvEnumMembers.Invalidate()
        End If
    End Sub

    ''' <summary>
    ''' fill the view (simply use already configured fault and alarm states)
    ''' </summary>
    Private Sub InitializeView()
        ' If the object, its resource or its enumeration is missing, or the resource is not an
        ' enumeration, no rows are added.
        If AlarmObject IsNot Nothing AndAlso AlarmObject.Resource IsNot Nothing AndAlso TypeOf AlarmObject.Resource Is IEnumerationResource AndAlso CType(AlarmObject.Resource, IEnumerationResource).Enumeration IsNot Nothing Then
            ' Example: 40 members give rows 0 to 31, and 5 members give rows 0 to 4.
            For i As Integer = 0 To Math.Min(NumberOfStatesSupportingAlarm, CType(AlarmObject.Resource, IEnumerationResource).Enumeration.Members.Count) - 1

                Dim m As IEnumerationMember = CType(AlarmObject.Resource, IEnumerationResource).Enumeration.Members(i)
                dgvEnumMembers.Rows.Add(m.TextValue, ContainsValue(AlarmObject.FaultStateNames.Value, m.TextValue, ";"), ContainsValue(AlarmObject.AlarmStateNames.Value, m.TextValue, ";"))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Wraps both strings in separators so only whole tokens match. With group "Low;High",
    ''' ";Low;High;" contains ";High;", which is True, but the value "Hi" looks for ";Hi;", which is
    ''' False.
    ''' </summary>
    Private Function ContainsValue(group As String, value As String, separator As String) As Boolean
        Return String.Format("{0}{1}{0}", separator, group).Contains(String.Format("{0}{1}{0}", separator, value))
    End Function

    Private Sub SaveFaultAndAlarmConfiguration()
        Dim alarmStateNames As String = String.Empty
        Dim faultStateNames As String = String.Empty

        For i As Integer = 0 To dgvEnumMembers.Rows.Count - 1
            ' Row i maps to member i because the rows were added in member order.
            Dim memberText As String = CType(AlarmObject.Resource, IEnumerationResource).Enumeration.Members(i).TextValue
            If CBool(dgvEnumMembers.Rows(i).Cells("Fault").Value) Then
                faultStateNames &= memberText & ";"
            End If
            If CBool(dgvEnumMembers.Rows(i).Cells("Alarm").Value) Then
                alarmStateNames &= memberText & ";"
            End If
        Next

        ' The trim drops the trailing separator, so "Low;High;" becomes "Low;High". With nothing
        ' ticked, the literal "No values" is stored, and on reload it ticks nothing unless a
        ' member has that exact text.
        AlarmObject.AlarmStateNames.FastSetValue(If(String.IsNullOrEmpty(alarmStateNames), "No values", alarmStateNames.Trim(";"c)))
        AlarmObject.FaultStateNames.FastSetValue(If(String.IsNullOrEmpty(faultStateNames), "No values", faultStateNames.Trim(";"c)))
    End Sub
End Class
End Namespace
