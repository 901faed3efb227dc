Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Shared.Runtime
Imports Braretix.Network.Win

Namespace UIPlatforms
Partial Public Class ResourceConfiguration
    Inherits ObjectForm

#Region " Members "

    Private m_Application As GplApplication
    Private m_Resource As AdvancedConfigurableResource
    Private m_HasBeenSaved As Boolean
    Private m_BlockStates As New Dictionary(Of Block, BlockState)
    Private m_Loading As Boolean

#End Region

    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

#Region " Properties "

    ''' <summary>
    ''' Gets or sets a value indicating whether the resource is currently downloading configuration parameters
    ''' from the hardware.  This prevents UI events from sending browse requests from the hardware.
    ''' </summary>
    Public Property Loading() As Boolean
        Get
            Return m_Loading
        End Get
        Protected Set(ByVal value As Boolean)
            m_Loading = value
        End Set
    End Property
    Public Property Application() As GplApplication
        Get
            Return m_Application
        End Get
        Set(ByVal aValue As GplApplication)
            m_Application = aValue
        End Set
    End Property

    Public Overridable Property Resource() As AdvancedConfigurableResource
        Get
            Return m_Resource
        End Get
        Set(ByVal value As AdvancedConfigurableResource)
            m_Resource = value
        End Set
    End Property

    ''' <summary>
    ''' Gets the value indicating if the active document must freeze the dynamic blocks state before 
    ''' loading the resource data. This is True when the resource has an IODynamicPoint as resource user,
    ''' for instance in the I/O configuration.
    ''' </summary>
    ''' <returns>True or False depending of the resource user.</returns>
    Protected Overridable ReadOnly Property FreezeDynamicBlockState() As Boolean
        Get
            ' Only the first resource user decides. The result is read again on dispose, and it
            ' must match the value read on load so that BeginBatchUpdate and FinishBatchUpdate
            ' stay paired.
            If Resource IsNot Nothing AndAlso Resource.ResourceUsers.Count > 0 AndAlso TypeOf Resource.ResourceUsers(0).User Is IDynamicIOBlock Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' Gets the flag indicating if the Project.MeasurementSystem must be used as measure system required
    ''' for the properties that support units.
    ''' </summary>
    ''' <value>True if default measurement system must be used; False otherwise</value>
    Protected Overridable ReadOnly Property AutoChangeMeasurementSystem() As Boolean
        Get
            Return True
        End Get
    End Property
#End Region

#Region " Initialization "

    ''' <summary>
    ''' Overrides the default OnLoad event
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        ' Without an application, the method returns before any setup, including MyBase.OnLoad.
        If Application Is Nothing Then
            Return
        End If

        ' Begin the batch update of the active document, if the resource must be filled and so freeze
        ' the dynamic blocks state before the load.
        If Me.FreezeDynamicBlockState Then
            ' The batch update starts before the block states are captured and before any unit
            ' change, so edits made by the dialog are not applied to the document one at a time.
            Application.ProjectManager.ActiveDocument.BeginBatchUpdate()
        End If

        If Not Resource Is Nothing Then
            ' Save the dynamic block states before reading the configuration from the device if the
            ' freeze flag is on because the dynamic blocks and ports can change while the resource is
            ' filling and the blocks and ports could be linked.
            If Me.FreezeDynamicBlockState Then
                For Each resourceUser As ResourceUserInfo In Resource.ResourceUsers
                    If TypeOf resourceUser.User Is Block Then
                        ' Each Block user may appear only once, because Dictionary.Add throws on a
                        ' duplicate key.
                        m_BlockStates.Add(resourceUser.User, New BlockState(resourceUser.User))
                    End If
                Next
            End If

            ' This runs after the block states are captured, so any port change it causes is
            ' reverted on dispose if the dialog is not saved.
            If AutoChangeMeasurementSystem Then
                ' Verify the units with the current measurement system -> could happen if you are working with 
                ' a referenced device another file (Export data or other).
                Resource.ChangeMeasurementSystem(Application.ProjectManager.Project.MeasurementSystem)
            End If

            ' Hook up for any change of resource
            AddHandler Resource.ResourcePropertyChanged, AddressOf OnResourcePropertyChangedThreadCheck
        End If

        ' If this class is not inherited from (this is a standard configuration dialog box), then
        ' build the dynamic UI
        If GetType(ResourceConfiguration) Is Me.GetType Then
            ' Derived dialogs fail this exact-type test and supply their own controls.
            BuildDynamicUI()
        End If

        ' The base load runs after the dynamic panel is added, so it sees the finished control
        ' tree.
        MyBase.OnLoad(e)
        SetWindowTitle()

        ' Position the buttons
        If Me.Padding.Right = 0 Then
            ' With the designer sizes, Panel1 is 467 wide and Cancel is 75, so Cancel.Left is 467
            ' - 75 - 12 = 380.
            btnCancel.Left = Panel1.Width - btnCancel.Width - 12
        Else
            btnCancel.Left = Panel1.Width - btnCancel.Width
        End If
        ' OK sits 8 pixels left of Cancel, at 380 - 75 - 8 = 297.
        btnOK.Left = btnCancel.Left - btnOK.Width - 8
        btnOK.Top = btnCancel.Top

    End Sub

    ''' <summary>
    ''' This method will configure the title of the form.
    ''' </summary>
    ''' <remarks>
    ''' If the platform allows only one instance of resource of that type
    ''' we just display the resource type (such as Alarm, LCD, etc) otherwise the
    ''' name of the resource is displayed.
    ''' </remarks>
    Protected Overridable Sub SetWindowTitle()
        If Not Resource Is Nothing Then
            ' A platform that allows several resources of this type shows the instance name.
            ' Otherwise the title is the type name, for example "Alarm Configuration".
            If Application.DevicePlatform.GetMaximumNumberOfResource(Resource.GetType) > 1 Then
                Text = Resource.GetDefaultNameToDisplay()
            Else
                Text = String.Format("{0} Configuration", Model.Configuration.ResourceManager.GetResourceDisplayName(Resource.GetType))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Build the dynamic user interface
    ''' </summary>
    ''' <remarks>This will bind the data of the object to the user interface</remarks>
    Private Sub BuildDynamicUI()

        Dim panel As New ObjectPanel
        panel.Dock = DockStyle.Fill
        panel.Padding = New Padding(8, 8, 8, 8)
        Me.Controls.Add(panel)
        ' Docking is laid out in reverse z-order. Bringing the Fill panel to the front makes it
        ' take only the space left above the bottom-docked Panel1.
        panel.BringToFront()

        Dim builder As New UIGeneration.DynamicUIBuilder
        builder.BuildUI(panel, Resource)

        ' This assumes BuildUI added at least one control. For a preferred size of 300x200, an
        ' 8-pixel padding and Panel1 at 38, the client size is 316 x 254.
        Me.ClientSize = New System.Drawing.Size(panel.Controls(0).PreferredSize.Width + panel.Padding.Horizontal, panel.Controls(0).PreferredSize.Height + Panel1.Height + panel.Padding.Vertical)
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable
        Me.ShowIcon = False

    End Sub

#End Region

#Region " Event Handlers "

    ''' <summary>
    ''' OnClosed event. Unhook from the resource property changes so that the property
    ''' changes done by the dialog box during load do not triggered gpl events.
    ''' </summary>
    ''' <param name="e">Event Args</param>
    Protected Overrides Sub OnClosed(ByVal e As System.EventArgs)
        If Not Resource Is Nothing Then
            ' Unhooking stops later resource changes from being marshalled to a closed form.
            RemoveHandler Resource.ResourcePropertyChanged, AddressOf Me.OnResourcePropertyChangedThreadCheck
        End If
        MyBase.OnClosed(e)
    End Sub


    ''' <summary>
    ''' OK Button clicked handler.
    ''' Save the content in the user interface to the object.
    ''' Send the data to the device</summary>
    ''' <param name="sender">Sender</param>
    ''' <param name="e">Event Args</param>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' btnOK has no DialogResult in the designer, so the form stays open unless this handler
        ' closes it.
        If Not Me.PerformValidation Then
            Return
        End If

        If Resource Is Nothing Then
            ' No need to save or send anything since there is no resource
            ' to keep track of.
            DialogResult = System.Windows.Forms.DialogResult.OK
            Close()
            Return
        End If

        ' Check if the resource contains changes.

        Dim resourceHasBeenChanged As Boolean = Resource.HasChanged

        Try
            Me.Cursor = Cursors.WaitCursor
            ' Perform save operations before submitting
            Save()

            ' Save the resource changes
            Resource.Save()

            ' Notify the project if it has been changed.
            If resourceHasBeenChanged Then
                m_Application.ProjectManager.Project.NotifyProjectChanged()
            End If

            ' The flag is set before sending. If sending throws, the error is logged, the dialog
            ' stays open, and the saved edits are not cancelled on dispose. If saving throws, the
            ' flag stays False and dispose cancels.
            m_HasBeenSaved = True

            ' Send the data to the device
            SendConfigurationToDevice()
            DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        Catch ex As Exception
            ErrorManager.LogError(ex, "Unable to send the configuration data to the device. The error was: ")
        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Cancel Button clicked handler
    ''' Make sure the object is not modified by cancelling any changes
    ''' </summary>
    ''' <param name="sender">Sender</param>
    ''' <param name="e">Event Args</param>
    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Package result value for dialog box
        DialogResult = Windows.Forms.DialogResult.Cancel

        If Not Resource Is Nothing Then
            ' OnDisposed cancels again because m_HasBeenSaved is still False.
            Resource.Cancel()
        End If

        Me.Close()
    End Sub

    ''' <summary>
    ''' Overridable method called when the resource property configuration dialog is disposed.
    ''' </summary>
    ''' <param name="sender">Sender</param>
    ''' <param name="e">Event Args</param>
    ''' <remarks>Inheriting classes should use this method instead of OnDispose to perform shutdown operations</remarks>
    Protected Overridable Sub OnDisposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' Make sure any changes done to the properties in the dialog box are undone.
        If Not m_HasBeenSaved AndAlso Not Resource Is Nothing Then
            Resource.Cancel()
        End If

        ' Restore the dynamic block states after reading the configuration from the device if the
        ' freeze flag is on because the dynamic blocks and ports can change while the resource is
        ' filling and the blocks and ports could be linked.
        If Not Resource Is Nothing AndAlso Me.FreezeDynamicBlockState Then
            For Each resourceUser As ResourceUserInfo In Resource.ResourceUsers
                If m_BlockStates.ContainsKey(resourceUser.User) Then
                    ' After a save, only positions are restored and the other block changes from
                    ' the new configuration are kept. Otherwise every captured state is put back.
                    If m_HasBeenSaved Then
                        m_BlockStates(resourceUser.User).Restore(resourceUser.User, BlockStateOptions.Position)
                    Else
                        m_BlockStates(resourceUser.User).Restore(resourceUser.User, BlockStateOptions.All)
                    End If
                End If
            Next
        End If

        ' Finish the batch update of the active document, this must call propertychanges for OnBlockChanged
        ' and reactivate repaint, events, synchro of the undo/redo etc.
        If Me.FreezeDynamicBlockState Then
            ' This closes the batch update opened in OnLoad under the same flag.
            Application.ProjectManager.ActiveDocument.FinishBatchUpdate()
        End If
    End Sub

