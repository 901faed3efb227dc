Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Tools

Namespace UIPlatforms.Bacnet
Public Class MultiStateFaultAndAlarmConfiguration

#Region "Private Constants"

   ''' <summary>
   ''' Fault and alarm choices are stored as 32-bit masks, so only the first 32 states can be
   ''' configured.
   ''' </summary>
   Private Const NumberOfStatesSupportingAlarm As Integer = 32

#End Region

#Region "Private Member Variables"

   Private m_Resource As BacnetObjectResource

   ''' <summary>
   ''' Fault bits come from and go back to LowLimit in the alarm parameters.
   ''' </summary>
   Private m_FaultSelection As New BitFieldProperty(Me, "FaultSelectionBits", NumberOfStatesSupportingAlarm)

   ''' <summary>
   ''' Alarm bits come from and go back to HighLimit in the alarm parameters.
   ''' </summary>
   Private m_AlarmSelection As New BitFieldProperty(Me, "AlarmSelectionBits", NumberOfStatesSupportingAlarm)

   Private m_Locked As Boolean

#End Region

#Region "Public Properties"

   Public Property Resource As BacnetObjectResource
      Get
         Return (Me.m_Resource)
      End Get
      Set(ByVal value As BacnetObjectResource)
         Me.m_Resource = value
      End Set
   End Property


#End Region
	Private Sub MultiStateFaultAndAlarmConfiguration_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		'
		' Initializes the fault and alarm configuration view.
		'
		Me.InitializeView()
	End Sub

#Region "Form Event Handlers"

	Private Sub OK_Button_Click(sender As System.Object, e As System.EventArgs) Handles OK_Button.Click
		'
		' Saves the fault and alarm configuration
		'
		Me.SaveFaultAndAlarmConfiguration()

		' Dialog result
		Me.DialogResult = Windows.Forms.DialogResult.OK

		' Closes the form
		Me.Close()
	End Sub

	Private Sub Cancel_Button_Click(sender As System.Object, e As System.EventArgs) Handles Cancel_Button.Click
		'
		' The user has cancelled the form
		'
		Me.DialogResult = Windows.Forms.DialogResult.Cancel

		' Closes the form
		Me.Close()
	End Sub

	Private Sub dgvEnumMembers_CurrentCellDirtyStateChanged(sender As System.Object, e As System.EventArgs) Handles dgvEnumMembers.CurrentCellDirtyStateChanged
		'
		' The grid's current cell status has been changed
		'
		If Me.dgvEnumMembers.IsCurrentCellDirty Then
			' A checkbox cell raises CellValueChanged only after its edit is committed, so
			' committing here applies the fault/alarm rule on each click.
			Me.dgvEnumMembers.CommitEdit(DataGridViewDataErrorContexts.Commit)
		End If
	End Sub

	Private Sub dgvEnumMembers_CellValueChanged(sender As System.Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvEnumMembers.CellValueChanged
      '
      ' The grid's cell value has changed
      '

      ' -- Si on veut modifier Fault et Alarm a la fois, on a un historique de la dernier cellule 
      ' -- modifiee, pas un prendre en compte
      If m_Locked = True Then

         ' Clearing the other cell raises this event again; without the lock, that nested call
         ' would clear the box the user just checked.
         Return
      End If

      m_Locked = True

      ' -- Alarm cochee ?
      If (dgvEnumMembers.Columns(e.ColumnIndex).Name = "Alarm") Then
         ' -- Alors decocher Fault
         CType(dgvEnumMembers.Rows(e.RowIndex).Cells("Fault"), DataGridViewCheckBoxCell).Value = False

      ' -- Fault cochee ?
      ElseIf (dgvEnumMembers.Columns(e.ColumnIndex).Name = "Fault") Then
         ' -- Alors decocher Alarm
         CType(dgvEnumMembers.Rows(e.RowIndex).Cells("Alarm"), DataGridViewCheckBoxCell).Value = False

      End If

      m_Locked = False
      dgvEnumMembers.Invalidate()

   End Sub

#End Region

#Region "Initialization"

   Private Sub InitializeView()
      '
      ' Binds the Resource to the Fault and Alarm configuration grid.
      '
      If Not (Me.Resource) Is Nothing AndAlso _
         TypeOf Me.Resource Is IEnumerationResource AndAlso _
         (DirectCast(Me.Resource, IEnumerationResource).Enumeration) IsNot Nothing AndAlso _
         ((DirectCast(Me.Resource, AdvancedConfigurableResource)).Properties("AlarmParameters")) IsNot Nothing Then

         Dim alarmParameters = DirectCast((DirectCast(Me.Resource, AdvancedConfigurableResource)).Properties("AlarmParameters"), BacnetAlarmParametersProperty)

         ' Sets the fault and alarm selections
         Me.m_FaultSelection.SetBinaryData(BinaryConverter.GetBytes(CLng(Convert.ToUInt32(alarmParameters.LowLimit.Value))), Endianness.LittleEndian, True)
         Me.m_AlarmSelection.SetBinaryData(BinaryConverter.GetBytes(CLng(Convert.ToUInt32(alarmParameters.HighLimit.Value))), Endianness.LittleEndian, True)

         ' Adds a row for each member of the enumeration in the grid
         For index As Integer = 0 To (DirectCast(Me.Resource, IEnumerationResource)).Enumeration.Members.Count - 1
            ' States past the 32nd get no row, so their bits are never shown or saved.
            If index >= NumberOfStatesSupportingAlarm Then
               Exit For
            End If

            Dim member As IEnumerationMember = (DirectCast(Me.Resource, IEnumerationResource)).Enumeration.Members(index)

            ' Values must follow the designer column order: Member, Fault, Alarm.
            Me.dgvEnumMembers.Rows.Add(New Object() {member.TextValue, _
                                                     Me.m_FaultSelection.Bits(index).Value, _
                                                     Me.m_AlarmSelection.Bits(index).Value})
         Next

      End If
   End Sub

#End Region

#Region "Saving"

	Private Sub SaveFaultAndAlarmConfiguration()
		'
		' Saves the fault and alarm configuration
		'
		If Not (Me.Resource Is Nothing) AndAlso ((DirectCast(Me.Resource, AdvancedConfigurableResource)).Properties("AlarmParameters")) IsNot Nothing Then
			Me.m_FaultSelection.Reset()
			Me.m_AlarmSelection.Reset()

			' Save the selections array
			For index As Integer = 0 To (Me.dgvEnumMembers.Rows.Count - 1)
				' The row index matches the bit index because rows are added in member order and
				' cannot be sorted, added or deleted.
				Me.m_FaultSelection.Bits(index).Value = CBool(Me.dgvEnumMembers.Rows(index).Cells("Fault").Value)
				Me.m_AlarmSelection.Bits(index).Value = CBool(Me.dgvEnumMembers.Rows(index).Cells("Alarm").Value)
			Next
			Dim alarmParameters = DirectCast((DirectCast(Me.Resource, AdvancedConfigurableResource)).Properties("AlarmParameters"), BacnetAlarmParametersProperty)
			' Save in alarm properties
			alarmParameters.LowLimit.Value = BinaryConverter.ToUInt32(Me.m_FaultSelection.GetBinaryData(Endianness.LittleEndian))
			' The mask is read back as a little-endian UInt32, matching how it was loaded.
			alarmParameters.HighLimit.Value = BinaryConverter.ToUInt32(Me.m_AlarmSelection.GetBinaryData(Endianness.LittleEndian))
		End If
	End Sub

#End Region

End Class
End Namespace
