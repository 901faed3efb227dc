' Adds a "Select control gear..." link under the DALI control gear instance property of IP2 BACnet
' light output resources in the dynamic property UI. CanCustomizePropertyEditor picks out that one
' property. CustomizePropertyEditor then records the owning resource and attaches the link, whose
' click runs SelectControlGear. That method requires an online device and checks that the
' resource's module exists there and is an addressable light output type. It then reads the
' module's control gears and lets the user pick one in a dialog, writing the chosen gear's key
' into the property. Resources recorded along the way are kept in a set that Dispose empties.
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree
Imports Braretix.Network.Win
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Runtime
Imports System.Drawing
Imports System.Windows.Forms
Imports Braretix.Gpl.UI.UIPlatforms.Common
Imports Braretix.Gpl.Model.Configuration.IP2
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Network.Data
Imports Braretix.Gpl.UI.UIPlatforms.IP

Namespace IP2
    Public Class IP2DynamicUILightAndSunblindDaliControlGearCustomizationHandler
        Inherits DynamicUICustomizationHandler

#Region "Private Fields"

        ''' <summary>
        ''' Registered resources. Used to unregister from events.
        ''' </summary>
        ''' <remarks></remarks>
        Private ReadOnly m_RegisteredResources As New HashSet(Of IP2BacnetLightOutputResource)

#End Region

#Region "Properties"

        ''' <summary>
        ''' Fixed at True. Which properties actually get customized is decided per property by
        ''' CanCustomizePropertyEditor.
        ''' </summary>
        Public Overrides ReadOnly Property CustomizesPropertyEditors As Boolean
            Get
                Return True
            End Get
        End Property

#End Region

#Region "Ctor/Dtor"

        Public Sub New(dynamicUIControl As PropertyContainerDynamicUI)
            MyBase.New(dynamicUIControl)
        End Sub

        Public Overrides Sub Dispose()
            ' The IsDisposed guard keeps a repeated Dispose from releasing again. The loop walks a
            ' ToList copy because UnregisterResource removes from the set, and removing from a
            ' HashSet while enumerating it directly throws InvalidOperationException.
            If Not MyBase.IsDisposed Then
                'Release ALL registered resources.
                For Each res In Me.m_RegisteredResources.ToList()
                    Me.UnregisterResource(res)
                Next
            End If
            ' Base disposal runs on every call, after the registered set has been emptied.
            MyBase.Dispose()
        End Sub

#End Region

#Region "CanCustomizePropertyEditor"

        Public Overrides Function CanCustomizePropertyEditor(prop As ObjectProperty, editor As Network.Win.PropertyEditor) As Boolean
            If TypeOf prop.Owner Is IP2BacnetLightOutputResource Then
                Dim res As IP2BacnetLightOutputResource = CType(prop.Owner, IP2BacnetLightOutputResource)
                ' This is a reference comparison, so only the resource's own
                ' DaliControlGearInstance property object qualifies; other properties of the same
                ' resource return False.
                If prop Is res.DaliControlGearInstance Then
                    Return True
                End If
            End If

            Return False
        End Function

#End Region

#Region "CustomizePropertyEditor"

        Public Overrides Sub CustomizePropertyEditor(prop As ObjectProperty, editor As Network.Win.PropertyEditor)
            ' Nothing is registered or added unless the base notification returns True.
            If MyBase.NotifyPropertyEditorCustomizing(prop, editor) Then
                ' TryCast lets editors whose owner is not a light output resource pass through
                ' without a link.
                Dim res As IP2BacnetLightOutputResource = TryCast(prop.Owner, IP2BacnetLightOutputResource)
                If res IsNot Nothing Then
                    'Register resource.
                    Me.RegisterResource(res)
                    If prop Is res.DaliControlGearInstance Then
                        Dim lnkSelect As New LinkLabel()
                        lnkSelect.AutoSize = True
                        lnkSelect.Cursor = Cursors.Hand
                        lnkSelect.Text = "Select control gear..."
                        lnkSelect.Font = New Font("Tahoma", 8.0F)
                        lnkSelect.LinkColor = Color.CornflowerBlue
                        lnkSelect.Enabled = True
                        ' The lambda captures this call's res, so each link selects gear for the
                        ' resource its editor shows.
                        AddHandler lnkSelect.Click, Sub(clickSender As Object, clickEvent As EventArgs)
                                                        Me.SelectControlGear(res)
                                                    End Sub
                        ' The link is shown beside the editor through ExtraControls rather than
                        ' replacing the editor.
                        editor.ExtraControls.Add(lnkSelect)
                    End If
                End If
            End If
        End Sub

#End Region

