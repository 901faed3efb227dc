' Handlers for the scheduler's menu and toolbar actions, each tied to a tool group and menu entry
' by its Action attribute. Save and export paths first validate through QuerySwitchToWhereEver,
' then commit the edited object with SaveSelectedObject, then write to the database, the device or
' an XML file. Import paths first ask CancelExitOpenedProject whether to give up the open data,
' then read, then redraw with LoadGraphicObjects. Type edits route through ChangeType and
' ReplaceType, which keep the schedule, the data manager and the type menus in step.
' StartDirectory and FileName carry the last file location between file saves and imports and into
' the registry.
Imports System.IO
Imports Braretix.Shared.Runtime
Imports Braretix.Scheduler.Model.Enums
Imports Braretix.Scheduler.UI.Enums
Imports Braretix.Scheduler.UI.Enums.Attributes
Imports Braretix.Scheduler.UI.Items
Imports Braretix.Scheduler.UI.Managers


Partial Public Class SchedulerApplication
   Implements IDisposable

   'Registry constants

   <Action(ToolIds.File, GetType(FileMenu), FileMenu.Exit)>
   Private Sub Quit(value As ToolAttribute)
      ' Closing the main form ends the session; any save prompt is left to the form's own closing
      ' handling.
      MainForm.Close()
   End Sub

   ''' <summary>
   ''' Runs the device selection again so the user can switch to another device while the
   ''' application is open.
   ''' </summary>
   <Action(ToolIds.File, GetType(FileMenu), FileMenu.ConnectToDevice)>
   Private Sub SelectDeviceAgain(value As ToolAttribute)
      SelectDevice()
   End Sub

   <Action(ToolIds.Edit, GetType(EditMenu), EditMenu.RenameItem)>
   Private Sub Rename(value As ToolAttribute)
      ' The Using block disposes the rename dialog manager as soon as the dialog returns.
      Using Manager As New RenameItemManager(Me)
         Manager.Show()
      End Using
   End Sub

   <Action(ToolIds.ControlType, GetType(ControlType), ToolIds.ControlType)>
   Private Sub ChangeControlType(value As ToolAttribute)
      ' The clicked item's text is parsed back into a ControlType value, and the event editor
      ' rebuilds its controls for that kind of control.
      MainControl.TableEventEditor1.ResetControls(Tool.Enum.GetEnumValueByString(Of ControlType)(value.Item.ToString()))
   End Sub

   <Action(ToolIds.Edit, GetType(EditMenu), EditMenu.EditEnum)>
   Private Sub EditEnumeration(value As ToolAttribute)
      ' Leaves at once unless a schedule exists and its type is an enumeration, so ModifyEnum is
      ' only ever given an enum type.
      If ScheduleManager Is Nothing OrElse ScheduleManager.Schedule Is Nothing OrElse ScheduleManager.Schedule.Type Is Nothing OrElse Not ScheduleManager.Schedule.Type.IsEnum Then Exit Sub
      '3 cases
      '1 - Boolean enum -> we do not offer to modify the type
      '2 - Old school enumeration : we modify entire enumeration
      '3 - bitfield enumeration, we just keep the name
      Dim NotBooleanEnum As Boolean = Not Tool.Enum.IsBooleanEnum(ScheduleManager.Schedule.Type)
      'Is this an enum of bits
      Dim NewType As Type = ModifyEnum(ScheduleManager.Schedule.Type, NotBooleanEnum, NotBooleanEnum)
      ' A Nothing result from ModifyEnum means no new type was built, so the current type stays as
      ' it is.
      If NewType IsNot Nothing Then ReplaceType(ScheduleManager.Schedule.Type, NewType)
   End Sub

   ''' <summary>
   ''' The data manager is switched to the new type first, then the schedule takes it while keeping
   ''' its current TypeCode, then the displayed type information is refreshed.
   ''' </summary>
   Private Sub ReplaceType(oldType As Type, newType As Type)
      PlatForm.DataManager.ChangeType(oldType, newType)
      ChangeType(newType, ScheduleManager.Schedule.TypeCode)
      UpdateScheduleTypeInfo()
   End Sub

   <Action(ToolIds.Edit, GetType(EditMenu), EditMenu.ChangeType)>
   Private Sub ChangeScheduleType(value As ToolAttribute)
      ' The Using block disposes the dialog manager after every path through this block, including
      ' the early exits.
      Using Manager As New ChangeScheduleTypeManager(Me)
         Manager.Show()
         ' Any result other than OK leaves the schedule untouched.
         If Manager.DialogResult <> DialogResult.OK Then Exit Sub
         Dim OldSystemType As Type = ScheduleManager.Schedule.Type
         ' The schedule takes the new type and code even when the dialog reports no modification;
         ' only the data replacement and the name bookkeeping below depend on Modified.
         ChangeType(Manager.SystemType, Manager.ScheduleType)
         UpdateScheduleTypeInfo()
         If Not Manager.Modified Then Exit Sub
         ' OldSystemType was captured before ChangeType, because after that call Schedule.Type
         ' already holds the new type.
         ReplaceType(OldSystemType, Manager.SystemType)
         'Change all created schedule and event (create)
         m_RemovedTypes.Add(OldSystemType.Name, OldSystemType)
         If Manager.NewEnumNameChanged Then
            ' An explicit new enum name from the dialog is recorded against the new type.
            ModifiedTypeNames.Add(Manager.SystemType, Manager.NewEnumName)
         Else
            ' With no new name, the name first recorded is carried forward. For example, changing
            ' A to B maps B to "A", and then changing B to C removes B and maps C to "A".
            Dim CurrentName As String = OldSystemType.Name
            If ModifiedTypeNames.ContainsKey(OldSystemType) Then
               CurrentName = ModifiedTypeNames(OldSystemType)
               ModifiedTypeNames.Remove(OldSystemType)
            End If

            ModifiedTypeNames.Add(Manager.SystemType, CurrentName)
         End If
      End Using
   End Sub

   Private Sub ChangeType(value As Type, index As ScheduleType)
      ' Open edits are settled before the type changes, so no appointment editor is left working
      ' under the old type.
      DisableEditingAppointment()
      ScheduleManager.Schedule.Type = value
      ScheduleManager.Schedule.TypeCode = index
      'Reset Color and TypeOperation
      ResetTypeOperationMenuEnability(ScheduleManager.Schedule)
   End Sub

   ''' <summary>
   ''' Both the week view and the table event editor are checked, because either one may be holding
   ''' an appointment under edit.
   ''' </summary>
   Private Sub DisableEditingAppointment()
      DisableEditingAppointmentWithManager(ScheduleManager.WeekViewManager)
      DisableEditingAppointmentWithManager(ScheduleManager.TableEventEditorManager.EventsManager)
   End Sub

   Private Sub DisableEditingAppointmentWithManager(manager As EventManager)
      ' Only a focused manager with an event agent can hold an appointment being edited; otherwise
      ' nothing is touched.
      If manager.Focused AndAlso manager.EventAgent IsNot Nothing Then
         ' Walks the list backwards so that removing an item never shifts the index of one still
         ' to be visited.
         For count As Integer = manager.EventAgent.CalendarInfo.Appointments.Count - 1 To 0 Step -1
            Dim App As Infragistics.Win.UltraWinSchedule.Appointment = manager.EventAgent.CalendarInfo.Appointments(count)
            ' An appointment with an empty subject is treated as unfinished and is dropped.
            If String.IsNullOrEmpty(App.Subject) Then
               manager.EventAgent.CalendarInfo.Appointments.Remove(App)
            End If
         Next
         ' The selection is cleared so nothing still points at a removed appointment.
         manager.EventAgent.CalendarInfo.SelectedAppointments.Clear()
      End If
   End Sub

   <Action(ToolIds.View, GetType(ViewMenu), ToolIds.View)>
   Private Sub ChangingToolbarVisibility(value As ToolAttribute)
      ' While Manual is set, the View items are being changed from code, so the click must not
      ' toggle the bars again.
      If Manual Then Exit Sub
      Select Case Tool.Enum.GetEnumValueByString(Of ViewMenu)(value.Item.ToString())
         Case ViewMenu.StatusBar
            StatusBar.Visible = Not StatusBar.Visible
         Case ViewMenu.ToolBar
            Toolbar.Visible = Not Toolbar.Visible
      End Select
   End Sub

   <Action(ToolIds.Save, GetType(SaveMenu), SaveMenu.SaveToDatabase)>
   Private Sub SaveToDatabase(value As ToolAttribute)
      ' The cursor in place on entry is kept, so it can be restored afterwards rather than forced
      ' back to the default.
      Dim CurrentCursor As Cursor = Cursor.Current
      Try
         Cursor.Current = Cursors.WaitCursor
         'Check the data
         Select Case QuerySwitchToWhereEver(False, QueryAction.ToDatabase)
            ' These results stop the save; any other result goes on to write the data.
            Case SwitchDialogResults.ManualFix, SwitchDialogResults.NoSave, SwitchDialogResults.DoNothing, SwitchDialogResults.AutoFix Or SwitchDialogResults.FailedToAutoFix
               Cursor.Current = CurrentCursor : Exit Sub
            Case Else
               ' The selected object is committed to the data model first, so IsDataChanged sees
               ' the latest edits.
               PlatForm.SaveSelectedObject(PlatForm.DataManager.SelectedDataObject)
               PlatForm.WriteDataToDatabase(PlatForm.IsDataChanged())
         End Select
      Catch ex As Exception
         'Traitement de l'exception qui a eu lieu
         Logger.Error("An error occurred while saving data:", ex)
      End Try
      ' Restores the saved cursor after both success and a logged exception.
      Cursor.Current = CurrentCursor
   End Sub

