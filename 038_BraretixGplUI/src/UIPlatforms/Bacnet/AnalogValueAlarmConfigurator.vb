Imports Braretix.Network.Win
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.Platforms.Bacnet
Imports Braretix.Win.Controls

Namespace UIPlatforms.Bacnet
Public Class AnalogValueAlarmConfigurator
    Implements IValueAlarmConfigurator

    Public Sub New()
        Me.InitializeComponent()
        If (Not Me.DesignMode) Then
            ' The notification class editor stays hidden until InitializeConfigurator has filled
            ' its item list.
            Me.epeNotificationClass.ProgrammerVisible = False
        End If
    End Sub

#Region " Constructor, Dispose, Load "
    ''' <summary>
    ''' Handles the "Load" event of this control.
    ''' </summary>
    Private Sub AnalogValueAlarmConfigurator_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.InitializeConfigurator()
    End Sub

    ''' <summary>
    ''' Handles the "Disposed" event of this control.
    ''' </summary>
    Private Sub AnalogValueAlarmConfigurator_Disposed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' Clearing the WithEvents fields detaches the ValueChanged handlers from the bound
        ' properties.
        Me.m_EnableAlarmProperty = Nothing
        Me.m_LowLimitProperty = Nothing
        Me.m_HighLimitProperty = Nothing
    End Sub

    ''' <summary>
    ''' Handles the "VisibleChanged" event of this control to detect when this configurator first
    ''' displayed and the OP changes can be loaded with the right values.
    ''' </summary>
    Private Sub AnalogValueAlarmConfigurator_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        ' Load can run before the editors are bound. This retries on the first time the control is
        ' shown while the alarm-enable property is still unset.
        If Me.Visible AndAlso Me.m_EnableAlarmProperty Is Nothing Then
            Me.InitializeConfigurator()
        End If
    End Sub
#End Region

