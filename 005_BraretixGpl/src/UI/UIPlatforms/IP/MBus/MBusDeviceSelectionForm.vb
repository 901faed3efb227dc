' Shows a selection dialog of M-Bus devices and, when a discovery manager is supplied, lets the
' user run a discovery that fills the list. The constructor defines the bound grid columns and,
' only when a manager exists, adds a selection filter, a toolbar button, a progress bar and a stop
' button. Discovery writes into the shared device collection, whose Inserted and Removed events
' reach Add and Remove, which move to the UI thread before changing grid nodes. State events from
' the manager drive the progress bar and re-enable the button, and closing the form stops any
' running discovery.
Imports Braretix.Gpl.Model
Imports Braretix.Shared.Collections
Imports Braretix.Gpl.Network.Data.MBus
Imports Braretix.Gpl.Model.Configuration.IP.MBus


Namespace UI.UIPlatforms.IP.MBus
Public Class MBusDeviceSelectionForm
    Inherits Braretix.Network.Win.GenericSelectionForm

#Region "Constants"

    Private Const DefaultFormTitle As String = "M-Bus Device Selector"

    Private Const StartDiscoveryToolBarButtonText As String = "Start Discovery"
    ''' <summary>
    ''' Serves as both the toolbar tool key and the action name, so a click on the button dispatches
    ''' to StartDiscovery.
    ''' </summary>
    Private Const StartDiscoveryActionText As String = "StartDiscovery"
    Private Const StopButtonText As String = "Stop"
    Private Const StoppingButtonText As String = "Stopping"

#End Region

#Region "Attributes"
    ''' <summary>
    ''' Read by IsAlreadyInProject to fill the "In Project?" column.
    ''' </summary>
    Private m_Project As Model.Project

    ' Flag indicating a discovery is currently taking place
    Private m_DiscoveryInProgress As Boolean = False

    ' ToolBar Button for starting devices discovery
    Private m_StartDiscoveryButtonTool As Infragistics.Win.UltraWinToolbars.ButtonTool

    ' All discover parameters having been used or given by the user when staring a devices discovery
    Private m_DiscoveryParameters As MBusDeviceDiscoveryRequestParameters

    ' Manages the discovery of devices
    Private WithEvents m_DiscoveryManager As MBusDiscoveryManager

    ' Define the list of selectable devices
    Private WithEvents m_SelectableDevices As MBusDeviceInfoCollection


    'In progress
    Private pbDiscoveryProgress As ProgressBar


    ''' <summary>
    ''' The help provider for MBus discovery.
    ''' </summary>
    Private WithEvents m_HelpProvider As Braretix.Win.Forms.HelpProvider = New Braretix.Win.Forms.HelpProvider
    Private WithEvents btnStopDiscovery As Button
#End Region

#Region "Properties"

    ''' <summary>
    ''' Get/Set the current project. May be not defined.
    ''' </summary>
    Public Property Project() As Project
        Get
            Return Me.m_Project
        End Get
        Set(ByVal value As Project)
            Me.m_Project = value
        End Set
    End Property

    Protected Overrides ReadOnly Property SelectableObjects() As System.Collections.Generic.IList(Of Object)
        Get
            ' Wraps the typed collection as an IList(Of Object) for the base class; a new proxy is
            ' built on each read.
            Return New GenericListElementInheritedTypeProxy(Of MBusDeviceInfo, Object)(Me.SelectableDevices)
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the list of discoverable items.
    ''' </summary>
    Public Property SelectableDevices() As MBusDeviceInfoCollection
        Get
            Return m_SelectableDevices
        End Get
        Set(ByVal value As MBusDeviceInfoCollection)
            m_SelectableDevices = value
        End Set
    End Property

