' A dialog that edits which states of a multi-state alarm object count as fault states and which
' count as alarm states. On load it fills the grid with one row per state name taken from the
' resource format, and ticks the checkboxes from FaultStates and AlarmStates. State values are
' numbered from one in row order. A checkbox click is committed immediately, so ticking Alarm or
' Fault clears the other box in that row. OK rebuilds both sets from the grid; Cancel leaves them
' unchanged.
Option Explicit On
Option Strict On

Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.Common

Public Class BacnetIPMultiStateFaultAndAlarmConfiguration

#Region "Properties"

    Private m_AlarmObject As BacnetIPMultiStateAlarm

    Public Property AlarmObject As BacnetIPMultiStateAlarm
        Get
            Return m_AlarmObject
        End Get
        Set(value As BacnetIPMultiStateAlarm)
            m_AlarmObject = value
        End Set
    End Property
#End Region

#Region "Methods"

#Region "Handles"

    Private Sub MultiStateFaultAndAlarmConfiguration_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Me.InitializeView()

    End Sub

    ''' <summary>
    ''' Saves before closing, so the caller sees the updated sets once it gets DialogResult.OK.
    ''' </summary>
    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click

        SaveFaultAndAlarmConfiguration()

        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click

        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()

    End Sub

#End Region


#End Region

    ''' <summary>
    ''' Guards against re-entry: unticking the opposite checkbox raises CellValueChanged again, and
    ''' without this guard that second event would clear the box that was just ticked.
    ''' </summary>
    Private m_Locked As Boolean
    Private Sub dgvEnumMembers_CurrentCellDirtyStateChanged(sender As Object, e As EventArgs) Handles dgvEnumMembers.CurrentCellDirtyStateChanged
        ' Checkbox cells do not raise CellValueChanged until their edit is committed. Committing
        ' as soon as a cell becomes dirty makes each click take effect at once.
        If dgvEnumMembers.IsCurrentCellDirty Then
            dgvEnumMembers.CommitEdit(DataGridViewDataErrorContexts.Commit)
        End If
    End Sub

    Private Sub dgvEnumMembers_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles dgvEnumMembers.CellValueChanged
        If m_Locked Then Return

        m_Locked = True
        ' For example, ticking Alarm in the third row clears Fault in that same row, so a state is
        ' never both.
        If Me.dgvEnumMembers.Columns(e.ColumnIndex).Name = "Alarm" Then
            CType(Me.dgvEnumMembers.Rows(e.RowIndex).Cells.Item("Fault"), DataGridViewCheckBoxCell).Value = False
        ElseIf Me.dgvEnumMembers.Columns(e.ColumnIndex).Name = "Fault" Then
            CType(Me.dgvEnumMembers.Rows(e.RowIndex).Cells.Item("Alarm"), DataGridViewCheckBoxCell).Value = False
        End If

        m_Locked = False

        Me.dgvEnumMembers.Invalidate()
    End Sub

    Private Sub InitializeView()
        ' The grid stays empty unless the caller has set AlarmObject and its resource has a
        ' format.
        If AlarmObject IsNot Nothing AndAlso AlarmObject.Resource IsNot Nothing AndAlso AlarmObject.Resource.ResourceFormat IsNot Nothing Then
            Dim EnumList As New List(Of String)
            EnumList = EnumStatesHelper.GetStatesFromFormat(AlarmObject.[Resource].ResourceFormat, AlarmObject.[Resource].Project)

            For index = 0 To EnumList.Count - 1
                ' States are numbered from one: the third name, at index 2, is state value 3.
                Dim iNextValue As Integer = index + 1
                dgvEnumMembers.Rows.Add(EnumList(index), AlarmObject.FaultStates.Value.Contains(iNextValue), AlarmObject.AlarmStates.Value.Contains(iNextValue))
            Next
        End If
    End Sub

    Private Sub SaveFaultAndAlarmConfiguration()

        ' Both sets are cleared and then rebuilt, so states left unticked are removed. Row index i
        ' maps back to value i + 1, matching InitializeView.
        AlarmObject.FaultStates.Value.Clear()
        AlarmObject.AlarmStates.Value.Clear()
        For index = 0 To dgvEnumMembers.Rows.Count - 1
            Dim iNextValue As Integer = index + 1
            If CBool(dgvEnumMembers.Rows(index).Cells.Item("Fault").Value) Then
                AlarmObject.FaultStates.Value.Add(iNextValue)
            End If

            If CBool(dgvEnumMembers.Rows(index).Cells.Item("Alarm").Value) Then
                AlarmObject.AlarmStates.Value.Add(iNextValue)
            End If
        Next

    End Sub

End Class
