Imports Braretix.Gpl.Model.Configuration
Imports System.Windows.Forms
Imports Braretix.Gpl.Model.Platforms.Bacnet
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Shared.Runtime
Imports Braretix.Win.Controls
Imports Braretix.Shared.Properties
Imports Braretix.Network.Win


Namespace UIPlatforms.Bacnet
    ''' <summary>
    ''' Represents a multi-state value alarm configurator control.
    ''' </summary>
    Partial Public Class MultiStateValueAlarmConfigurator
        Inherits System.Windows.Forms.UserControl
        Implements IValueAlarmConfigurator

#Region "Constructors"
        ''' <summary>
        ''' Creates a new instance of <see cref="MultiStateValueAlarmConfigurator"/>.
        ''' </summary>
        Public Sub New()

            ' This call is required by the Windows Form Designer.
            InitializeComponent()

            'Disable programmers enumeration parameter
            If Not Me.DesignMode Then
                ' The editor stays hidden at run time until InitializeConfigurator sets
                ' ProgrammerVisible back to True.
                epeNotificationClass.ProgrammerVisible = False
            End If
        End Sub
#End Region

#Region "Event Handlers"
        ''' <summary>
        ''' Handles the <see cref="UserControl.Load"/> event on the configure multi-state alarms parameters.
        ''' </summary>
        ''' <param name="sender">The sender.</param>
        ''' <param name="e">Event arguments.</param>
        Private Sub MultiStateValueAlarmConfigurator_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
            ' Resource and Application must already be set here, or the bindings and the class
            ' list are left empty.
            Me.InitializeConfigurator()

        End Sub

        ''' <summary>
        ''' Handles the <see cref="MultiStateValueAlarmConfigurator.Disposed"></see> event on the condigure multi-state alarms parameters.
        ''' </summary>
        ''' <param name="sender">The sender.</param>
        ''' <param name="e">Event arguments.</param>
        ''' <remarks>
        ''' It avoids incorrectly un-registered to MyAlarmValue Changed handler.
        ''' </remarks>
        Private Sub MultiStateValueAlarmConfigurator_Disposed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
            ' Free any active bound property
            Me.m_EnableAlarmProperty = Nothing
        End Sub

        ''' <summary>
        ''' Handles the <see cref="LinkLabel.LinkClicked"/> event on the configure fault and alarm configuration link.
        ''' </summary>
        ''' <param name="sender">The sender.</param>
        ''' <param name="e">Event arguments.</param>
        Private Sub llblFaultAndAlarmValues_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llblFaultAndAlarmValues.LinkClicked
            ' OrElse stops before the cast when the resource is not an enumeration resource. A
            ' Nothing resource also fails the TypeOf test and shows the message.
            If Not TypeOf Me.Resource Is Braretix.Gpl.Model.Configuration.Common.IEnumerationResource OrElse _
               (CType(Me.Resource, Braretix.Gpl.Model.Configuration.Common.IEnumerationResource).Enumeration Is Nothing) Then
                MessageBox.Show("An enumeration must be selected in order to configure alarm values.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                Me.ConfigureFaultAndAlarmValues()
            End If
        End Sub

        ''' <summary>
        ''' Handles the <see cref="LinkLabel.LinkClicked"/> event on the configure notification type link.
        ''' </summary>
        ''' <param name="sender">The sender.</param>
        ''' <param name="e">Event arguments.</param>
        Private Sub lnkConfigure_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkConfigure.LinkClicked

            Using config As New NotificationClassConfiguration()

                'Set paremeters
                config.Application = Me.m_Application

                config.ShowDialog()

                ' The list is reloaded only on OK. A cancelled dialog keeps the current items.
                If config.DialogResult = DialogResult.OK Then
                    Me.LoadNotificationClasses()
                End If

            End Using

        End Sub

        ''' <summary>
        ''' Handles the <see cref="MultiStateValueAlarmConfigurator.VisibleChanged"/> event on the condigure mult-state alarms parameters.
        ''' </summary>
        ''' <param name="sender">The sender.</param>
        ''' <param name="e">Event arguments.</param>
        ''' <remarks>
        ''' It makes sure that the configurator is initialized.
        ''' </remarks>
        Private Sub MultiStateValueAlarmConfigurator_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
            ' Initialization runs again whenever the control becomes visible and no enable
            ' property is held. If the bound property stays Nothing, every show repeats the full
            ' initialization, including reloading notification classes.
            If Me.Visible AndAlso (Me.m_EnableAlarmProperty Is Nothing) Then
                Me.InitializeConfigurator()
            End If
        End Sub
#End Region

#Region "Methods"
        ''' <summary>
        ''' Configures the multi-state fault and alarm values.
        ''' </summary>
        Private Sub ConfigureFaultAndAlarmValues()
            Using editor As New MultiStateFaultAndAlarmConfiguration()
                'Set parameters
                editor.Resource = Me.Resource
                ' The dialog result is ignored, and nothing on this control is refreshed
                ' afterwards.
                editor.ShowDialog()
            End Using

        End Sub

#End Region

#Region "IValueAlarmConfigurator implementation"
        ''' <summary>
        ''' Gets or sets the application.
        ''' </summary>
        Public Property Application() As GplApplication Implements IValueAlarmConfigurator.Application
            Get
                Return Me.m_Application
            End Get
            Set(ByVal value As GplApplication)
                Me.m_Application = value
            End Set
        End Property
        Private m_Application As GplApplication

        ''' <summary>
        ''' Gets or sets the object resource.
        ''' </summary>
        Public Property Resource() As Braretix.Gpl.Model.Configuration.Bacnet.BacnetObjectResource Implements IValueAlarmConfigurator.Resource

            Get
                Return Me.m_Resource
            End Get
            Set(ByVal value As Braretix.Gpl.Model.Configuration.Bacnet.BacnetObjectResource)
                Me.m_Resource = value
            End Set
        End Property
        Private m_Resource As BacnetObjectResource

#End Region

#Region "My value alarm changed  handler"
        ''' <summary>
        ''' The my alarm value property.
        ''' </summary>
        Private WithEvents m_EnableAlarmProperty As ObjectProperty

        ''' <summary>
        ''' Handles the <see cref="IObjectPropertyContainer.ValueChanged"/> event on the enable alarm property for updating the alarm parameters panel.
        ''' </summary>
        ''' <param name="sender">The sender.</param>
        ''' <param name="e">Event arguments.</param>
        Private Sub AlarmValueChanged(ByVal sender As Object, ByVal e As Braretix.Shared.Properties.PropertyValueChangedEventArgs) Handles m_EnableAlarmProperty.ValueChanged
            'Update an enable alarm value change 
            Dim Enabled As Boolean

            ' Layout is suspended while the panel's enabled state changes and resumed afterwards.
            LayoutLogic.SuspendLayout(Me.opMultiStateAlarms)
            ' Convert.ToBoolean turns a Nothing value into False, which disables the panel.
            Enabled = Convert.ToBoolean(e.NewValue)
            Me.opMultiStateAlarms.Enabled = Enabled
            LayoutLogic.ResumeLayout(Me.opMultiStateAlarms)
        End Sub

#End Region

#Region "Initialize configurator"
        ''' <summary>
        ''' Initializes the configurator with default values.
        ''' </summary>
        Private Sub InitializeConfigurator()

            'Setup the faults target object to bind
            Me.tpeFaultValues.ObjectToBind = Me.Resource
            ' Both text editors have InheritObject set to False, so they bind straight to the
            ' resource instead of the panel's AlarmParameters object.
            Me.tpeAlarmValues.ObjectToBind = Me.Resource

            'Initialize the alarm values EnableAlarmField
            Me.m_EnableAlarmProperty = CType(Me.bpeEnableAlarms.BoundProperty, ObjectProperty)
            ' The alarm enable editor may not be bound yet. The panel's enabled state is then left
            ' as is, and the VisibleChanged handler retries later.
            If Not Me.m_EnableAlarmProperty Is Nothing Then
                ' This matches the panel to the stored value, since ValueChanged only reports
                ' later changes.
                Me.opMultiStateAlarms.Enabled = Convert.ToBoolean(Me.m_EnableAlarmProperty.Value)
            End If

            'Make notification class editor visible
            Me.epeNotificationClass.ProgrammerVisible = True

            'Load notification class
            Me.LoadNotificationClasses()
        End Sub

        ''' <summary>
        ''' Loads the available notification classes into the editor.
        ''' </summary>
        Private Sub LoadNotificationClasses()

            ' Without an application the existing items are left untouched.
            If Me.Application Is Nothing Then
                Return
            End If

            ' The list is cleared first so that repeated loads, after Load and after each accepted
            ' dialog, do not add duplicate items.
            Me.epeNotificationClass.CustomEnumItems.Clear()

            'Retrieve the list of notification class resources
            Dim platform As BacnetPlatform = CType(Me.Application.DevicePlatform, BacnetPlatform)

            ' The cast throws if the device platform is not a BacnetPlatform. The project must be
            ' loaded to reach its resource manager.
            Dim lst As List(Of Braretix.Gpl.Model.Configuration.Bacnet.BacnetNotificationClassResource) = platform.GetNotificationObjectResources(Me.Application.ProjectManager.Project.ResourceManager)

            For Each nc As Braretix.Gpl.Model.Configuration.Bacnet.BacnetNotificationClassResource In lst
                ' The item value is one above the resource index, so index 0 is stored as 1.
                Me.epeNotificationClass.CustomEnumItems.Add(New CustomEnumItem(nc.Index + 1, nc.Name, nc.Name))
            Next

            ' The editor re-reads its value after its items have changed.
            Me.epeNotificationClass.RefreshValue()

        End Sub
#End Region
    End Class
End Namespace
