' Attaches a refresh button to the in-sync status editor of an nLight channel resource, and on
' click rereads that one channel's configuration from the device. CanCustomizePropertyEditor
' decides which editors qualify, and CustomizePropertyEditor adds the button. The click lambda
' captures the resource, so each button refreshes the channel it was created for, and
' RefreshSyncStatus does the device work.
Imports Braretix.Gpl.Model.Configuration.IP.NLight
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Shared.Properties
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Gpl.UI
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree
Imports Braretix.Gpl.UI.UIPlatforms.IP
Imports Braretix.Network.Win
Imports Braretix.Shared.Runtime
Imports Infragistics.Win.Misc
Imports Infragistics.Win

Namespace UIPlatforms.IP.NLight
    ''' <summary>
    ''' Adds a sync-refresh button to the status editor of nLight channels, as the profile handler
    ''' does for profiles.
    ''' </summary>
    Public Class NLightChannelDynamicUICustomizationHandler
        Inherits DynamicUICustomizationHandler

        Public Sub New(dynamicUIControl As PropertyContainerDynamicUI)
            MyBase.New(dynamicUIControl)
        End Sub

        Public Overrides ReadOnly Property CustomizesPropertyEditors As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides Function CanCustomizePropertyEditor(prop As ObjectProperty, editor As PropertyEditor) As Boolean
            Dim resource As NLightChannelResource = TryCast(prop.Owner, NLightChannelResource)
            ' Only a channel owner's InSyncStatusProperty qualifies, and never when the dynamic UI
            ' is a BacnetIPMultiplePropertyContainerConfiguration.
            Return resource IsNot Nothing AndAlso prop Is resource.InSyncStatusProperty AndAlso TypeOf DynamicUIControl IsNot BacnetIPMultiplePropertyContainerConfiguration
        End Function

        Public Overrides Sub CustomizePropertyEditor(prop As ObjectProperty, editor As PropertyEditor)
            ' A False from NotifyPropertyEditorCustomizing leaves the editor as it is, with no
            ' button added.
            If NotifyPropertyEditorCustomizing(prop, editor) = False Then
                Exit Sub
            End If

            Dim resource As NLightChannelResource = CType(prop.Owner, NLightChannelResource)
            Dim btn As New UltraButton

            btn.ShowFocusRect = False
            btn.ButtonStyle = UIElementButtonStyle.Popup
            ' Makes the button square by setting its width to the default height the new button
            ' already has.
            btn.Size = New Size(btn.Height, btn.Height)
            btn.Appearance.Image = GplApplication.GetResourceImage("RepeatHS")
            AddHandler btn.Click, Sub(clickSender As Object, clickEvent As EventArgs)
                                      RefreshSyncStatus(resource)
                                  End Sub

            editor.ExtraControls.Add(btn)
        End Sub

        Private Sub RefreshSyncStatus(resource As NLightChannelResource)
            ' The project is reached through the tree manager, which must be an
            ' IPResourceConfigurationManager, or the cast throws.
            Dim project = CType(DynamicUIControl.TreeManager, IPResourceConfigurationManager).Application.ProjectManager.Project
            ' This check runs before any work, so an offline device gets a message instead of a
            ' failed read.
            If Not project.DevicePlatform.DeviceIsOnline Then
                MessageBox.Show("This action can only be done when the device is online.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            Cursor.Current = Cursors.WaitCursor
            Try
                ' Synchronizes a one-element list that holds only this channel. Read errors are
                ' shown to the user and logged, and the Finally restores the cursor either way.
                Dim synchronizer = New Configuration.Synchronization.IP.NLight.NLightConfigurationSynchronizer(CType(project.DevicePlatform, IPPlatform), project)
                synchronizer.SynchronizeNLightChannelResourceConfigurations({resource}.ToList())
            Catch ex As Exception
                MessageBox.Show("An error occured while reading from the device. The error was:" & Environment.NewLine & ex.Message, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                ErrorManager.LogErrorBackgroundOnly(ex)
            Finally
                Cursor.Current = Cursors.Default
            End Try
        End Sub

    End Class
End Namespace