#Region "Save"
   ''' <summary>
   ''' Save data dealing with the current PlatForm setting
   ''' </summary>
   ''' <param name="value"></param>
   <Action(ToolIds.Save, GetType(SaveMenu), SaveMenu.SaveChangedDataToDatabaseDevice)>
   Private Sub Save(value As ToolAttribute)
      Try
         Cursor.Current = Cursors.WaitCursor
         'Check the data
         Select Case QuerySwitchToWhereEver(False, QueryAction.ToDevice)
            ' Unlike SaveToDatabase, an early exit here still reaches the Finally block, which
            ' resets the cursor to the default.
            Case SwitchDialogResults.ManualFix, SwitchDialogResults.NoSave, SwitchDialogResults.DoNothing, SwitchDialogResults.AutoFix Or SwitchDialogResults.FailedToAutoFix
               Exit Sub
            Case Else
               PlatForm.SaveSelectedObject(PlatForm.DataManager.SelectedDataObject)
               ' SaveData writes to the database and then to the device, using the same change
               ' check.
               SaveData(PlatForm.IsDataChanged())
         End Select
      Catch ex As Exception
         'Traitement de l'exception qui a eu lieu
         Logger.Error("An error occurred while saving data:", ex)
      Finally
         Cursor.Current = Cursors.Default
      End Try
   End Sub
