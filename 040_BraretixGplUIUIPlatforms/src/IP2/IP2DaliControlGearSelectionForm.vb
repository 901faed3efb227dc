' Shows a list of control gear entries for the user to select from, and can fill that list by
' running a discovery through the manager passed to the constructor. The Start Discovery toolbar
' action clears the shared collection and hands it to the manager. The collection's Inserted and
' Removed events then add or remove grid rows through Add and Remove. The manager's state events
' drive the progress bar and Stop button through SetState, and its error events open a message
' box. Every handler that touches controls first moves itself onto the UI thread with BeginInvoke,
' and closing the form stops any running discovery.
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP2
Imports Braretix.Gpl.UI
Imports Braretix.Network.Win
Imports Braretix.Shared
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Runtime
Imports Braretix.Win.Forms
Imports Infragistics.Win.UltraWinToolbars

Namespace IP2
Public Class IP2DaliControlGearSelectionForm : Inherits GenericSelectionForm
    Private Const DefaultFormTitle As String = "Control Gear Selector"
    Private Const StartDiscoveryText As String = "Start Discovery"
    Private Const StartDiscoveryActionText As String = "StartDiscovery"
    Private Const StopButtonText As String = "Stop"
    Private Const StoppingButtonText As String = "Stopping"
    Public Property Project As Project
    Private m_DiscoveryInProgress As Boolean = False
    Private m_StartDiscoveryButtonTool As ButtonTool

    ''' <summary>
    ''' Created once in the constructor and reused for every discovery run; stays Nothing when no
    ''' manager is supplied.
    ''' </summary>
    Private m_DiscoveryParameters As IP2DaliControlGearDiscoveryRequestParameters

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below receive the manager's state and error
    ''' events.
    ''' </summary>
    Private WithEvents m_DiscoveryManager As IP2DaliControlGearDiscoveryManager

    ''' <summary>
    ''' Declared WithEvents, so assigning a new collection through the property moves the Inserted
    ''' and Removed handlers to it; the same instance is cleared and filled by StartDiscovery.
    ''' </summary>
    Private WithEvents m_SelectableControlGears As IP2DaliControlGearInfoCollection

    Public Property SelectableControlGears As IP2DaliControlGearInfoCollection
        Get
            Return m_SelectableControlGears
        End Get
        Set(value As IP2DaliControlGearInfoCollection)
            m_SelectableControlGears = value
        End Set
    End Property

    Private pbDiscoveryProgress As ProgressBar
    Private WithEvents btnStopDiscovery As Button
    Private WithEvents m_HelpProvider As Braretix.Win.Forms.HelpProvider = New Braretix.Win.Forms.HelpProvider()

    Protected Overrides ReadOnly Property SelectableObjects As IList(Of Object)
        Get
            ' Builds a new wrapper on each read so the base selection form can treat the typed
            ' collection as a list of Object.
            Return New GenericListElementInheritedTypeProxy(Of IP2DaliControlGearInfo, Object)(SelectableControlGears)
        End Get
    End Property

    ''' <summary>
    ''' With a Nothing manager the form is a plain selection list: the null-conditional call leaves
    ''' the parameters Nothing, and no discovery button or progress controls are created.
    ''' </summary>
    Public Sub New(discoveryManager As IP2DaliControlGearDiscoveryManager)
        Me.m_DiscoveryManager = discoveryManager
        m_DiscoveryParameters = discoveryManager?.CreateControlGearDiscoveryParameters()
        Text = DefaultFormTitle
        ConfigureHelp("2251")
        InitializeColumns()
        If Me.m_DiscoveryManager IsNot Nothing Then
            CreateDiscoveryTool()
            CreateProgressIndicator()
            Toolbars.Visible = True
        End If

        MinimumSize = New Drawing.Size(750, 500)
    End Sub

    ''' <summary>
    ''' Each column binds by name to a property of IP2DaliControlGearInfo, so renaming one of those
    ''' properties needs the matching string here changed too.
    ''' </summary>
    Private Sub InitializeColumns()
        Dim keyColumnDefinition As ObjectSelectionColumnDefinition = New ObjectSelectionColumnDefinition("key") With {.Text = "Key", .PreferedWidth = 25}
        keyColumnDefinition.BindingInfos.Add(New ObjectSelectionColumnMemberBindingInfo(GetType(IP2DaliControlGearInfo), "Key"))
        ColumnDefinitions.Add(keyColumnDefinition)
        Dim nameColumnDefinition As ObjectSelectionColumnDefinition = New ObjectSelectionColumnDefinition("name") With {.Text = "Name", .PreferedWidth = 50}
        nameColumnDefinition.BindingInfos.Add(New ObjectSelectionColumnMemberBindingInfo(GetType(IP2DaliControlGearInfo), "Name"))
        ColumnDefinitions.Add(nameColumnDefinition)
        Dim lightPortColumnDefinition As ObjectSelectionColumnDefinition = New ObjectSelectionColumnDefinition("lightPort") With {.Text = "Light Port", .PreferedWidth = 35}
        lightPortColumnDefinition.BindingInfos.Add(New ObjectSelectionColumnMemberBindingInfo(GetType(IP2DaliControlGearInfo), "LightPort"))
        ColumnDefinitions.Add(lightPortColumnDefinition)
        Dim descriptionColumnDefinition As ObjectSelectionColumnDefinition = New ObjectSelectionColumnDefinition("description") With {.Text = "Description", .PreferedWidth = 40}
        descriptionColumnDefinition.BindingInfos.Add(New ObjectSelectionColumnMemberBindingInfo(GetType(IP2DaliControlGearInfo), "Description"))
        ColumnDefinitions.Add(descriptionColumnDefinition)
        Dim GTINNumberColumnDefinition As ObjectSelectionColumnDefinition = New ObjectSelectionColumnDefinition("GTIN") With {.Text = "Global Trade Item Number (GTIN)", .PreferedWidth = 110}
        GTINNumberColumnDefinition.BindingInfos.Add(New ObjectSelectionColumnMemberBindingInfo(GetType(IP2DaliControlGearInfo), "GlobalTradeItemNumber"))
        ColumnDefinitions.Add(GTINNumberColumnDefinition)
        Dim IdentificationNumberColumnDefinition As ObjectSelectionColumnDefinition = New ObjectSelectionColumnDefinition("identificationNumber") With {.Text = "Identification Number", .PreferedWidth = 70}
        IdentificationNumberColumnDefinition.BindingInfos.Add(New ObjectSelectionColumnMemberBindingInfo(GetType(IP2DaliControlGearInfo), "IdentificationNumber"))
        ColumnDefinitions.Add(IdentificationNumberColumnDefinition)
        Dim partsColumnDefinition As ObjectSelectionColumnDefinition = New ObjectSelectionColumnDefinition("parts") With {.Text = "Parts", .PreferedWidth = 120}
        partsColumnDefinition.BindingInfos.Add(New ObjectSelectionColumnMemberBindingInfo(GetType(IP2DaliControlGearInfo), "Parts"))
        ColumnDefinitions.Add(partsColumnDefinition)
    End Sub

    ''' <summary>
    ''' The same key is used for the tool, for its entry on the "Main" toolbar and for the action
    ''' mapped to StartDiscovery, so all three must stay identical.
    ''' </summary>
    Private Sub CreateDiscoveryTool()
        m_StartDiscoveryButtonTool = New ButtonTool(StartDiscoveryActionText)
        m_StartDiscoveryButtonTool.SharedProps.AppearancesSmall.Appearance.Image = GplApplication.GetApplicationImage("Zoom")
        m_StartDiscoveryButtonTool.SharedProps.Caption = StartDiscoveryText
        m_StartDiscoveryButtonTool.SharedProps.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText
        Toolbars.Tools.Add(m_StartDiscoveryButtonTool)

        Toolbars.Toolbars("Main").Tools.AddTool(StartDiscoveryActionText)
        Actions.Add(StartDiscoveryActionText, AddressOf StartDiscovery)
    End Sub

    ''' <summary>
    ''' The predicate is cleared before the base form is disposed.
    ''' </summary>
    Protected Overrides Sub Dispose(disposing As Boolean)
        SelectionPredicate = Nothing
        ' Assigning Nothing to a WithEvents field detaches its handlers, so later manager and
        ' collection events no longer reach this disposed form.
        m_DiscoveryManager = Nothing
        m_SelectableControlGears = Nothing
        MyBase.Dispose(disposing)
    End Sub

    Public Sub ConfigureHelp(helpKeywordTopicId As String)
        m_HelpProvider.SetHelpKeyword(Me, helpKeywordTopicId)
        m_HelpProvider.SetHelpNavigator(Me, HelpNavigator.TopicId)
        m_HelpProvider.ShowHelpOnHelpButtonClicked = True
        m_HelpProvider.HelpNamespace = GplApplication.GetHelpFileNamePath()
        HelpButton = True
    End Sub

    Protected Overrides Sub Form_OnLoad(sender As Object, e As EventArgs)
        MyBase.Form_OnLoad(sender, e)
    End Sub

    Protected Overrides Sub Form_OnClosed(sender As Object, e As FormClosedEventArgs)
        ' Stops a run that is still going so the manager does not keep filling the collection of a
        ' closed form.
        m_DiscoveryManager?.StopDiscovery()
        MyBase.Form_OnClosed(sender, e)
    End Sub

    ''' <summary>
    ''' Needs SelectableControlGears to be set first. The button stays disabled until the manager
    ''' reports Idle, which keeps a second run from starting on the same collection; entries the
    ''' manager inserts reach the grid through OnControlGearInfoInserted.
    ''' </summary>
    Private Sub StartDiscovery()
        m_DiscoveryInProgress = True
        m_StartDiscoveryButtonTool.SharedProps.Enabled = False
        m_SelectableControlGears.Clear()
        m_DiscoveryManager.StartDiscovery(m_DiscoveryParameters, m_SelectableControlGears)
    End Sub

    ''' <summary>
    ''' A call from another thread is posted back to the UI thread with its arguments boxed and cast
    ''' back. Idle re-enables Start and hides the progress controls, InProgress hides the selection
    ''' count and shows progress, and any other state changes nothing.
    ''' </summary>
    Private Sub SetState(state As DiscoveryState, progressPercentage As Integer)
        If InvokeRequired Then
            BeginInvoke(Sub(s As Object, p As Object) SetState(CType(s, DiscoveryState), CInt(p)), New Object() {state, progressPercentage})
            Return
        End If
        Select Case state
            Case DiscoveryState.Idle
                m_StartDiscoveryButtonTool.SharedProps.Enabled = True
                ResetProgressIndicator()
            Case DiscoveryState.InProgress
                LabelSelectionCount.Visible = False
                UpdateProgress(progressPercentage)
        End Select
    End Sub

    ''' <summary>
    ''' An entry that fails IsObjectSelectable stays in the collection but gets no grid row.
    ''' </summary>
    Private Sub Add(discoveredControlGear As IP2DaliControlGearInfo)
        If InvokeRequired Then
            BeginInvoke(Sub(d As Object) Add(CType(d, IP2DaliControlGearInfo)), New Object() {discoveredControlGear})
            Return
        End If

        If (IsObjectSelectable(discoveredControlGear)) Then
            InsertObjectNode(discoveredControlGear)
        End If
    End Sub

    ''' <summary>
    ''' Removal does not check selectability, so it also covers entries that never got a row.
    ''' </summary>
    Private Sub Remove(discoveredControlGear As IP2DaliControlGearInfo)
        If InvokeRequired Then
            BeginInvoke(Sub(d As Object) Remove(CType(d, IP2DaliControlGearInfo)), New Object() {discoveredControlGear})
            Return
        End If
        RemoveObjectNode(discoveredControlGear)
    End Sub

    Private Sub StopDiscovery()
        m_DiscoveryManager?.StopDiscovery()
    End Sub


#Region "Event Handling"

    Private Sub TryShowError(errorMessage As String)
        If InvokeRequired Then
            BeginInvoke(Sub(m As Object) TryShowError(CStr(m)), New Object() {errorMessage})
            Return
        End If

        ' For a message "Timeout", the box shows "The following error occurred:", then an empty
        ' line, then "Timeout".
        errorMessage = String.Format("The following error occurred:{0}{1}{2}", Environment.NewLine, Environment.NewLine, errorMessage)
        MessageBox.Show(errorMessage, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Hand)
    End Sub

    Private Sub OnDiscoveryStateChanged(sender As Object, e As DiscoveryStateChangedEventArgs) Handles m_DiscoveryManager.DiscoveryStateChanged
        SetState(e.State, e.Percentage)
    End Sub

    Private Sub OnDiscoveryErrorDetected(sender As Object, e As DiscoveryErrorEventArgs) Handles m_DiscoveryManager.ErrorDetected
        TryShowError(e.Message)
    End Sub

    ''' <summary>
    ''' The bar starts at the Add button's X and sits 3 pixels below the top of OK. The Stop button
    ''' sits 4 pixels to its right with OK's size, so a bar at X=10 puts Stop at X=189.
    ''' </summary>
    Private Sub CreateProgressIndicator()
        pbDiscoveryProgress = New ProgressBar()
        BottomPanel.Controls.Add(pbDiscoveryProgress)
        pbDiscoveryProgress.Location = New Drawing.Point(ButtonAdd.Location.X, ButtonOk.Location.Y + 3)
        pbDiscoveryProgress.Size = New Drawing.Size(175, 17)

        btnStopDiscovery = New Button()
        BottomPanel.Controls.Add(btnStopDiscovery)
        btnStopDiscovery.Location = New Drawing.Point(pbDiscoveryProgress.Location.X + pbDiscoveryProgress.Size.Width + 4, ButtonOk.Location.Y)
        btnStopDiscovery.Size = ButtonOk.Size

        ResetProgressIndicator()
    End Sub

    ''' <summary>
    ''' Values above 100 are capped, so a reported 130 shows as a full bar.
    ''' </summary>
    Private Sub UpdateProgress(value As Integer)
        pbDiscoveryProgress.Visible = True
        pbDiscoveryProgress.Value = If(value <= 100, value, 100)
        btnStopDiscovery.Visible = True
    End Sub

    ''' <summary>
    ''' Restores the Stop button's text and enabled state, which a Stop click changes, so the next
    ''' run starts with a usable button.
    ''' </summary>
    Private Sub ResetProgressIndicator()
        m_DiscoveryInProgress = False
        LabelSelectionCount.Visible = True
        pbDiscoveryProgress.Visible = False
        btnStopDiscovery.Visible = False
        btnStopDiscovery.Text = StopButtonText
        btnStopDiscovery.Enabled = True
    End Sub

    ''' <summary>
    ''' The button stays disabled and reads "Stopping" until the manager reports Idle and
    ''' ResetProgressIndicator restores it.
    ''' </summary>
    Private Sub btnStopDiscovery_Click() Handles btnStopDiscovery.Click
        btnStopDiscovery.Enabled = False
        btnStopDiscovery.Text = StoppingButtonText
        StopDiscovery()
    End Sub

    ''' <summary>
    ''' Raised for each entry added to the collection, including those added by the discovery
    ''' manager.
    ''' </summary>
    Private Sub OnControlGearInfoInserted(sender As Object, e As PowerListEventArgs(Of IP2DaliControlGearInfo)) Handles m_SelectableControlGears.Inserted
        Add(e.Element)
    End Sub

    ''' <summary>
    ''' Keeps the grid in step when entries leave the collection.
    ''' </summary>
    Private Sub OnControlGearInfoRemoved(sender As Object, e As PowerListEventArgs(Of IP2DaliControlGearInfo)) Handles m_SelectableControlGears.Removed
        Remove(e.Element)
    End Sub

#End Region


End Class
End Namespace
