' Adds custom buttons to the property editors of network value view models: a refresh button
' beside the device object editor, and a "..." browse button beside the device path editor, which
' is turned into a label. Each customized editor is stored with its view model in a dictionary.
' The visibility handler uses that dictionary to find the view model, and Dispose uses it to
' detach the handlers. When the access type changes, the browse button's enabled state is worked
' out again on the UI thread. Browsing opens a device selection dialog and writes the chosen
' device's path into DevicePath.
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.Configuration.Bacnet.ViewModel
Imports Braretix.Gpl.Model.Extensions
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Bacnet.Services
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Extensions
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Validation
Imports Braretix.Network.Win
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Gpl.Model.Configuration.Bacnet.ViewModel.Converters
Imports Infragistics.Win
Imports Infragistics.Win.Misc

Imports System.ComponentModel

Namespace UIPlatforms.Bacnet.Configuration.ViewModel
    ''' <summary>
    ''' Implements a dynamic UI customization handler for <see cref="BacnetNetworkValueResourceViewModel" /> objects.
    ''' </summary>
    Public Class BacnetDynamicUINetworkValueConfigCustomizationHandler
        Inherits DynamicUICustomizationHandler

#Region " Private Fields "
        ''' <summary>
        ''' Maps each customized editor to the view model that owns its property.
        ''' CustomizePropertyEditor fills it, OnEditorVisibleChanged reads it, and Dispose empties
        ''' it. Dictionary.Add throws if the same editor is customized twice.
        ''' </summary>
        Private m_CustomizedEditorInfos As Dictionary(Of PropertyEditor, BacnetNetworkValueResourceViewModel) = _
            New Dictionary(Of PropertyEditor, BacnetNetworkValueResourceViewModel)()

        Private ReadOnly Property CustomizedEditorReference As Dictionary(Of PropertyEditor, BacnetNetworkValueResourceViewModel)
            Get
                Return m_CustomizedEditorInfos
            End Get
        End Property
#End Region

#Region " Methods "
#Region " Public Methods "
        ''' <summary>
        ''' Gets the <see cref="DynamicUICustomizationHandler.CustomizesPropertyEditors" /> property.
        ''' </summary>
        Public Overrides ReadOnly Property CustomizesPropertyEditors As Boolean
            Get
                Return True
            End Get
        End Property
#End Region

#Region " Constructors "
        ''' <summary>
        ''' Instantiates a new instance of the <see cref="BacnetDynamicUINetworkValueConfigCustomizationHandler" /> class.
        ''' </summary>
        ''' <param name="dynamicUIControl"></param>
        Public Sub New(dynamicUIControl As PropertyContainerDynamicUI)
            MyBase.New(dynamicUIControl)
        End Sub
#End Region

#Region " Destructors "
        ''' <summary>
        ''' Disposes the instance of the class.
        ''' </summary>
        Public Overrides Sub Dispose()
            ' The IsDisposed guard makes a second Dispose call do nothing, so handlers are not
            ' removed again and the base is not disposed twice.
            If Not IsDisposed Then
                ' Both handlers are removed for every pair, although each editor only had one of
                ' them added.
                For Each kvp As KeyValuePair(Of PropertyEditor, BacnetNetworkValueResourceViewModel) In CustomizedEditorReference
                    UnregisterEditorCustomizationHandlers(kvp.Key, kvp.Value)
                Next

                ' The dictionary is cleared only after the loop, because changing a Dictionary
                ' while enumerating it throws.
                CustomizedEditorReference.Clear()

                MyBase.Dispose()
            End If
        End Sub

        ''' <summary>
        ''' AddressOf on the same method gives an equal delegate, so these calls remove exactly the
        ''' handlers that CustomizePropertyEditor attached.
        ''' </summary>
        Private Sub UnregisterEditorCustomizationHandlers(editor As PropertyEditor, viewModel As BacnetNetworkValueResourceViewModel)
            RemoveHandler viewModel.AccessType.ValueChanged, AddressOf OnViewModelAccessTypeChanged
            RemoveHandler editor.VisibleChanged, AddressOf OnEditorVisibleChanged
        End Sub
#End Region