#Region " Event Handlers "

    ''' <summary>
    ''' Handles the "LinkClicked" event of the "Configure notification class" link.
    ''' </summary>
    Private Sub lnkConfigure_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkConfigure.LinkClicked
        Using dialog As NotificationClassConfiguration = New NotificationClassConfiguration
            dialog.Application = Me.m_Application
            dialog.ShowDialog()
            ' Cancelling the dialog leaves the current list untouched.
            If (dialog.DialogResult = System.Windows.Forms.DialogResult.OK) Then
                Me.LoadNotificationClasses()
            End If
        End Using
    End Sub

#End Region

#Region " Properties "
    Public Property Application() As GplApplication Implements IValueAlarmConfigurator.Application
        Get
            Return m_Application
        End Get
        Set(ByVal Value As GplApplication)
            m_Application = Value
        End Set
    End Property
    Private m_Application As GplApplication

    Public Property Resource() As BacnetObjectResource Implements IValueAlarmConfigurator.Resource
        Get
            Return m_Resource
        End Get
        Set(value As BacnetObjectResource)
            m_Resource = value
        End Set
    End Property
    Private m_Resource As BacnetObjectResource
#End Region

#Region " Properties Management "
    ''' <summary>
    ''' Represents the "AlarmEnable" Bacnet property.
    ''' </summary>
    Private WithEvents m_EnableAlarmProperty As ObjectProperty
    ''' <summary>
    ''' Represents the "LowLimit" Bacnet property.
    ''' </summary>
    Private WithEvents m_LowLimitProperty As ObjectProperty
    ''' <summary>
    ''' Represents the "HighLimit" Bacnet property.
    ''' </summary>
    Private WithEvents m_HighLimitProperty As ObjectProperty

    ''' <summary>
    ''' Handles the "ValueChanged" event of the "AlarmEnable" Bacnet property.
    ''' </summary>
    Private Sub AlarmValueChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs) Handles m_EnableAlarmProperty.ValueChanged
        ' bpeEnableAlarms sits outside opAnalogAlarms, so turning alarms off greys out every other
        ' editor but leaves the switch usable to turn them back on.
        LayoutLogic.SuspendLayout(Me.opAnalogAlarms)
        Me.opAnalogAlarms.Enabled = Convert.ToBoolean(e.NewValue)
        LayoutLogic.ResumeLayout(Me.opAnalogAlarms)
    End Sub

    ''' <summary>
    ''' Handles the "ValueChanged" event of the "LowLimit" Bacnet property.
    ''' </summary>
    Private Sub LowLimitValueChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs) Handles m_LowLimitProperty.ValueChanged
        Dim parent As BacnetAlarmParametersProperty = CType(e.Property.Owner, BacnetAlarmParametersProperty)
        ' Equal limits pass both checks. A valid low limit clears its own error and the error that
        ' HighLimitValueChanged may have left on the high limit.
        If (e.NewValue > parent.HighLimit.Value) Then
            Me.npeLowLimit.CustomError = "Low limit must be less than high limit."
        Else
            Me.npeLowLimit.CustomError = String.Empty
            Me.npeHighLimit.CustomError = String.Empty
        End If
    End Sub

    ''' <summary>
    ''' Handles the "ValueChanged" event of the "HighLimit" Bacnet property.
    ''' </summary>
    Private Sub HighLimitValueChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs) Handles m_HighLimitProperty.ValueChanged
        Dim parent As BacnetAlarmParametersProperty = CType(e.Property.Owner, BacnetAlarmParametersProperty)
        ' A valid high limit clears its own error and the error that LowLimitValueChanged may have
        ' left on the low limit.
        If (e.NewValue < parent.LowLimit.Value) Then
            Me.npeHighLimit.CustomError = "High limit must be greater than low limit."
        Else
            Me.npeHighLimit.CustomError = String.Empty
            Me.npeLowLimit.CustomError = String.Empty
        End If
    End Sub
#End Region

#Region " Configurator Initialization "
    ''' <summary>
    ''' Loads the notification classes resources and stores the different properties along
    ''' with logic to keep them synchronized.
    ''' </summary>
    Private Sub InitializeConfigurator()
        ' Assigning these WithEvents fields attaches the ValueChanged handlers. Reassigning them
        ' detaches the previous objects.
        Me.m_EnableAlarmProperty = Me.bpeEnableAlarms.BoundProperty
        Me.m_LowLimitProperty = Me.npeLowLimit.BoundProperty
        Me.m_HighLimitProperty = Me.npeHighLimit.BoundProperty
        If (Me.m_EnableAlarmProperty IsNot Nothing) Then
            ' ValueChanged fires only on later changes, so the panel is synced once here with the
            ' current value.
            Me.opAnalogAlarms.Enabled = Convert.ToBoolean(Me.m_EnableAlarmProperty.Value)
        End If
        Me.epeNotificationClass.ProgrammerVisible = True
        Me.LoadNotificationClasses()
    End Sub

    ''' <summary>
    ''' Finds the existing notification classes in the project and display all their names.
    ''' </summary>
    Private Sub LoadNotificationClasses()
        If (Application IsNot Nothing) Then
            ' The list is cleared first so that reloading after the dialog does not add duplicate
            ' items.
            Me.epeNotificationClass.CustomEnumItems.Clear()
            ' Throws InvalidCastException if the device platform is not a BacnetPlatform.
            Dim classes As List(Of BacnetNotificationClassResource) = CType(Application.DevicePlatform, BacnetPlatform).GetNotificationObjectResources(Me.Application.ProjectManager.Project.ResourceManager)
            For Each ncr In classes
                ' The item value is the resource index plus one, e.g. the resource at index 0 is
                ' listed as 1.
                Me.epeNotificationClass.CustomEnumItems.Add(New CustomEnumItem(ncr.Index + 1, ncr.Name, ncr.Name))
            Next
            ' Re-reads the bound value so the selection matches the rebuilt item list.
            Me.epeNotificationClass.RefreshValue()
        End If
    End Sub
#End Region


End Class
End Namespace