#End Region

    Public Sub New()
        ' With no manager, the form is a plain selector: no filter, no discovery toolbar and no
        ' progress controls.
        Me.New(Nothing)
    End Sub

    Public Sub New(ByVal discoveryManager As MBusDiscoveryManager)
        MyBase.New()

        ' Initializes attributes
        Me.m_DiscoveryManager = discoveryManager
        ' Stays Nothing when no manager is given; otherwise the configuration dialog edits this
        ' one object, so the user's settings carry over from one discovery to the next.
        Me.m_DiscoveryParameters = discoveryManager?.CreateDevicesDiscoveryParameters()

        ' Set the filter
        If (Me.m_DiscoveryManager IsNot Nothing) Then
            ' Hands the manager's own check to the base class as the filter for which devices may
            ' be listed.
            Me.SelectionPredicate = AddressOf discoveryManager.IsDeviceDiscovered
        End If

        Me.Text = DefaultFormTitle

        Me.ConfigureHelp("2013")

        Me.InitializeColumns()

        ' If a discovery manager is present, then add the extra stuff.
        If (Me.m_DiscoveryManager IsNot Nothing) Then
            ' Only built when a manager exists; SetState, UpdateProgress and
            ' ResetProgressIndicator use these controls.
            Me.CreateDiscoveryTool()
            Me.CreateProgressIndicator()
            Me.Toolbars.Visible = True
        End If

    End Sub


    Private Sub InitializeColumns()
        Dim colAddress As New Braretix.Network.Win.ObjectSelectionColumnDefinition("primaryaddress")
        colAddress.Text = "Primary Address"
        colAddress.PreferedWidth = 60
        colAddress.BindingInfos.Add(New Braretix.Network.Win.ObjectSelectionColumnMemberBindingInfo(GetType(MBusDeviceInfo), "PrimaryAddress"))
        Me.ColumnDefinitions.Add(colAddress)

        Dim colSecondaryAddress As New Braretix.Network.Win.ObjectSelectionColumnDefinition("secondaryaddress")
        colSecondaryAddress.Text = "Secondary Address"
        colSecondaryAddress.PreferedWidth = 100
        colSecondaryAddress.BindingInfos.Add(New Braretix.Network.Win.ObjectSelectionColumnMemberBindingInfo(GetType(MBusDeviceInfo), "SecondaryAddress"))
        Me.ColumnDefinitions.Add(colSecondaryAddress)

        Dim colManufacturerId As New Braretix.Network.Win.ObjectSelectionColumnDefinition("manufacturerid")
        colManufacturerId.Text = "Manufacturer Id"
        colManufacturerId.PreferedWidth = 50
        colManufacturerId.BindingInfos.Add(New Braretix.Network.Win.ObjectSelectionColumnMemberBindingInfo(GetType(MBusDeviceInfo), "ManufacturerIdAsString"))
        Me.ColumnDefinitions.Add(colManufacturerId)

        ' The Version column is added only if the manager's device-info type reports it as
        ' supported.
        If Me.IsDeviceInfoPropertySupported(NameOf(MBusDeviceInfo.Version)) Then
            Dim colVersion As New Braretix.Network.Win.ObjectSelectionColumnDefinition("version")
            colVersion.Text = "Version"
            colVersion.PreferedWidth = 50
            colVersion.BindingInfos.Add(New Braretix.Network.Win.ObjectSelectionColumnMemberBindingInfo(GetType(MBusDeviceInfo), NameOf(MBusDeviceInfo.Version)))
            Me.ColumnDefinitions.Add(colVersion)
        End If

        Dim colMedium As New Braretix.Network.Win.ObjectSelectionColumnDefinition("medium")
        colMedium.Text = "Medium"
        colMedium.PreferedWidth = 50
        colMedium.BindingInfos.Add(New Braretix.Network.Win.ObjectSelectionColumnMemberBindingInfo(GetType(MBusDeviceInfo), "MediumAsString"))
        Me.ColumnDefinitions.Add(colMedium)

        Dim colSpeed As New Braretix.Network.Win.ObjectSelectionColumnDefinition("speed")
        colSpeed.Text = "Speed"
        colSpeed.PreferedWidth = 50
        colSpeed.BindingInfos.Add(New Braretix.Network.Win.ObjectSelectionColumnMemberBindingInfo(GetType(MBusDeviceInfo), "CommunicationSpeedAsString"))
        Me.ColumnDefinitions.Add(colSpeed)

        Dim colIsKnown As New Braretix.Network.Win.ObjectSelectionColumnDefinition("inproject")
        colIsKnown.Text = "In Project?"
        colIsKnown.PreferedWidth = 75
        ' Fills this column per row from a callback, not from a property, so it is computed
        ' against the current Project.
        colIsKnown.BindingInfos.Add(New Braretix.Network.Win.ObjectSelectionColumnCallbackBindingInfo(GetType(MBusDeviceInfo), AddressOf Me.IsAlreadyInProject))
        Me.ColumnDefinitions.Add(colIsKnown)

    End Sub

    Private Sub CreateDiscoveryTool()
        ' Make a toolbar tool for the generic discovery
        Me.m_StartDiscoveryButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool(MBusDeviceSelectionForm.StartDiscoveryActionText)
        Me.m_StartDiscoveryButtonTool.SharedProps.AppearancesSmall.Appearance.Image = GplApplication.GetApplicationImage("Zoom")
        Me.m_StartDiscoveryButtonTool.SharedProps.Caption = StartDiscoveryToolBarButtonText
        Me.m_StartDiscoveryButtonTool.SharedProps.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText

        ' Add the tool to the toolbar tools and toolbar itself
        Me.Toolbars.Tools.Add(Me.m_StartDiscoveryButtonTool)
        ' AddTool looks the tool up by key, so it must already be in the Tools collection added on
        ' the line above.
        CType(Me.Toolbars.Toolbars("Main"), Infragistics.Win.UltraWinToolbars.UltraToolbarBase).Tools.AddTool(StartDiscoveryActionText)

        ' Create the generic action to be used by the toolbar and contextual menu
        Me.Actions.Add(MBusDeviceSelectionForm.StartDiscoveryActionText, AddressOf Me.StartDiscovery)
    End Sub

    Private Function IsDeviceInfoPropertySupported(ByVal propertyName As String) As Boolean
        Try
            ' Calls a shared IsPropertySupported method on the manager's device-info type through
            ' reflection. Any failure, including when no manager was given, falls to the catch and
            ' returns True, so the column is kept.
            Return CBool(m_DiscoveryManager.MBusDeviceInfoType.GetMethod("IsPropertySupported").Invoke(Nothing, {propertyName}))
        Catch ex As Exception
            Return True
        End Try
    End Function

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Setting the WithEvents manager field to Nothing detaches its DiscoveryStateChanged
        ' handler, and clearing the predicate drops the form's reference to the manager's method.
        Me.SelectionPredicate = Nothing
        Me.m_DiscoveryManager = Nothing
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' Configures the help for the current form.
    ''' </summary>
    ''' <param name="helpKeywordTopicId">The help keyword associated with the current form.</param>
    Public Sub ConfigureHelp(ByVal helpKeywordTopicId As String)

        ' Associate the help file and keyword to this form.
        Me.m_HelpProvider.SetHelpKeyword(Me, helpKeywordTopicId)
        ' Makes the keyword set above act as a topic id inside the help file named below.
        Me.m_HelpProvider.SetHelpNavigator(Me, HelpNavigator.TopicId)
        ' Display the helper dialog if pressing the help (?) button is pressed.
        Me.m_HelpProvider.ShowHelpOnHelpButtonClicked = True
        Me.m_HelpProvider.HelpNamespace = GplApplication.GetHelpFileNamePath()
        Me.HelpButton = True
    End Sub

    ''' <summary>
    ''' The Load event of the dialog: load the dialog box with its saved or default state.
    ''' </summary>
    ''' <param name="sender">The event source (i.e. the Form).</param>
    ''' <param name="e">An <see cref="System.EventArgs"/> instance containing the event data.</param>
    Protected Overrides Sub Form_OnLoad(ByVal sender As System.Object, ByVal e As System.EventArgs)
        MyBase.Form_OnLoad(sender, e)
    End Sub

    Protected Overrides Sub Form_OnClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)
        ' Stops a running discovery so the manager does not keep raising events against a closed
        ' form.
        Me.m_DiscoveryManager?.StopDevicesDiscovery()
        MyBase.Form_OnClosed(sender, e)
    End Sub

#Region "Handle Devices Discovery"

    Private Sub StartDiscovery()

        ' The configuration dialog works on m_DiscoveryParameters in place; a discovery starts
        ' only if it closes with OK.
        Using deviceDiscoveryConfigurationForm As New MBusDeviceDiscoveryConfigurationForm(Me.m_DiscoveryParameters)

            If deviceDiscoveryConfigurationForm.ShowDialog(Me) = DialogResult.OK Then
                ' Deactivate every other UI management concerning discovery
                Me.m_DiscoveryInProgress = True
                ' Stays disabled until the manager reports Idle, when SetState enables it again.
                Me.m_StartDiscoveryButtonTool.SharedProps.Enabled = False

                If Me.m_DiscoveryParameters.ClearCache.Value Then
                    ' With ClearCache set, earlier results are dropped before the new run fills
                    ' the same collection.
                    Me.m_SelectableDevices.Clear()
                End If

                ' Passes the form's collection to the manager, and the form watches that
                ' collection through its Inserted and Removed handlers.
                Me.m_DiscoveryManager.StartDevicesDiscovery(Me.m_DiscoveryParameters, Me.m_SelectableDevices)
            End If
        End Using
    End Sub

    ''' <summary>
    ''' </summary>
    ''' <param name="state">The state of the discovery.</param>
    Protected Sub SetState(ByVal state As MBusDiscoverState, ByVal progressPercentage As Integer)
        If (Me.InvokeRequired) Then
            ' Events may come from a worker thread, so the call is queued on the UI thread and
            ' this call returns at once without waiting for it.
            Me.BeginInvoke(New Action(Of Object, Object)(AddressOf SetState), state, progressPercentage)
            Return
        End If

        Select Case state
            ' Idle ends a run: the button comes back and the progress bar and stop button are
            ' hidden.
            Case MBusDiscoverState.Idle
                Me.m_StartDiscoveryButtonTool.SharedProps.Enabled = True
                Me.ResetProgressIndicator()

            ' During a run the selection count label gives way to the progress bar. States other
            ' than Idle and InProgress change nothing.
            Case MBusDiscoverState.InProgress
                Me.LabelSelectionCount.Visible = False
                Me.UpdateProgress(progressPercentage)

        End Select

    End Sub

    ''' <summary>
    ''' </summary>
    ''' <param name="discoveredDevice">The discovered device's information.</param>
    Protected Sub Add(ByVal discoveredDevice As MBusDeviceInfo)
        If (Me.InvokeRequired) Then
            Me.BeginInvoke(New Action(Of Object)(AddressOf Add), discoveredDevice)
            Return
        End If

        ' Only devices accepted by the base class's selectability check get a grid node; others
        ' stay in the collection without being shown.
        If Me.IsObjectSelectable(discoveredDevice) Then
            Me.InsertObjectNode(discoveredDevice)
        End If
    End Sub

    ''' <summary>
    ''' </summary>
    ''' <param name="discoveredDevice">The discovered device's information.</param>
    Protected Sub Remove(ByVal discoveredDevice As MBusDeviceInfo)
        If (Me.InvokeRequired) Then
            Me.BeginInvoke(New Action(Of Object)(AddressOf Remove), discoveredDevice)
            Return
        End If

        ' Removal is not filtered, so a node is removed whether or not it was shown.
        Me.RemoveObjectNode(discoveredDevice)
    End Sub

    Private Function IsAlreadyInProject(ByVal deviceInfo As MBusDeviceInfo) As String
        Dim existingResource = MBusDeviceHelper.GetExistingResourceFromInfo(Me.Project, deviceInfo)

        If existingResource Is Nothing Then
            ' These strings are what the "In Project?" column displays.
            Return "No"
        Else
            Return "Yes"
        End If
    End Function

    Private Sub StopDiscovery()
        ' Only asks the manager to stop; the controls are reset when it reports Idle.
        Me.m_DiscoveryManager?.StopDevicesDiscovery()
    End Sub

    Private Sub OnDiscoveryStateChanged(ByVal sender As Object, ByVal e As MBusDiscoveryStateChangedEventArgs) Handles m_DiscoveryManager.DiscoveryStateChanged
        SetState(e.State, e.Percentage)
    End Sub

