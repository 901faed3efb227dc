' The application's main window. On load it migrates settings from an earlier install, records the
' current application version, and restores the saved window size, location and state. It then
' creates a GplApplication that is handed this form. FinalInitialization adds a disabled Protect
' Project button to the ribbon's application menu. Other code can look up any nested control by
' name through IControlContainer.
Imports Infragistics.Win.UltraWinToolbars

Namespace Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class Main
    Inherits System.Windows.Forms.Form
    Implements Win.IControlContainer

#Region " Fields "
    Private m_MainUI As GplApplication
    ''' <summary>
    ''' Defaults to Normal, so if reading the settings fails the form is not maximized.
    ''' </summary>
    Private m_WindowStateFromSettings As FormWindowState = FormWindowState.Normal
    Private m_ControlsDictionary As New Dictionary(Of String, System.Windows.Forms.Control)

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

#End Region

#Region " Constructor "
    Public Sub New()
        ' Runs before InitializeComponent, so the license is active before the designer code
        ' creates any controls.
        VisualHint.SmartPropertyGrid.PropertyGrid.ActivateRuntimeLicense()
        InitializeComponent()
    End Sub
#End Region

#Region " Methods "
#Region " Public Methods "
    Public Sub FinalInitialization()
        RegisterMenuItems()
    End Sub
#End Region
#End Region

#Region " Operations "
    Private Sub RegisterMenuItems()
        ' This first ButtonTool is the root tool in the manager's Tools collection. Its shared
        ' props (caption, category, image, disabled) apply to every instance that uses the
        ' "ProtectProject" key.
        Dim protectProjectTool As New ButtonTool("ProtectProject")
        protectProjectTool.SharedPropsInternal.Caption = "Protect Project"
        protectProjectTool.SharedPropsInternal.Category = "File"
        protectProjectTool.SharedPropsInternal.AppearancesLarge.Appearance.Image = GplApplication.GetApplicationImage("UnlockedLarge")
        protectProjectTool.SharedPropsInternal.Enabled = False
        utmMain.Tools.Add(protectProjectTool)

        ' A second tool with the same key becomes a menu instance of the root tool. It is inserted
        ' at PrintPopup's index, so it sits just before Print, and IsFirstInGroup draws a
        ' separator above it.
        protectProjectTool = New ButtonTool("ProtectProject")
        protectProjectTool.InstanceProps.IsFirstInGroup = True
        utmMain.Ribbon.ApplicationMenu.ToolAreaLeft.Tools.Insert(utmMain.Ribbon.ApplicationMenu.ToolAreaLeft.Tools("PrintPopup").Index, protectProjectTool)

    End Sub

    Private Sub Main_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        utmMain.Tools("MonitorAllOutputs").SharedPropsInternal.Shortcut = CType(Keys.Control Or Keys.Space, Shortcut)
        ' Update settings if needed
        UpgradeSettings()
        LoadSettings()

        ' First of all, restore last windows settings.
        Try
            ' Enum.Parse throws on an empty or unknown state string. Ignoring the error keeps the
            ' designer's size and location.
            LoadWindowLocation()
        Catch ex As Exception
            ' Ignore failure, use default location.
        End Try

        m_MainUI = New GplApplication(Me)

        ' Maximize is applied last. The saved Normal size and location are already set, so
        ' restoring the window returns to them.
        If m_WindowStateFromSettings = FormWindowState.Maximized Then
            Me.WindowState = FormWindowState.Maximized
        End If

    End Sub

#Region " Settings "
    Private Sub LoadWindowLocation()

        ' Window state.
        m_WindowStateFromSettings = CType([Enum].Parse(GetType(FormWindowState), My.Settings.MainFormWindowState), FormWindowState)
        If m_WindowStateFromSettings = FormWindowState.Minimized Then
            ' If windows was minimized, it makes no sense to restart it in this state.
            m_WindowStateFromSettings = FormWindowState.Normal
        End If

        ' Window size.
        If My.Settings.MainFormSize.Height > 200 AndAlso My.Settings.MainFormSize.Width > 200 Then
            Me.Size = My.Settings.MainFormSize
        End If

        ' Window location.
        If IsValidLocation(My.Settings.MainFormLocation) Then
            Me.Location = My.Settings.MainFormLocation
        End If

    End Sub

    Private Function IsValidLocation(value As Point) As Boolean
        For Each currentScreen As Screen In Screen.AllScreens
            If currentScreen.Bounds.Contains(value) Then
                Return True
            End If
        Next
        Return False
    End Function

    Private Sub LoadSettings()

        ' Update app settings version if necessary
        Dim lastVersion As Version
        If String.IsNullOrEmpty(My.Settings.AppSettingsVersion) Then
            lastVersion = New Version(1, 0)
        Else
            Try
                lastVersion = New Version(My.Settings.AppSettingsVersion)
            Catch ex As Exception
                lastVersion = New Version(1, 0)
            End Try
        End If

        ' ToString(3) drops the revision, so builds that differ only in revision compare as equal.
        Dim curVersion As New Version(My.Application.Info.Version.ToString(3))
        If lastVersion < curVersion Then
            My.Settings.AppSettingsVersion = My.Application.Info.Version.ToString(3)
            My.Settings.Save()
        End If
    End Sub

    ''' <summary>
    ''' The Finally block clears UpgradeRequired even when the upgrade fails, so the upgrade is
    ''' attempted only once.
    ''' </summary>
    Private Sub UpgradeSettings()
        If My.Settings.UpgradeRequired Then
            Try
                My.Settings.GetPreviousVersion("DevicePath")
                My.Settings.Upgrade()
            Catch ex As Exception
                [Shared].Runtime.ErrorManager.LogError(ex, "Unable to upgrade application settings. The error was:")
            Finally
                Try
                    My.Settings.UpgradeRequired = False
                    My.Settings.Save()
                Catch ex As Exception
                    'Just ignore this
                End Try
            End Try
        End If
    End Sub
#End Region

#End Region

#Region "IControlContainer"
    Public Function GetControl(controlName As String) As System.Windows.Forms.Control Implements Win.IControlContainer.GetControl
        Dim theControl As System.Windows.Forms.Control = Nothing


        If Me.GetControlByName(controlName, Me, theControl) Then
            Return theControl
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Searches depth-first in child order and stops at the first control whose Name matches
    ''' exactly, case included. A nested match can therefore win over a later sibling at a shallower
    ''' level.
    ''' </summary>
    Private Function GetControlByName(name As String, container As System.Windows.Forms.Control, ByRef result As System.Windows.Forms.Control) As Boolean

        For Each c As System.Windows.Forms.Control In container?.Controls
            If name.Equals(c.Name) Then
                result = c
                Return (True)
            End If
            If GetControlByName(name, c, result) Then Return True
        Next

        Return (False)
    End Function

#End Region

#Region " Ctor & Init "
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(disposing As Boolean)
        ' The Finally block makes sure the base form is disposed even if disposing the components
        ' throws.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
#End Region

End Class
End Namespace
