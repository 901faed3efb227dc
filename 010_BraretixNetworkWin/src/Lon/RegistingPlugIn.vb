' Registers or unregisters a plug-in, letting the user pick which device program IDs and which LNS
' networks to include. On load it fills two check lists and shows only the groups that offer a
' real choice. When there is nothing to choose, the button panel stays hidden and a timer starts
' registration by itself. RegisterPlugIn copies the checked rows into PlugIn.ProgramIds and a
' network collection, then calls GlobalRegister or GlobalUnregister. As the plug-in raises
' ProcessingEvent, the handlers move a network bar and a device bar, and DoEvents lets a Cancel
' click be handled during the run. The Executing and Cancelled flags tie the Cancel button, the
' cancel timer and PostExecute together.
Imports Braretix.Shared
Imports Braretix.Shared.Runtime

Imports Braretix.Network.Data
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Lns
Imports Braretix.Network.Data.Lon.Lns.Plugin

Namespace Lon
Public Class RegistingPlugIn

#Region " Private Types "

    ''' <summary>
    ''' Selects the suffix GetProcessDescription adds to the title: Quering when cancellation is
    ''' first requested, Waiting on each cancel-timer tick after execution stops, Cancelled when the
    ''' countdown ends.
    ''' </summary>
    Private Enum CancelProcess
        None
        Quering
        Waiting
        Cancelled
    End Enum

#End Region

#Region " Protected Properties "

    ''' <summary>
    ''' Must be set before the form loads, because LoadObjects and GetProcessDescription dereference
    ''' it without a null check; the field is WithEvents so ProcessingEvent reaches
    ''' Plugin_ProcessingEvent.
    ''' </summary>
    Public Property PlugIn() As PluginInfo
        Get
            Return m_Plugin
        End Get
        Set(ByVal value As PluginInfo)
            m_Plugin = value
        End Set
    End Property

    ''' <summary>
    ''' True from PreExecute until PostExecute or the exception path in RegisterPlugIn; the Cancel
    ''' button uses it to choose between closing and requesting cancellation.
    ''' </summary>
    Public Property Executing() As Boolean
        Get
            Return m_Executing
        End Get
        Private Set(ByVal value As Boolean)
            m_Executing = value
        End Set
    End Property

#End Region