#Region "RegisterResource"

        ''' <summary>
        ''' A resource shown in several editors is held only once.
        ''' </summary>
        Private Sub RegisterResource(resource As IP2BacnetLightOutputResource)
            If Not m_RegisteredResources.Contains(resource) Then
                m_RegisteredResources.Add(resource)
            End If
        End Sub

#End Region

#Region "UnregisterResource"

        ''' <summary>
        ''' Unregistering a resource that was never registered does nothing.
        ''' </summary>
        Private Sub UnregisterResource(resource As IP2BacnetLightOutputResource)
            If m_RegisteredResources.Contains(resource) Then
                m_RegisteredResources.Remove(resource)
            End If
        End Sub

#End Region

#Region "SelectControlGear"

        Private Sub SelectControlGear(resource As IP2BacnetLightOutputResource)
            ' The DirectCast requires the tree manager to be an IPResourceConfigurationManager,
            ' otherwise InvalidCastException is thrown.
            Dim currentProject As Project = DirectCast(Me.DynamicUIControl.TreeManager, IPResourceConfigurationManager).Application.ProjectManager.Project
            Dim device = currentProject.DevicePlatform.Device
            ' The online check runs before any device read. Returning here leaves the property
            ' unchanged.
            If Not currentProject.DevicePlatform.DeviceIsOnline Then
                MessageBox.Show("This action can only be done when the device is online.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End If

#Region "Validate conditions"

            'Make sure the designated lighting module is onboard the configured device.
            Dim moduleResource As BacnetIPLightAndSunblindModuleResource = resource.GetModuleResource()
            ' This same module number is used for the module lookup, the control gear read and the
            ' discovery manager.
            Dim moduleNumber As Integer = resource.GetModuleNumber()
            Try
                Dim moduleName = moduleResource.ObjectName.Value
                Dim moduleNumberString = moduleNumber.ToString()
                Dim expectedModuleTypeName = moduleResource.ModuleIdentifier.DisplayName
                Dim existingModuleInfo As IP2LightAndSunblindDeviceModuleInfo = IP2LightAndSunblindDeviceModuleHelper.GetModuleInfoFromDevice(device, moduleNumber)

                ' Nothing means the device has no module at that number.
                If existingModuleInfo Is Nothing Then
                    MessageBox.Show($"The module {moduleName} ({moduleNumberString}) does not exists on {device.Name}." +
                                    $"{Environment.NewLine}{Environment.NewLine}Please send your project's configuration to the device and try again.",
                                    ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return
                End If

                'Make sure we have a light or a sunblind module.
                If Not BacnetIPLightAndSunblindResourceHelper.IsAddressableLightOutputType(existingModuleInfo.ModuleIdentifier) Then
                    ' The device has a module at that number, but its identifier is not an
                    ' addressable light output type.
                    MessageBox.Show($"The module {moduleName} ({moduleNumberString}) configured on {device.Name} is not of the expected {expectedModuleTypeName}." +
                                    $"{Environment.NewLine}{Environment.NewLine}Please send your project's configuration to the device and try again.",
                                    ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return
                End If
            Catch ex As Exception
                ' Any exception from the module checks is shown with its message and ends the
                ' selection without changes.
                MessageBox.Show("Unable to read the light and sunblind module configuration from the device. The following error occurred:" +
                             $"{Environment.NewLine}{Environment.NewLine}{ex.Message}",
                             ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End Try

#End Region

#Region "Read control gears from device"

            ' The collection starts empty and is filled by ReadFromDevice. A failure shows only
            ' the exception message and aborts.
            Dim ctlGears As IP2DaliControlGearInfoCollection = New IP2DaliControlGearInfoCollection()
            Try
                ctlGears.ReadFromDevice(device, moduleNumber)
            Catch ex As Exception
                MessageBox.Show(ex.Message, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End Try

#End Region

            Dim ctlGearDiscovery = New IP2DaliControlGearDiscoveryManager(device, moduleNumber)
            ' The Using block disposes the dialog once the selection is handled.
            Using form As New IP2DaliControlGearSelectionForm(ctlGearDiscovery)
                form.SelectableControlGears = ctlGears
                form.Project = currentProject
                ' The owner is the form hosting the dynamic UI, and ShowDialog makes the dialog
                ' modal to it.
                form.Owner = Me.DynamicUIControl.FindForm()

                ' Cancelling or any result other than OK leaves the resource's value untouched.
                If form.ShowDialog(form.Owner) <> Windows.Forms.DialogResult.OK Then
                    Return
                End If
                If form.SelectedObjects.Count = 0 Then
                    Return
                End If
                ' Only the first selected object is used. The DirectCast expects the dialog's
                ' selections to be IP2DaliControlGearInfo instances.
                Dim ctlGear As IP2DaliControlGearInfo = DirectCast(form.SelectedObjects(0), IP2DaliControlGearInfo)
                ' The gear's Key, not the gear object, is what gets stored in the resource
                ' property.
                resource.DaliControlGearInstance.Value = ctlGear.Key
            End Using
        End Sub

#End Region

    End Class
End Namespace