#End Region

#Region "ForcingSave"
   ''' <summary>
   ''' Save data whereas data are valid or not
   ''' </summary>
   ''' <param name="value"></param>
   <Action(ToolIds.Save, GetType(SaveMenu), SaveMenu.ReSaveDataToDatabaseDevice)>
   Private Function ForcingSave(value As ToolAttribute) As Boolean
      ' Returns True only when the data has passed the database error check and SaveData has run.
      ' Any blocking validation result, a failed check or an exception returns False.
      Try
         Cursor.Current = Cursors.WaitCursor
         Select Case QuerySwitchToWhereEver(False, QueryAction.ToDevice)
            Case SwitchDialogResults.ManualFix, SwitchDialogResults.NoSave, SwitchDialogResults.DoNothing, SwitchDialogResults.AutoFix Or SwitchDialogResults.FailedToAutoFix
               Return False
            Case Else
               PlatForm.SaveSelectedObject(PlatForm.DataManager.SelectedDataObject)
               Try
                  Cursor.Current = Cursors.WaitCursor
                  ' An exception from the database error check stops the send before anything is
                  ' written to the device.
                  PlatForm.DataManager.ChecksErrorInDatabase()
               Catch ex As Exception
                  ' The initial letter is added where the message is used: "E" for the status bar
                  ' and "e" inside the sentence of the message box.
                  Dim Message As String = $"rrors were found {IIf(ex.InnerException IsNot Nothing, "in", ":")} {ex.Message}"
                  If ex.InnerException IsNot Nothing Then
                     Message = $"rrors were found in {ex.Message} : {ex.InnerException.Message}"
                  Else
                     Message = $"rrors were found : {ex.Message}"
                  End If
                  ShowMessage($"E{Message}", False)
                  ' Lets the status bar message paint before the modal message box blocks the UI
                  ' thread.
                  DoEvents()
                  MessageBox.Show($"The schedules and calendars cannot be sent to device as e{Message}", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                  Return False
               End Try
               'Force Save data
               PlatForm.DataBinarySent = False
               SaveData(PlatForm.IsDataChanged())
         End Select
      Catch ex As Exception
         'Traitement de l'exception qui a eu lieu
         Logger.Error("An error occurred while sending data to device:", ex)
         Return False
      Finally
         Cursor.Current = Cursors.Default
      End Try
      Return True
   End Function

   <Action(ToolIds.Save, GetType(SaveMenu), SaveMenu.SaveToDevice)>
   Private Sub SaveToDevice(value As ToolAttribute)
      ' The success flag returned by ForcingSave is discarded here.
      ForcingSave(value)
   End Sub
#End Region

   ''' <summary>
   ''' Database first, then device, with the same check result passed to both.
   ''' </summary>
   Private Sub SaveData(index As DataCheckResults)
      PlatForm.WriteDataToDatabase(index)
      PlatForm.WriteDataToDevice(index)
   End Sub

   ''' <summary>
   ''' Passes the check result straight through to the platform's changed-data save.
   ''' </summary>
   Private Sub SaveDatabase(index As DataCheckResults)
      PlatForm.SaveChangedData(index)
   End Sub

   ''' <summary>
   ''' Passes the check result straight through to the platform's write of the current data.
   ''' </summary>
   Private Sub SaveCurrentDatabase(index As DataCheckResults)
      PlatForm.WriteCurrentDataToDatabase(index)
   End Sub

   <Action(ToolIds.Save, GetType(SaveMenu), SaveMenu.SaveToFile)>
   Private Sub SaveToFile(value As ToolAttribute)
      ' Validation runs outside the Try, so an exception raised there is not logged by this
      ' handler.
      Cursor.Current = Cursors.WaitCursor
      'Check the data
      Select Case QuerySwitchToWhereEver(False, QueryAction.ToFile)
         Case SwitchDialogResults.ManualFix, SwitchDialogResults.NoSave, SwitchDialogResults.DoNothing, SwitchDialogResults.AutoFix Or SwitchDialogResults.FailedToAutoFix
            Cursor.Current = Cursors.Default : Exit Sub
         Case Else
            PlatForm.SaveSelectedObject(PlatForm.DataManager.SelectedDataObject)
      End Select

      Try
         Cursor.Current = Cursors.WaitCursor
         ' The dialog opens on the remembered location, for example StartDirectory plus "plan.xml"
         ' when FileName is "plan". An empty result means the user cancelled.
         Dim FileName As String = Tool.File.SaveDataFile(Path.Combine(Me.StartDirectory, String.Format("{0}.{1}", Me.FileName, "xml")), Me.StartDirectory, "xml")
         If (Not String.IsNullOrEmpty(FileName)) Then
            PlatForm.WriteDataToXmlFile(FileName)
            ' The location is remembered only after the XML write has returned.
            SaveRegistrySettings(FileName)
         End If
      Catch ex As Exception
         'Traitement de l'exception qui a eu lieu
         Logger.Error("An error occurred while saving data:", ex)
      End Try
      Cursor.Current = Cursors.Default
   End Sub

   ''' <summary>
   ''' Splits the full path into its parts, so "C:\Data\plan.xml" gives the directory "C:\Data" and
   ''' the name "plan", and stores both in the registry for the next file dialog.
   ''' </summary>
   Private Sub SaveRegistrySettings(fullFileName As String)
      Me.StartDirectory = Path.GetDirectoryName(fullFileName)
      Me.FileName = Path.GetFileNameWithoutExtension(fullFileName)
      Tool.Registry.SetData(CurrentRegistryPath, RegistryFileName, Me.FileName)
      Tool.Registry.SetData(CurrentRegistryPath, RegistryStartDirName, Me.StartDirectory)
   End Sub


#Region "Import"
   <Action(ToolIds.Import, GetType(ImportMenu), ImportMenu.ImportFromDatabase)>
   Private Sub ReloadDatabase(value As ToolAttribute)
      Cursor.Current = Cursors.WaitCursor
      ' A True result means the user kept the open project, so nothing is read.
      If CancelExitOpenedProject(QueryAction.FromDatabase) Then Cursor.Current = Cursors.Default : Exit Sub
      Try
         Cursor.Current = Cursors.WaitCursor
         PlatForm.ReadDataFromDatabase()
         ' The graphic objects are rebuilt from the selected data object so the views match the
         ' data just read.
         LoadGraphicObjects(PlatForm.DataManager.SelectedDataObject)
         ShowMessage("Loaded data from device.", True)
      Catch ex As Exception
         'Traitement de l'exception qui a eu lieu
         Logger.Error("An error occurred while opening data:", ex)
      End Try
      Cursor.Current = Cursors.Default
   End Sub

   <Action(ToolIds.Import, GetType(ImportMenu), ImportMenu.ImportFromDevice)>
   Private Sub ImportFromDevice(value As ToolAttribute)
      Cursor.Current = Cursors.WaitCursor
      ' Same flow as the database import, but with no status message after the read.
      If CancelExitOpenedProject(QueryAction.FromDevice) Then Cursor.Current = Cursors.Default : Exit Sub
      Try
         Cursor.Current = Cursors.WaitCursor
         PlatForm.ReadDataFromDevice()
         LoadGraphicObjects(PlatForm.DataManager.SelectedDataObject)
      Catch ex As Exception
         'Traitement de l'exception qui a eu lieu
         Logger.Error("An error occurred while opening data:", ex)
      End Try
      Cursor.Current = Cursors.Default
   End Sub

   <Action(ToolIds.Import, GetType(ImportMenu), ImportMenu.ImportFromFile)>
   Private Sub ImportFromFile(value As ToolAttribute)
      Cursor.Current = Cursors.WaitCursor
      If CancelExitOpenedProject(QueryAction.FromFile) Then Cursor.Current = Cursors.Default : Exit Sub
      Try
         Cursor.Current = Cursors.WaitCursor
         Dim FullFileName As String = Tool.File.OpenDataFile(Path.Combine(Me.StartDirectory, String.Format("{0}.{1}", Me.FileName, "xml")), Me.StartDirectory, "xml")
         ' Nothing is cleared unless a file was chosen and exists, so cancelling the dialog keeps
         ' the current data.
         If (Not String.IsNullOrEmpty(FullFileName)) AndAlso (System.IO.File.Exists(FullFileName)) Then
            'NOTE  We must clear dictionaries before cleaning model ScheduleManager.Clear() clear also shared list of schedules
            ScheduleManager.Clear()
            CalendarManager.Clear()
            PlatForm.DataManager.Clear()
            ' The location is stored before the read, so it is remembered even when the read then
            ' throws.
            SaveRegistrySettings(FullFileName)
            PlatForm.ReadDataFromXmlFile(FullFileName)
            LoadGraphicObjects(PlatForm.DataManager.SelectedDataObject)
         End If
      Catch ex As Exception
         'Traitement de l'exception qui a eu lieu
         Logger.Error("An error occurred while importing data:", ex)
      End Try
      Cursor.Current = Cursors.Default
   End Sub
#End Region

#Region "Export"
   <Action(ToolIds.Save, GetType(SaveMenu), SaveMenu.SaveToCalendars)>
   Private Sub SaveToCalendars(value As ToolAttribute)
      ' Export to calendars and export to schedules share CopyItems and differ only in the
      ' CopyMenu value.
      CopyItems(CopyMenu.ToCalendars)
   End Sub

   <Action(ToolIds.Save, GetType(SaveMenu), SaveMenu.SaveToSchedules)>
   Private Sub SaveToSchedules(value As ToolAttribute)
      CopyItems(CopyMenu.ToSchedules)
   End Sub

#End Region

#Region "Import"
   <Action(ToolIds.Import, GetType(ImportMenu), ImportMenu.ImportFromCalendar)>
   Private Sub ImportFromCalendar(value As ToolAttribute)
      ' Import from a calendar or a schedule also goes through CopyItems, which asks whether to
      ' drop the open data first.
      CopyItems(CopyMenu.FromCalendar)
   End Sub
   <Action(ToolIds.Import, GetType(ImportMenu), ImportMenu.ImportFromSchedule)>
   Private Sub ImportFromSchedule(value As ToolAttribute)
      CopyItems(CopyMenu.FromSchedule)
   End Sub
#End Region


   ''' <summary>
   ''' Import cases replace the current data, so they ask CancelExitOpenedProject; export cases
   ''' first require the data to pass validation.
   ''' </summary>
   Private Sub CopyItems(value As CopyMenu)
      Try
         Cursor.Current = Cursors.WaitCursor
         'Change
         Select Case value
            Case CopyMenu.FromCalendar, CopyMenu.FromSchedule
               If CancelExitOpenedProject(QueryAction.FromItem) Then Cursor.Current = Cursors.Default : Exit Sub
               Using Manager As New ImportItemManager(Me)
                  Manager.FillItems(ComboBoxCurrentControl, PlatForm.DataManager.SelectedDataObject)
                  ' The wait cursor is cleared before the modal dialog so the user gets a normal
                  ' pointer while choosing.
                  Cursor.Current = Cursors.Default

                  Manager.Show()
                  If Manager.DialogResult = DialogResult.OK Then
                     Cursor.Current = Cursors.WaitCursor
                     'Check the data
                     PlatForm.ImportItem(CType(Manager.ComboBoxItems.SelectedItem, ComboBoxItem), PlatForm.DataManager.SelectedDataObject)
                     LoadGraphicObjects(PlatForm.DataManager.SelectedDataObject)
                  End If
               End Using
            Case CopyMenu.ToCalendars, CopyMenu.ToSchedules
               Select Case QuerySwitchToWhereEver(False, QueryAction.CopyTo)
                  ' Only Valid and AutoFix let the export go on; every other result leaves without
                  ' opening the dialog.
                  Case SwitchDialogResults.Valid, SwitchDialogResults.AutoFix
                     'Nothing to do
                  Case Else : Cursor.Current = Cursors.Default : Exit Sub
               End Select

               Using Manager As New ExportItemManager(Me)
                  Manager.FillItems(ComboBoxCurrentControl, PlatForm.DataManager.SelectedDataObject)
                  Cursor.Current = Cursors.Default

                  Manager.Show()
                  If Manager.DialogResult = DialogResult.OK Then
                     Cursor.Current = Cursors.WaitCursor
                     'Check the data
                     PlatForm.SaveSelectedObject(PlatForm.DataManager.SelectedDataObject)
                     PlatForm.ExportItem(Manager.ListView.Items, PlatForm.DataManager.SelectedDataObject)
                  End If
               End Using
         End Select
      Catch ex As Exception
         'Traitement de l'exception qui a eu lieu
         Logger.Error("An error occurred while importing data:", ex)
      Finally
         ' Runs on every exit path, including the early exits inside the Try, so the cursor always
         ' ends as the default.
         Cursor.Current = Cursors.Default
      End Try
   End Sub
End Class