#Region " Private Methods "
        ''' <summary>
        ''' Only the DevicePath and DeviceObject properties of a network value view model qualify,
        ''' and they are compared by reference. Any other property, or any other owner type, returns
        ''' False.
        ''' </summary>
        Public Overrides Function CanCustomizePropertyEditor(prop As ObjectProperty, editor As PropertyEditor) As Boolean
            ' This handles the provision of custom property editors for device objects.
            Dim bindingOwner As BacnetNetworkValueResourceViewModel = TryCast(prop.Owner, BacnetNetworkValueResourceViewModel)

            If Not bindingOwner Is Nothing AndAlso (
                prop Is bindingOwner.DevicePath OrElse
                prop Is bindingOwner.DeviceObject) Then
                Return True
            End If

            Return False
        End Function

        Public Overrides Sub CustomizePropertyEditor(prop As ObjectProperty, editor As PropertyEditor)
            ' Customization only goes ahead when the base notification returns True.
            If Me.NotifyPropertyEditorCustomizing(prop, editor) Then
                ' This handles the provision of custom property editors for device objects.
                Dim bindingOwner As BacnetNetworkValueResourceViewModel = TryCast(prop.Owner, BacnetNetworkValueResourceViewModel)
                If Not bindingOwner Is Nothing Then
                    ' Each accepted editor gets one flat button. Using the button's default height
                    ' for both width and height keeps it square.
                    Dim extraButton As New UltraButton()
                    extraButton.ShowFocusRect = False
                    extraButton.ButtonStyle = UIElementButtonStyle.Flat
                    extraButton.Size = New Size(extraButton.Height, extraButton.Height)

                    ' Select Case True runs the first Case whose reference test holds. Case Else
                    ' returns before the button is added, so that button is simply dropped.
                    Select Case True
                        Case prop Is bindingOwner.DeviceObject
                            extraButton.Appearance.Image = GplApplication.GetResourceImage("RepeatHS")
                            ' The Tag marks the button's action, so OnViewModelAccessTypeChanged
                            ' can later pick out the browse button from the editor's extra
                            ' controls.
                            extraButton.Tag = ExtraControlAction.RefreshDeviceObjects
                            ' The click lambda reads prop.Owner when it runs instead of using the
                            ' bindingOwner local.
                            AddHandler extraButton.Click, Sub(clickSender As Object, clickEvent As EventArgs)
                                                              RefreshDeviceObjects(CType(prop.Owner, BacnetNetworkValueResourceViewModel))
                                                          End Sub

                            ' Only the device object editor gets the visibility hook, which loads
                            ' device objects when the editor is shown.
                            AddHandler editor.VisibleChanged, AddressOf OnEditorVisibleChanged

                            Me.CustomizedEditorReference.Add(editor, bindingOwner)

                        Case prop Is bindingOwner.DevicePath
                            ' In label mode the path can only be changed through the browse
                            ' dialog.
                            editor.DisplayMode = PropertyEditorDisplayMode.Label
                            extraButton.Text = "..."
                            extraButton.Tag = ExtraControlAction.BrowseDevice
                            ' The starting enabled state comes from the current access type. After
                            ' that, the ValueChanged handler attached below keeps it up to date.
                            extraButton.Enabled = Me.GetBrowseDeviceButtonEnabledState(bindingOwner)

                            AddHandler extraButton.Click, Sub(clickSender As Object, clickEvent As EventArgs)
                                                              BrowseDevice(CType(prop.Owner, BacnetNetworkValueResourceViewModel))
                                                          End Sub

                            AddHandler bindingOwner.AccessType.ValueChanged, AddressOf OnViewModelAccessTypeChanged

                            Me.CustomizedEditorReference.Add(editor, bindingOwner)

                        Case Else
                            Return
                    End Select

                    editor.ExtraControls.Add(extraButton)

                    If TypeOf editor Is TextPropertyEditor Then
                        CType(editor, TextPropertyEditor).EditingControlWidth = 300

                        editor.BoundProperty = editor.BoundProperty
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' The browse button is enabled unless the access type is ReceiveBroadcastCOV or
        ''' SendLocalBroadcastCOV. For example, SendLocalBroadcastCOV gives False and any other
        ''' access type gives True.
        ''' </summary>
        Private Function GetBrowseDeviceButtonEnabledState(viewModel As BacnetNetworkValueResourceViewModel) As Boolean
            Return Not {
                ExternalPointAccessType.ReceiveBroadcastCOV,
                ExternalPointAccessType.SendLocalBroadcastCOV}.Contains(viewModel.AccessType.Value)
        End Function

        ''' <summary>
        ''' Acts only when a customized editor becomes visible and is still bound to the
        ''' DeviceObject property of its stored view model. Editors that are being hidden, or whose
        ''' binding now points elsewhere, are ignored.
        ''' </summary>
        Private Sub OnEditorVisibleChanged(sender As Object, e As EventArgs)
            If TypeOf sender Is PropertyEditor Then
                Dim editor As PropertyEditor = CType(sender, PropertyEditor)

                Dim viewModel As BacnetNetworkValueResourceViewModel = Nothing

                If Me.CustomizedEditorReference.TryGetValue(editor, viewModel) AndAlso
                    Object.ReferenceEquals(editor.BoundProperty, viewModel.DeviceObject) AndAlso
                    editor.Visible Then
                    ' If the editor is an edit box and is about to become visible but there
                    ' are no items available in the dropdown list, force refreshing them.
                    viewModel.LoadDeviceObjects()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Updates the enabled state of the browse device button when the access type has changed.
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        Private Sub OnViewModelAccessTypeChanged(sender As Object, e As PropertyValueChangedEventArgs)
            ' The guard ignores events that arrive after disposal, including calls reposted by
            ' BeginInvoke.
            If Not IsDisposed Then
                ' ValueChanged may be raised off the UI thread. BeginInvoke reposts the call to
                ' the control's thread without waiting and passes sender and e as the argument
                ' array. On that second pass InvokeRequired is False, so the Else branch runs.
                If Me.DynamicUIControl.InvokeRequired Then
                    Me.DynamicUIControl.BeginInvoke(Sub(s1 As Object, e1 As Object)
                                                        OnViewModelAccessTypeChanged(s1, CType(e1, PropertyValueChangedEventArgs))
                                                    End Sub, {sender, e})
                Else
                    Dim bindingOwner As BacnetNetworkValueResourceViewModel = TryCast(e.Property.Owner, BacnetNetworkValueResourceViewModel)

                    If Not bindingOwner Is Nothing Then
                        ' The editor is found through the DevicePath property, not through the
                        ' dictionary, so the update reaches whichever editor currently shows that
                        ' property.
                        Dim editor As PropertyEditor = ObjectBindingHelper.FindPropertyEditorControl(Me.DynamicUIControl, bindingOwner.DevicePath)

                        If Not editor Is Nothing Then
                            ' The browse button is picked out by its Tag. If no extra control
                            ' carries that tag, FirstOrDefault returns Nothing and nothing
                            ' changes.
                            Dim browseButton As UltraButton = CType(editor.ExtraControls.FirstOrDefault(Function(extraControl) extraControl.Tag = ExtraControlAction.BrowseDevice), UltraButton)

                            If Not browseButton Is Nothing Then
                                browseButton.Enabled = Me.GetBrowseDeviceButtonEnabledState(bindingOwner)
                            End If
                        End If
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' The dialog opens with the network device preselected whose BACnet DeviceInstance equals
        ''' DeviceID. If the device has no owning network, an error box is shown and the method
        ''' returns. Using disposes the dialog on every path.
        ''' </summary>
        Private Sub BrowseDevice(resource As BacnetNetworkValueResourceViewModel)
            Using selectedDevice As New DatabaseDeviceSelection()
                selectedDevice.Application = CType(Me.DynamicUIControl.TreeManager, DisplayableResourceManager).Application
                Dim currentDevice As IDevice = Nothing
                Dim network As INetwork = resource.ModelResource.DevicePlatform.Device.GetOwnerOfType(Of INetwork)()
                If network Is Nothing Then
                    MessageBox.Show("No network found.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return
                End If
                currentDevice = network.FindFirstObject(Of IDevice)(Function(dev) dev.GetService(Of IBacnetService)()?.DeviceInstance = resource.DeviceID.Value)

                selectedDevice.SelectedDevice = currentDevice
                ' The path is written only when the dialog returns OK. The Finally block restores
                ' the cursor even if setting the path throws.
                If selectedDevice.ShowDialog() = DialogResult.OK Then
                    ' Set the cursor to WaitCursor here since the accelerated PropertyChanged event handling
                    ' in the editor will cause the UI to appear busy while we access the BACnet devices.
                    Me.DynamicUIControl.Cursor = Cursors.WaitCursor
                    Try
                        resource.DevicePath.Value = selectedDevice.SelectedDevice.Path
                    Finally
                        Me.DynamicUIControl.Cursor = Cursors.Default
                    End Try
                End If
            End Using
        End Sub

        ''' <summary>
        ''' Shows a wait cursor while the view model reloads its device objects, and restores it in
        ''' Finally even if the refresh throws.
        ''' </summary>
        Private Sub RefreshDeviceObjects(resource As BacnetNetworkValueResourceViewModel)
            ' Set the cursor to WaitCursor here since the accelerated PropertyChanged event handling
            ' in the editor will cause the UI to appear busy while we access the BACnet devices.
            Me.DynamicUIControl.Cursor = Cursors.WaitCursor
            Try
                resource.RefreshDeviceObjects()
            Finally
                Me.DynamicUIControl.Cursor = Cursors.Default
            End Try
        End Sub
#End Region

#Region " Internal Enumerations "
        ''' <summary>
        ''' These values are stored in the button Tag to identify what each extra button does.
        ''' </summary>
        Private Enum ExtraControlAction
            BrowseDevice
            RefreshDeviceObjects
        End Enum
#End Region
#End Region
    End Class

End Namespace
