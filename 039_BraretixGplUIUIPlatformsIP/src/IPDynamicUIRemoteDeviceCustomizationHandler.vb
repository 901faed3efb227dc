' Adds a "Select device..." link to the DeviceInstance editor of a BACnet/IP remote device
' resource. Clicking it opens a single-selection tree of discovered remote devices.
' SelectRemoteDevice first checks that the project's device is online, then builds a discovery
' manager and tree manager and reads the devices already discovered. It shows the selector as a
' modal dialog. A validation callback rejects an empty selection or one with anything but devices,
' and an adding callback copies the chosen device's instance, and its name when still default,
' into the resource.
#Region " Imports "

Imports System.Collections.Generic
Imports System.Drawing
Imports System.Linq

Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Properties
Imports Braretix.Gpl.UI
Imports Braretix.Network.Win
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Runtime

#End Region 'Imports

Public Class IPDynamicUIRemoteDeviceCustomizationHandler
    Inherits DynamicUICustomizationHandler

    ' One font shared by every link label.
    Private Shared ReadOnly s_LinkFont As New Drawing.Font("Tahoma", 8)

    Public Sub New(dynamicUIControl As PropertyContainerDynamicUI)
        MyBase.New(dynamicUIControl)
    End Sub

#Region "ICustomizeProductModel"

    Public Overrides ReadOnly Property CustomizesPropertyEditors As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides Function CanCustomizePropertyEditor(prop As ObjectProperty, editor As PropertyEditor) As Boolean
        ' Matches only the DeviceInstance property of a remote device resource, compared by
        ' reference.
        Return TypeOf prop.Owner Is BacnetIPRemoteDeviceResource AndAlso
            DirectCast(prop.Owner, BacnetIPRemoteDeviceResource).DeviceInstance Is prop
    End Function

    Public Overrides Sub CustomizePropertyEditor(prop As ObjectProperty, editor As PropertyEditor)
        If Me.NotifyPropertyEditorCustomizing(prop, editor) Then
            ' Looks up the enclosing remote device resource that the link's click handler will
            ' update.
            Dim resource As BacnetIPRemoteDeviceResource = prop.NearestOwner(Of BacnetIPRemoteDeviceResource)()
            Dim selectButton As LinkLabel = Nothing

            If prop Is resource.DeviceInstance Then
                selectButton = IPDynamicUIRemoteDeviceCustomizationHandler.CreateLinkLabel("Select device...")
            End If

            If selectButton IsNot Nothing Then
                AddHandler selectButton.Click, Sub(clickSender As Object, clickEvent As EventArgs)
                                                   Me.SelectRemoteDevice(resource)
                                               End Sub

                editor.ExtraControls.Add(selectButton)
            End If
        End If
    End Sub

    Private Shared Function CreateLinkLabel(linkText As String) As LinkLabel
        Return New LinkLabel() With {
            .AutoSize = True,
            .Cursor = Cursors.Hand,
            .Text = linkText,
            .Font = s_LinkFont,
            .LinkColor = Drawing.Color.CornflowerBlue,
            .Enabled = True
        }
    End Function

#End Region 'ICustomizeProductModel

    Private Sub SelectRemoteDevice(resource As BacnetIPRemoteDeviceResource)
        Dim application = DirectCast(Me.DynamicUIControl.TreeManager, IPResourceConfigurationManager).Application
        Dim project = application.ProjectManager.Project

        If Not project.DevicePlatform.DeviceIsOnline Then
            MessageBox.Show("This action can only be done when the device is online.",
                                ApplicationInformation.ApplicationName,
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Error)
            Return
        End If

        Using selector As BacnetIPRemoteDeviceObjectTreeSelector = New BacnetIPRemoteDeviceObjectTreeSelector()
            Dim deviceDiscoMan = Platform.CreateSurrogateInstance(Of BacnetIPRemoteDeviceDiscoveryManager)(project.DevicePlatform, project.DevicePlatform.Device, application.MainForm)
            ' The third argument is the text passed to the tree manager for this selection.
            Dim treeManager = New BacnetIPDisplayableRemoteDeviceTreeManager(application, deviceDiscoMan, "Remote Device Selection")
            treeManager.AllowMultipleSelection = False
            ' Only the first selected device info is used. The name is overwritten only while it
            ' still equals the default display name, and the device instance is then always set.
            treeManager.SelectionAddingCallback = Sub(selectedRemoteObjects As IEnumerable(Of Object))
                                                      Dim deviceInfo As BacnetIPRemoteDeviceInfo = selectedRemoteObjects.OfType(Of BacnetIPRemoteDeviceInfo).FirstOrDefault()
                                                      If String.Equals(resource.GetDefaultNameToDisplay(), resource.ObjectName.Value) Then
                                                          resource.ObjectName.Value = deviceInfo.Name.Value
                                                      End If
                                                      resource.DeviceInstance.Value = deviceInfo.InstanceNumber.Value
                                                  End Sub
            ' Throws when the selection is missing or empty, or when any selected item is not a
            ' device info. A selection of one device object passes; one containing an object of
            ' that device fails.
            treeManager.CustomValidationCallback = Sub(selectedRemoteDevices As IEnumerable(Of Object))
                                                       If selectedRemoteDevices Is Nothing OrElse selectedRemoteDevices.Count = 0 Then
                                                           Throw New Exception("At least one remote device object must be selected!")

                                                       ElseIf selectedRemoteDevices.Any(Function(obj As Object)
                                                                                            Return TypeOf obj IsNot BacnetIPRemoteDeviceInfo
                                                                                        End Function) Then
                                                           Throw New Exception("Selection must only contain remote devices!")

                                                       End If
                                                   End Sub
            ' Starts the tree on the instance currently stored in the resource.
            treeManager.InitialDeviceInstanceSelection = resource.DeviceInstance.Value

            DirectCast(selector, Network.Win.ObjectTree.ObjectTreeDisplayer).TreeManager = treeManager

            Try
                Cursor.Current = Cursors.WaitCursor
                ' Reads the devices already discovered, with no instance filter and no new
                ' discovery started.
                deviceDiscoMan.ReadDiscoveredDevices()
            Finally
                Cursor.Current = Cursors.Default
            End Try

            ' The dialog is owned by the form that contains the dynamic UI control.
            selector.ShowDialog(DirectCast(Me.DynamicUIControl, System.Windows.Forms.Control).FindForm())
        End Using
    End Sub

End Class 'IPDynamicUIRemoteDeviceCustomizationHandler