#Region " Private Properties "

    Private Property PointCount() As Integer
        Get
            Return m_PointCount
        End Get
        Set(ByVal value As Integer)
            m_PointCount = value
        End Set
    End Property

    ''' <summary>
    ''' Set by OnCancel and cleared by PreExecute or when the cancel countdown finishes; while true,
    ''' PostExecute keeps the dialog open and progress labels read "Stopped".
    ''' </summary>
    Private Property Cancelled() As Boolean
        Get
            Return m_Cancelled
        End Get
        Set(ByVal value As Boolean)
            m_Cancelled = value
        End Set
    End Property

    ''' <summary>
    ''' Counts cancel-timer ticks after execution has stopped; each Cancel click resets it,
    ''' restarting the countdown.
    ''' </summary>
    Private Property CancelCount() As Integer
        Get
            Return m_CancelCount
        End Get
        Set(ByVal value As Integer)
            m_CancelCount = value
        End Set
    End Property

    Private WithEvents m_Plugin As PluginInfo
    Private m_Executing As Boolean = False
    Private m_Cancelled As Boolean
    Private m_CancelCount As Integer
    Private m_PointCount As Integer
    ''' <summary>
    ''' Created only by SetAutoRegisterOn and disposed after its first tick.
    ''' </summary>
    Private WithEvents AutoRegister As System.Windows.Forms.Timer
    Private WithEvents TimerCancel As System.Windows.Forms.Timer

#End Region

#Region " Constructors "

#End Region

#Region " Private Methods "

    Private Sub RegistingPlugIn_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LoadObjects()
    End Sub

    ''' <summary>
    ''' Method LoadObjects
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadObjects()
        ' Lists must be filled before InstallGraphicControls, since SetDevicePlugInOn decides
        ' visibility from their item counts.
        InitializeParameters()

        If TypeOf PlugIn Is DevicePluginInfo Then
            LoadDevices()
            LoadNetworks()
        End If

        InstallGraphicControls()

        ' Runs after loading, so both select-all boxes end up checked; a box that goes from false
        ' to true raises CheckedChanged, which checks every row of its list.
        DefaultSettings()

        ' A hidden button panel means the user has nothing to choose, so registration starts on
        ' its own.
        If Not PanelButtons.Visible Then
            SetAutoRegisterOn()
        End If
    End Sub

    Private Sub InitializeParameters()
        ListViewDatabases.Items.Clear()
        ListViewDevices.Items.Clear()

        ProgressBarDatabase.Value = ProgressBarDatabase.Minimum
        ProgressBarDevices.Value = ProgressBarDevices.Minimum

        ' CStr is needed because GetProcessDescription is declared without a return type and
        ' returns Object.
        Text = CStr(GetProcessDescription(CancelProcess.None))
        LabelDatabase.Text = String.Empty
        LabelDevices.Text = String.Empty

        LabelDatabasePercent.Text = GetPercentString(0)
        LabelDevicePercent.Text = GetPercentString(0)
    End Sub

    Private Sub SetAutoRegisterOn()
        ResizeWindowForAutoRegistration()

        AutoRegister = New System.Windows.Forms.Timer
        ' The first tick, and so the registration, comes one second after Load has returned.
        AutoRegister.Interval = 1000
        AutoRegister.Enabled = True
        AutoRegister.Start()
    End Sub

    Private Sub DefaultSettings()
        CheckBoxDatabases.Checked = True
        CheckBoxDevices.Checked = True
    End Sub

    Private Sub LoadDevices()
        Dim devicePid As DevicePluginInfo

        devicePid = TryCast(PlugIn, DevicePluginInfo)
        If devicePid Is Nothing Then
            Return
        End If

        Dim towatch As Boolean
        ' Rows are numbered from 1 in the first column.
        Dim count As Integer = 1

        ' Rows start checked when type filtering is off or there is exactly one program ID;
        ' FilterDeviceTypes true with three IDs gives unchecked rows. The count is read before
        ' LoadProgramIdByExpression runs.
        towatch = Not devicePid.FilterDeviceTypes Or PlugIn.ProgramIds.Count = 1
        CheckBoxDevices.Checked = towatch

        devicePid.LoadProgramIdByExpression()

        For Each pid As ProgramIdInfoPlus In PlugIn.ProgramIds
            ListViewDevices.Items.Add(GetDeviceListViewItem(pid, towatch, count))
            count += 1
        Next
    End Sub

    Private Sub LoadNetworks()
        Dim towatch As Boolean

        ' A plug-in that is not globally registered lists only its owner network, checked; a
        ' global one lists every network of the object server.
        towatch = Not PlugIn.GlobalRegistration
        Dim Count As Integer = 1

        If Not towatch Then
            ' towatch is False here, so rows start checked only when the server has at most one
            ' network.
            towatch = towatch Or DirectCast(PlugIn.Owner.ObjectServer, LnsObjectServer).Networks.Count <= 1
            CheckBoxDatabases.Checked = towatch

            For Each net As LnsNetwork In DirectCast(PlugIn.Owner.ObjectServer, LnsObjectServer).Networks
                ListViewDatabases.Items.Add(GetNetworkListViewItem(net, towatch, Count))
                Count += 1
            Next
        Else
            ' CType throws InvalidCastException if Owner is not an LnsNetwork.
            ListViewDatabases.Items.Add(GetNetworkListViewItem(CType(PlugIn.Owner, LnsNetwork), towatch, Count))
        End If
    End Sub

    Private Function GetDeviceListViewItem(ByVal pid As ProgramIdInfoPlus, ByVal [checked] As Boolean, ByVal count As Integer) As ListViewItem
        Dim lvi As ListViewItem

        lvi = New ListViewItem(CStr(count))
        lvi.SubItems.Add(pid.DeviceTemplateName)
        lvi.SubItems.Add(CType(pid, ProgramIdInfo).ProgramId.ToString)

        ' The resolved interface file path is stored on the program ID itself, so the row's Tag
        ' carries it.
        pid.ExternalInterfaceFile = LnsDeviceTemplateManager.GetExternalInterfaceFile(pid, PlugIn)
        If pid.ExternalInterfaceFileNotFound OrElse String.IsNullOrEmpty(pid.ExternalInterfaceFile) Then
            lvi.SubItems.Add("")
            lvi.SubItems.Add("N/A")
        Else
            ' Splits the full path at the last backslash; "C:\Lon\dev.xif" gives "dev.xif" in one
            ' column and "C:\Lon" in the next.
            Dim index As Integer = pid.ExternalInterfaceFile.LastIndexOf("\")
            lvi.SubItems.Add(pid.ExternalInterfaceFile.Substring(index + 1))
            lvi.SubItems.Add(pid.ExternalInterfaceFile.Substring(0, index))
        End If

        lvi.Checked = [checked]
        lvi.Tag = pid

        Return lvi
    End Function

    Private Function GetNetworkListViewItem(ByVal net As LnsNetwork, ByVal [checked] As Boolean, ByVal count As Integer) As ListViewItem
        Dim lvi As ListViewItem

        lvi = New ListViewItem(CStr(count))
        lvi.SubItems.Add(net.Name)
        lvi.SubItems.Add(net.Path)

        lvi.Checked = [checked]
        lvi.Tag = net

        Return lvi
    End Function

    Private Sub InstallGraphicControls()
        If TypeOf PlugIn Is DevicePluginInfo Then
            SetDevicePlugInOn()
        Else
            HideControlsWithSystemPlugIn()
        End If

        ' The split container collapses the side whose group is hidden, so a single visible group
        ' fills the panel.
        PanelSpliter.Visible = GroupBoxDevices.Visible Or GroupBoxDatabases.Visible

        If PanelSpliter.Visible Then
            SplitContainer1.Panel1Collapsed = Not GroupBoxDevices.Visible
            SplitContainer1.Panel2Collapsed = Not GroupBoxDatabases.Visible
        End If

        ' Progress panels stay hidden until ShowProgressbars or ResizeWindowForAutoRegistration
        ' shows them.
        PanelProgressTypes.Visible = False
        PanelProgressDatabases.Visible = False
    End Sub

    Private Sub ResizeWindowForAutoRegistration()
        PanelProgressTypes.Visible = True
        ' Minimum height is the window frame (Size minus ClientSize) plus the progress panel plus
        ' 6 pixels, and the width becomes four times that; a 39-pixel frame and a 60-pixel panel
        ' give 105 high by 420 wide.
        MinimumSize = New Size(MinimumSize.Width, ((Size.Height - ClientSize.Height) + PanelProgressTypes.Size.Height + 6))
        Size = New Size((MinimumSize.Height * 4), MinimumSize.Height)
    End Sub

    Private Sub HideControlsWithSystemPlugIn()
        GroupBoxDevices.Visible = False
        GroupBoxDatabases.Visible = False

        ' With the buttons hidden, LoadObjects starts automatic registration for non-device
        ' plug-ins.
        PanelButtons.Visible = False
    End Sub

    Private Sub SetDevicePlugInOn()
        ' A group appears only with more than one row, since a single row offers no choice; the
        ' device group also needs FilterDeviceTypes. Without either group there are no buttons and
        ' registration runs automatically.
        GroupBoxDatabases.Visible = ListViewDatabases.Items.Count > 1
        GroupBoxDevices.Visible = ListViewDevices.Items.Count > 1 AndAlso DirectCast(PlugIn, DevicePluginInfo).FilterDeviceTypes
        PanelButtons.Visible = GroupBoxDatabases.Visible OrElse GroupBoxDevices.Visible
    End Sub

    Private Sub CheckBoxDevices_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBoxDevices.CheckedChanged
        ChangeItemsCheckStatus(ListViewDevices.Items, CheckBoxDevices.Checked)
    End Sub

    Private Sub CheckBoxDatabases_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBoxDatabases.CheckedChanged
        ChangeItemsCheckStatus(ListViewDatabases.Items, CheckBoxDatabases.Checked)
    End Sub

    ''' <summary>
    ''' Makes every row match the select-all box.
    ''' </summary>
    Private Sub ChangeItemsCheckStatus(ByVal items As ListView.ListViewItemCollection, ByVal [checked] As Boolean)
        Dim lvi As ListViewItem

        For Each lvi In items
            lvi.Checked = [checked]
        Next
    End Sub

    Private Sub ButtonOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOK.Click
        If IsReady() Then
            RegisterPlugIn()
        End If
    End Sub

    ''' <summary>
    ''' Non-device plug-ins and empty lists are always ready; otherwise each non-empty list needs a
    ''' checked row, the device list is tested first, and only one warning is shown per click.
    ''' </summary>
    Private Function IsReady() As Boolean
        If Not TypeOf PlugIn Is DevicePluginInfo Then
            Return True
        End If

        ' With both lists empty there is nothing to select, so no check is required.
        If ListViewDevices.Items.Count = 0 AndAlso ListViewDatabases.Items.Count = 0 Then
            Return True
        End If

        If ListViewDevices.Items.Count > 0 AndAlso Not ExistCheckedItem(ListViewDevices.Items) Then
            MessageBox.Show("Please select(check) at least one device to register.", "Register Plug-In", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        ElseIf ListViewDatabases.Items.Count > 0 AndAlso Not ExistCheckedItem(ListViewDatabases.Items) Then
            MessageBox.Show("Please select(check) at least one database to register.", "Register Plug-In", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Else
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Stops at the first checked row; declared without a return type, so the Boolean comes back as
    ''' Object.
    ''' </summary>
    Private Function ExistCheckedItem(ByVal items As ListView.ListViewItemCollection)
        For Each lvi As ListViewItem In items
            If lvi.Checked Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' During a run, or while a cancellation is still counting down, the click requests
    ''' cancellation; otherwise it closes the form.
    ''' </summary>
    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        CancelCount = 0
        If Executing OrElse Cancelled Then
            OnCancel()
        Else
            Close()
        End If
    End Sub

    ''' <summary>
    ''' Only the first request of a cancel cycle creates the timer and notifies the plug-in; later
    ''' clicks only set Cancelled. DoEvents around the notification lets the new title repaint.
    ''' </summary>
    Private Sub OnCancel()
        Cancelled = True
        If TimerCancel Is Nothing Then
            TimerCancel = New System.Windows.Forms.Timer
            TimerCancel.Interval = 500
            TimerCancel.Enabled = True
            CancelCount = 0
            PointCount = 0
            Text = CStr(GetProcessDescription(CancelProcess.Quering))
            System.Windows.Forms.Application.DoEvents()
            PlugIn.OnQueryProcessingEvent(Me, New QueryProcessingEventArgs(Me, True))
            System.Windows.Forms.Application.DoEvents()
        End If
    End Sub

    ''' <summary>
    ''' Every 500 ms the dots are animated; while the run continues nothing else happens. Afterwards
    ''' ticks with CancelCount 0 to 3 show Waiting, and the fifth shows Cancelled, clears the flag
    ''' and disposes the timer so a later Cancel starts a new cycle.
    ''' </summary>
    Private Sub CancelTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimerCancel.Tick
        SetCancelProgressText()

        If Executing Then
            Return
        End If

        If CancelCount < 4 Then
            Text = CStr(GetProcessDescription(CancelProcess.Waiting))
            CancelCount += 1
        Else
            Text = CStr(GetProcessDescription(CancelProcess.Cancelled))
            Cancelled = False
            TimerCancel = DisposeTimer(TimerCancel)
        End If
    End Sub

    ''' <summary>
    ''' Always returns Nothing, so "x = DisposeTimer(x)" also clears the field; OnCancel depends on
    ''' TimerCancel being Nothing to start a new cycle.
    ''' </summary>
    Private Function DisposeTimer(ByVal timer As System.Windows.Forms.Timer) As System.Windows.Forms.Timer
        If timer IsNot Nothing Then
            timer.Stop()
            timer.Enabled = False
            timer.Dispose()
        End If
        Return Nothing
    End Function

    Private Sub SetCancelProgressText()
        Dim points As String = String.Empty

        ' PointCount cycles 1, 2, 3, 0, giving ".", "..", "..." and none; Trim first removes the
        ' dots of the previous tick.
        PointCount = (PointCount + 1) Mod 4
        For index As Integer = 1 To PointCount
            points &= "."
        Next

        Me.Text = Me.Text.Trim("."c) & points
    End Sub

    Private Function GetProcessDescription(ByVal index As CancelProcess)
        Dim append As String = String.Empty

        Select Case index
            Case CancelProcess.None
            Case CancelProcess.Quering
                append = " : Quering to cancel"
            Case CancelProcess.Waiting
                append = " : Waiting"
            Case CancelProcess.Cancelled
                append = " : Cancelled"
        End Select

        ' Registering with Waiting gives "Plug-In Registration : Waiting"; unregistering with None
        ' gives "Plug-In Unregistration".
        Return String.Format("Plug-In {0}egistration{1}", IIf(PlugIn.Registering, "R", "Unr"), append)
    End Function

    Private Sub AutoRegister_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles AutoRegister.Tick
        ' Guards against re-entry: DoEvents inside RegisterPlugIn can process another tick before
        ' the timer is disposed, since disposal only follows the return.
        Static Started As Boolean = False

        If Started Then
            Return
        Else
            Started = True
            RegisterPlugIn()
            AutoRegister = DisposeTimer(AutoRegister)
        End If
    End Sub

    Private Sub RegisterPlugIn()
        Try
            ' PreExecute sets the flags before anything else, so a Cancel click during the run
            ' requests cancellation instead of closing.
            PreExecute()
            ShowProgressbars()
            UpdateProgramIds()

            ' For non-device plug-ins GetNetworks returns an empty collection.
            If PlugIn.Registering Then
                PlugIn.GlobalRegister(GetNetworks())
            Else
                PlugIn.GlobalUnregister(GetNetworks())
            End If
            PostExecute()
        Catch ex As Exception
            ' On failure PostExecute is skipped: the dialog stays open, DialogResult is not set
            ' and Executing is cleared so Cancel can close it.
            ErrorManager.LogError(ex)
            Executing = False
        Finally
            ' Runs on both paths, restoring the cursor that PreExecute set.
            Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub UpdateProgramIds()
        If Not TypeOf PlugIn Is DevicePluginInfo Then
            Return
        End If

        ' The plug-in's own list is rebuilt from the checked rows, so unchecked program IDs are
        ' removed from it.
        PlugIn.ProgramIds.Clear()

        Dim lvi As ListViewItem

        For Each lvi In ListViewDevices.Items
            If lvi.Checked Then
                PlugIn.ProgramIds.Add(DirectCast(lvi.Tag, ProgramIdInfoPlus))
            End If
        Next
    End Sub

    Private Function GetNetworks() As GenericNetworkObjectCollection(Of Braretix.Network.Data.Network)
        Dim nets As New GenericNetworkObjectCollection(Of Braretix.Network.Data.Network)

        If Not TypeOf PlugIn Is DevicePluginInfo Then
            Return nets
        End If

        Dim lvi As ListViewItem

        For Each lvi In ListViewDatabases.Items
            If lvi.Checked Then
                ' The Tag holds the network stored by GetNetworkListViewItem.
                nets.Add(DirectCast(lvi.Tag, Braretix.Network.Data.Network))
            End If
        Next

        Return nets
    End Function

    Private Sub ShowProgressbars()
        ' Or keeps a panel that automatic registration already showed.
        PanelProgressTypes.Visible = GroupBoxDevices.Visible Or PanelProgressTypes.Visible
        PanelProgressDatabases.Visible = GroupBoxDatabases.Visible Or PanelProgressDatabases.Visible
    End Sub

    Private Sub PreExecute()
        Cursor = Cursors.WaitCursor
        Executing = True
        Cancelled = False
        Text = CStr(GetProcessDescription(CancelProcess.None))
    End Sub

    Private Sub PostExecute()
        Cursor = Cursors.Default
        Executing = False
        ' After a cancellation the dialog stays open with no DialogResult; Cancel closes it once
        ' the countdown has cleared Cancelled.
        If Cancelled Then
            Return
        End If
        DialogResult = Windows.Forms.DialogResult.OK
        Close()
    End Sub

    Private Sub Plugin_ProcessingEvent(ByVal sender As Object, ByVal e As Braretix.Network.Data.Lon.Lns.ProcessingEventArgs) Handles m_Plugin.ProcessingEvent
        ProgressFromEvent(e)
    End Sub

    Private Sub ProgressFromEvent(ByVal e As ProcessingEventArgs)
        If Cancelled Then
            CancelledProgressDescriptions()
            Return
        End If

        ' Masking out the Cancel bit dispatches an event by its base kind whether or not that bit
        ' is set.
        Select Case e.Index And Not ProcessingEvents.Cancel
            ' BeginSubsession sizes the device bar to e.Count steps; StartedDeviceType fills it at
            ' once.
            Case ProcessingEvents.BeginSubsession
                ResetProgressSession(e, ProgressBarDevices, LabelDevices, LabelDevicePercent)
            Case ProcessingEvents.StartedDeviceType
                ProgressBarDevices.Value = ProgressBarDevices.Maximum
            Case ProcessingEvents.ProcessingMethod
                Increment(e, ProgressBarDevices, LabelDevices, LabelDevicePercent)
            Case ProcessingEvents.EndSubsession
                IncrementSession(e)
            Case ProcessingEvents.ProcessingDevice
                LabelDevices.Text = GetFormatedMessage(e.Message)
            Case ProcessingEvents.StartNetwork
                LabelDatabase.Text = GetFormatedMessage(e.Message)
            Case ProcessingEvents.BeginSession
                StartSession(e)
            Case ProcessingEvents.EndSession
                EndSession()
        End Select

        ' Repaints after each event and lets a pending Cancel click be handled while the run
        ' continues.
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Private Sub StartSession(ByVal e As ProcessingEventArgs)
        ' A new session restarts the network bar and empties the device bar.
        ResetProgressSession(e, ProgressBarDatabase, LabelDatabase, LabelDatabasePercent)
        ProgressBarDevices.Value = ProgressBarDevices.Minimum
        LabelDevicePercent.Text = GetPercentString(0)
    End Sub

    Private Sub ResetProgressSession(ByVal e As ProcessingEventArgs, ByVal bar As ProgressBar, ByVal text As Label, ByVal percent As Label)
        bar.Value = bar.Minimum
        ' With Minimum 0 and e.Count 5, five Increment calls reach 100%.
        bar.Maximum = bar.Minimum + e.Count
        text.Text = GetFormatedMessage(e.Message)
        percent.Text = GetPercentString(0)
    End Sub

    Private Sub Increment(ByVal e As ProcessingEventArgs, ByVal bar As ProgressBar, ByVal description As Label, ByVal percent As Label)
        ' Value never passes Maximum; VB's / divides as Double, so 2 of 5 gives 0.4, shown as
        ' "40%:".
        If bar.Value < bar.Maximum Then
            bar.Value += 1
        End If
        description.Text = GetFormatedMessage(e.Message)
        percent.Text = GetPercentString(bar.Value / bar.Maximum)
    End Sub

    Private Function GetFormatedMessage(value As String) As String
        Return value
    End Function

    Private Sub IncrementSession(ByVal e As ProcessingEventArgs)
        Increment(e, ProgressBarDatabase, LabelDatabase, LabelDatabasePercent)
        ' Each finished subsession advances the network bar one step and shows the device bar
        ' full.
        ProgressBarDevices.Value = ProgressBarDevices.Maximum
        LabelDevicePercent.Text = GetPercentString(1)
    End Sub

    Private Sub EndSession()
        If Cancelled Then
            Return
        End If
        ' Both bars are forced full, then the form repaints and pauses 300 ms before PostExecute
        ' closes it.
        ProgressBarDatabase.Value = ProgressBarDatabase.Maximum
        ProgressBarDevices.Value = ProgressBarDevices.Maximum
        LabelDatabasePercent.Text = GetPercentString(1)
        LabelDevicePercent.Text = GetPercentString(1)

        System.Windows.Forms.Application.DoEvents()
        Update()
        System.Windows.Forms.Application.DoEvents()

        System.Threading.Thread.Sleep(300)
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Private Function GetPercentString(ByVal value As Double) As String
        ' The 0% format multiplies by 100 with no decimals and adds a colon: 0.4 gives "40%:", 1
        ' gives "100%:".
        Return String.Format("{0:0%}:", value)
    End Function

    Private Sub CancelledProgressDescriptions()
        CancelledProgressDescription(LabelDatabase)
        CancelledProgressDescription(LabelDevices)
    End Sub

    ''' <summary>
    ''' Keeps the text up to its last colon and appends ": Stopped"; "Net A: step 2" becomes "Net A:
    ''' Stopped", and repeating the call leaves it unchanged. Text without a colon, or with one only
    ''' at the start, is left as is.
    ''' </summary>
    Private Sub CancelledProgressDescription(ByVal label As Label)
        Dim index As Integer = CInt(label.Text.LastIndexOf(":"))
        If index > 0 Then
            label.Text = label.Text.Substring(0, index) & ": Stopped"
        End If
    End Sub

#End Region

End Class
End Namespace