#End Region


#Region "Progress Bar"
    Private Sub CreateProgressIndicator()
        Me.pbDiscoveryProgress = New System.Windows.Forms.ProgressBar()

        Me.BottomPanel.Controls.Add(Me.pbDiscoveryProgress)
        ' The bar starts at the Add button's X and sits 3 pixels below the top of the OK button,
        ' so it lines up with the button row.
        Me.pbDiscoveryProgress.Location = New System.Drawing.Point(Me.ButtonAdd.Location.X, Me.ButtonOk.Location.Y + 3)
        Me.pbDiscoveryProgress.Size = New System.Drawing.Size(175, 17)

        Me.btnStopDiscovery = New Button
        Me.BottomPanel.Controls.Add(Me.btnStopDiscovery)
        ' Placed 4 pixels to the right of the bar; for a bar at X=10 that is 10+175+4=189. It
        ' takes the OK button's size.
        Me.btnStopDiscovery.Location = New System.Drawing.Point(Me.pbDiscoveryProgress.Location.X + Me.pbDiscoveryProgress.Size.Width + 4, Me.ButtonOk.Location.Y)
        Me.btnStopDiscovery.Size = Me.ButtonOk.Size

        ' Both new controls start hidden until the first InProgress report.
        ResetProgressIndicator()
    End Sub

    Private Sub UpdateProgress(ByVal value As Integer)

        Me.pbDiscoveryProgress.Visible = True
        ' Values above 100 are capped: 130 becomes 100 and 45 stays 45.
        Me.pbDiscoveryProgress.Value = IIf(value <= 100, value, 100)
        Me.btnStopDiscovery.Visible = True
    End Sub

    Private Sub ResetProgressIndicator()
        Me.m_DiscoveryInProgress = False
        Me.LabelSelectionCount.Visible = True
        Me.pbDiscoveryProgress.Visible = False

        Me.btnStopDiscovery.Visible = False
        ' Restores the text and enabled state that a stop click changed, so the button is ready
        ' for the next run.
        Me.btnStopDiscovery.Text = MBusDeviceSelectionForm.StopButtonText
        Me.btnStopDiscovery.Enabled = True
    End Sub

    Private Sub btnStopDiscovery_Click() Handles btnStopDiscovery.Click
        ' Disabled with a "Stopping" caption so it cannot be clicked twice while the manager winds
        ' down; ResetProgressIndicator restores it on Idle.
        Me.btnStopDiscovery.Enabled = False
        Me.btnStopDiscovery.Text = MBusDeviceSelectionForm.StoppingButtonText
        Me.StopDiscovery()
    End Sub
#End Region


    Private Sub OnDeviceInfoInserted(ByVal sender As Object, ByVal e As PowerListEventArgs(Of MBusDeviceInfo)) Handles m_SelectableDevices.Inserted
        ' Raised on whatever thread changed the collection; Add moves the work onto the UI thread.
        Me.Add(e.Element)
    End Sub

    Private Sub OnDeviceInfoRemoved(ByVal sender As Object, ByVal e As PowerListEventArgs(Of MBusDeviceInfo)) Handles m_SelectableDevices.Removed
        ' Remove moves the work onto the UI thread in the same way.
        Me.Remove(e.Element)
    End Sub
End Class
End Namespace
