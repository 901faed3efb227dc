' A user control for a binary BACnet value's alarm settings. On Load, or on becoming visible
' before the enable-alarms property has been picked up, InitializeConfigurator reads the property
' bound to the enable-alarms editor. It enables the alarm panel to match that property, then fills
' the notification class editor from the application's notification class resources. Application
' must be set before that fill; otherwise the list is left unchanged.
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Platforms.Bacnet
Imports Braretix.Network.Win
Imports Braretix.Shared.Properties
Imports Braretix.Win.Controls

Namespace UIPlatforms.Bacnet
Public Class BinaryValueAlarmConfigurator
    Implements IValueAlarmConfigurator

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        If Not DesignMode Then
            ' The notification class editor stays hidden at run time until InitializeConfigurator
            ' shows it.
            Me.epeNotificationClass.ProgrammerVisible = False
        End If
    End Sub


    Private Sub BinaryValueAlarmConfigurator_Load(sender As Object, e As EventArgs) Handles Me.Load
        InitializeConfigurator()
    End Sub

    Private Sub BinaryValueAlarmConfigurator_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        ' Clearing the WithEvents field also detaches AlarmValueChanged from the property.
        m_EnableAlarmProperty = Nothing
    End Sub


    Private Sub lnkConfigure_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkConfigure.LinkClicked
        Using frmNotifClass As New NotificationClassConfiguration()
            frmNotifClass.Application = m_Application

            frmNotifClass.ShowDialog()

            ' The list is rebuilt only on OK, so classes added or changed in the dialog show up
            ' here.
            If frmNotifClass.DialogResult = DialogResult.OK Then
                LoadNotificationClasses()
            End If
        End Using
    End Sub


    Private Sub BinaryValueAlarmConfigurator_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        ' A null field means no bound property has been picked up yet, so each later show retries
        ' initialization.
        If Me.Visible AndAlso m_EnableAlarmProperty Is Nothing Then
            InitializeConfigurator()
        End If
    End Sub


    Private m_Application As GplApplication
    Public Property Application As GplApplication Implements IValueAlarmConfigurator.Application
        Get
            Return m_Application
        End Get
        Set
            m_Application = value
        End Set
    End Property


    Private m_Resource As BacnetObjectResource
    Public Property Resource As BacnetObjectResource Implements IValueAlarmConfigurator.Resource
        Get
            Return m_Resource
        End Get
        Set(value As BacnetObjectResource)
            m_Resource = value
        End Set
    End Property


    Private WithEvents m_EnableAlarmProperty As ObjectProperty
    Private Sub AlarmValueChanged(sender As Object, e As PropertyValueChangedEventArgs) Handles m_EnableAlarmProperty.ValueChanged
        LayoutLogic.SuspendLayout(oflpBinaryAlarms)

        ' Keeps the alarm panel's enabled state in step with the enable-alarms value as it
        ' changes.
        oflpBinaryAlarms.Enabled = Convert.ToBoolean(e.NewValue)

        LayoutLogic.ResumeLayout(oflpBinaryAlarms)
    End Sub


    Private Sub InitializeConfigurator()
        ' If no property is bound yet, this stays Nothing and the panel's enabled state is left as
        ' it is.
        m_EnableAlarmProperty = bpeEnableAlarms.BoundProperty
        If m_EnableAlarmProperty IsNot Nothing Then
            oflpBinaryAlarms.Enabled = Convert.ToBoolean(m_EnableAlarmProperty.Value)
        End If

        Me.epeNotificationClass.ProgrammerVisible = True

        LoadNotificationClasses()
    End Sub


    Private Sub LoadNotificationClasses()
        If Application Is Nothing Then Return

        epeNotificationClass.CustomEnumItems.Clear()

        ' The cast requires the application's device platform to be a BacnetPlatform.
        Dim notifications As List(Of BacnetNotificationClassResource) = CType(Application.DevicePlatform, BacnetPlatform).GetNotificationObjectResources(Application.ProjectManager.Project.ResourceManager)

        For Each notif As BacnetNotificationClassResource In notifications
            ' The item value is the index plus one, so a resource with Index 0 is stored as 1.
            epeNotificationClass.CustomEnumItems.Add(New CustomEnumItem(notif.Index + 1, notif.Name, notif.Name))
        Next

        epeNotificationClass.RefreshValue()
    End Sub
End Class
End Namespace