#End Region

#Region " Helpers "

    ''' <summary>
    ''' Command used to send the resources configuration to the device.
    ''' </summary>
    Protected Overridable Sub SendConfigurationToDevice()
        Me.Resource.ConfigureDeviceAsync(Application.DevicePlatform)
    End Sub

    ''' <summary>
    ''' Perform input validation prior to closing the dialog box
    ''' </summary>
    Public Overridable Function PerformValidation() As Boolean
        Return ObjectBindingHelper.GetFirstControlInError(Me, True) Is Nothing
    End Function

#End Region

#Region "Resource change handling"
    Private Sub OnResourcePropertyChangedThreadCheck(ByVal sender As Object, ByVal e As ResourcePropertyChangedEventArgs)
        If Me.InvokeRequired Then
            ' Events raised off the UI thread are posted with BeginInvoke, so the raiser does not
            ' wait for the handler.
            Me.BeginInvoke(New EventHandler(AddressOf OnResourcePropertyChanged), New Object() {sender, e})
        Else
            OnResourcePropertyChanged(sender, e)
        End If
    End Sub
    Protected Overridable Sub OnResourcePropertyChanged(ByVal sender As Object, ByVal e As ResourcePropertyChangedEventArgs)

    End Sub
#End Region

#Region "Save/Read"

    Private Sub SaveConfigurationToFile()
        Dim placeHolder As New CodeLibrary.CodeSnippetPlaceHolder
        placeHolder.AddResource(Me.Resource, True)

        Using sfd As New SaveFileDialog
            sfd.Filter = "Gfx Resource Container (*.grc)|*.grc"
            If sfd.ShowDialog = DialogResult.OK Then
                placeHolder.SaveToFile(sfd.FileName)
            End If
        End Using

    End Sub

    Protected Overridable Sub ReadConfigFromDevice()
        If Not Me.Resource Is Nothing Then
            ' Loading stays True for the whole read so that UI events do not send browse requests.
            ' The Finally block always clears it.
            Me.Loading = True
            Me.Cursor = Cursors.WaitCursor

            Try
                ' The device read runs inside BeginUpdate/EndUpdate. RefreshValue runs after it so
                ' the controls show the values that were read.
                Me.Resource.BeginUpdate()
                Try
                    Me.Resource.ReadConfigurationFromDevice(Application.DevicePlatform)
                Finally
                    Me.Resource.EndUpdate()
                End Try

                RefreshValue()
            Catch ex As Exception
                MessageBox.Show(String.Format("An error occured while reading resource {0} configurations from the device {1}. The error was: {2}", Me.Resource.Name, Application.DevicePlatform.Device.Name, ex.Message), ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                Me.Loading = False
                Me.Cursor = Cursors.Default
            End Try
        End If
    End Sub

#End Region
End Class

''' <summary>
''' PlatformInitializerAttribute is used to mark the static method in the control class
''' that needs to be called to initialize the control with the information that is 
''' specific to both the control and the device platform.
''' </summary>
<AttributeUsage(AttributeTargets.Class)> _
Public Class PlatformInitializerAttribute
    Inherits Attribute

    Public Sub New(ByVal initializePlatformMethodName As String)
        ' Only the method name is stored. Nothing here checks that the method exists.
        m_InitializePlatformMethodName = initializePlatformMethodName
    End Sub

    Private m_InitializePlatformMethodName As String

    ''' <summary>
    ''' Gets the name of the method to be called to initialize the control's platform.
    ''' </summary>
    Public ReadOnly Property InitializePlatformMethodName() As String
        Get
            Return m_InitializePlatformMethodName
        End Get
    End Property
End Class

End Namespace
