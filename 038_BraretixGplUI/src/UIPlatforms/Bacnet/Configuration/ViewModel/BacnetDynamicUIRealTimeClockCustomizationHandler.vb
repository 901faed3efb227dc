' Adds controls to two kinds of property editors. A device resource's DateTime editor gets "Read
' Device Time" and "Synchronize" buttons. A recipient's DeviceInstance editor gets a "Select
' device..." link, offered only when the recipient's device has an owning network. Reading
' refreshes the device object's local date and time and writes them to DateTime as one display
' string. Synchronizing first copies the selected time zone's bias and name into the model
' resource and saves them, then asks the BACnet service to synchronize and reads the time back.
' Selecting a device opens a dialog and writes the chosen device's instance number back into the
' property.
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.Configuration.Bacnet.ViewModel
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree
Imports Braretix.Network.Win
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Bacnet.Services
Imports Braretix.Shared
Imports Braretix.Shared.Properties

Namespace UIPlatforms.Bacnet.Configuration.ViewModel
    Public Class BacnetDynamicUIRealTimeClockCustomizationHandler
        Inherits DynamicUICustomizationHandler

#Region " Private Fields "
        ''' <summary>
        ''' These fields hold only the buttons made by the latest CustomizeDeviceResource call; each
        ''' call replaces them.
        ''' </summary>
        Private m_ReadButton As Button
        Private m_SyncButton As Button
#End Region

#Region " Public Properties "
        Public Overrides ReadOnly Property CustomizesPropertyEditors As Boolean
            Get
                Return True
            End Get
        End Property
#End Region

#Region " Constructors "
        ''' <summary>
        ''' Default constructor.
        ''' </summary>
        ''' <param name="dynamicUIControl">the UI control</param>
        Public Sub New(dynamicUIControl As PropertyContainerDynamicUI)
            MyBase.New(dynamicUIControl)
        End Sub
#End Region

#Region " Public Methods "
        ''' <inheritdoc />
        Public Overrides Function CanCustomizePropertyEditor(prop As ObjectProperty, editor As PropertyEditor) As Boolean
            ' For device resources only DateTime qualifies. For recipients only DeviceInstance
            ' qualifies, and only when an owning network exists, since SelectDevice searches that
            ' network.
            If TypeOf prop.Owner Is BacnetDeviceResourceViewModel Then
                Return prop Is CType(prop.Owner, BacnetDeviceResourceViewModel).DateTime
            ElseIf TypeOf prop.Owner Is BacnetRecipientViewModel AndAlso prop Is CType(prop.Owner, BacnetRecipientViewModel).DeviceInstance Then
                Return CType(prop.Owner, BacnetRecipientViewModel).Resource.DevicePlatform.Device.GetOwnerOfType(Of INetwork)() IsNot Nothing
            Else
                Return False
            End If
        End Function

        ''' <inheritdoc />
        Public Overrides Sub CustomizePropertyEditor(prop As ObjectProperty, editor As PropertyEditor)
            ' Dispatches on the owner type checked the same way as in CanCustomizePropertyEditor.
            ' Other owners get no controls.
            If Me.NotifyPropertyEditorCustomizing(prop, editor) Then
                If TypeOf prop.Owner Is BacnetDeviceResourceViewModel Then
                    CustomizeDeviceResource(prop, editor)
                ElseIf TypeOf prop.Owner Is BacnetRecipientViewModel Then
                    CustomizeRecipient(prop, editor)
                End If
            End If
        End Sub

        Private Sub CustomizeRecipient(prop As ObjectProperty, editor As PropertyEditor)
            Dim selectDeviceLink As New LinkLabel()

            selectDeviceLink.AutoSize = True
            selectDeviceLink.Cursor = Cursors.Hand
            selectDeviceLink.Text = "Select device..."
            selectDeviceLink.Font = New Drawing.Font("Tahoma", 8)
            selectDeviceLink.LinkColor = Color.CornflowerBlue
            selectDeviceLink.Enabled = True

            ' A recipient link reports its errors to the recipient editor whose link was clicked.
            AddHandler selectDeviceLink.Click, Sub(clickSender As Object, clickEvent As EventArgs)
                SelectDevice(prop, editor)
            End Sub

            editor.ExtraControls.Add(selectDeviceLink)
        End Sub

        ''' <summary>
        ''' Preselection looks for the network device whose BACnet instance equals the property's
        ''' value, skipping devices without a BACnet service. With no network or no match, the
        ''' dialog opens with nothing selected.
        ''' </summary>
        Private Sub SelectDevice(prop As ObjectProperty, editor As PropertyEditor)
            Dim deviceInstance As IDevice = Nothing
            Dim network As INetwork = CType(prop.Owner, BacnetRecipientViewModel).Resource.DevicePlatform.Device.GetOwnerOfType(Of INetwork)()
            If Not network Is Nothing Then
                deviceInstance = network.FindFirstObject(Of IDevice)(Function(dev)
                                                                         Dim bacnetService As IBacnetService = dev.GetService(Of IBacnetService)()
                                                                         Return If(bacnetService Is Nothing, False, bacnetService.DeviceInstance = prop.Value)
                                                                     End Function)
            End If
            Using selectedDevice As New DatabaseDeviceSelection()
                ' CType throws InvalidCastException if the tree manager is not a
                ' BacnetResourceConfigurationTreeManager.
                selectedDevice.Application = CType(Me.DynamicUIControl.TreeManager, BacnetResourceConfigurationTreeManager).Application
                selectedDevice.SelectedDevice = deviceInstance
                If selectedDevice.ShowDialog() = DialogResult.OK Then
                    Dim Instance As Integer = selectedDevice.SelectedDevice.GetService(Of IBacnetService).DeviceInstance
                    ' Only positive instances are accepted. For example, 0 leaves the property
                    ' unchanged and sets the error "Invalid device instance (0)", while a valid
                    ' choice clears any earlier error.
                    If Instance > 0 Then
                        prop.Value = Instance
                        editor.CustomError = String.Empty
                    Else
                        editor.CustomError = String.Format("Invalid device instance ({0})", Instance)
                    End If
                End If
            End Using
        End Sub


        Private Sub CustomizeDeviceResource(prop As ObjectProperty, editor As PropertyEditor)
            Dim resource As BacnetDeviceResourceViewModel = CType(prop.Owner, BacnetDeviceResourceViewModel)

            m_ReadButton = New Button()
            m_ReadButton.Text = "Read Device Time"
            ' The 120-pixel width, like the 90-pixel width for the sync button, is scaled by the
            ' editor's helper, while the height stays at the button's default.
            m_ReadButton.Size = editor.ScalingHelper.ScaleSize(New Size(120, m_ReadButton.Size.Height))
            m_ReadButton.UseVisualStyleBackColor = True
            AddHandler m_ReadButton.Click, Sub(clickSender As Object, clickEvent As EventArgs)
                                               ReadDeviceTime(resource)
                                           End Sub

            m_SyncButton = New Button()
            m_SyncButton.Text = "Synchronize"
            m_SyncButton.Size = editor.ScalingHelper.ScaleSize(New Size(90, m_SyncButton.Size.Height))
            m_SyncButton.UseVisualStyleBackColor = True
            AddHandler m_SyncButton.Click, Sub(clickSender As Object, clickEvent As EventArgs)
                                               Synchronize(resource)
                                           End Sub

            editor.ExtraControls.Add(m_ReadButton)
            editor.ExtraControls.Add(m_SyncButton)
        End Sub
#End Region

#Region " Private Methods "
        ''' <summary>
        ''' RefreshValue is called on both properties before LocalDate and LocalTime are read. The
        ''' result joins the long date and long time, as formatted for the current culture, with a
        ''' single space.
        ''' </summary>
        Private Sub ReadDeviceTime(resource As BacnetDeviceResourceViewModel)
            Dim bacnetService As IBacnetService = resource.ModelResource.DevicePlatform.Device.GetService(Of IBacnetService)
            bacnetService.DeviceObject.LocalDateProperty.RefreshValue()
            bacnetService.DeviceObject.LocalTimeProperty.RefreshValue()
            Dim localDate As Date = bacnetService.DeviceObject.LocalDate.ToSystemDate()
            Dim localTime As Date = bacnetService.DeviceObject.LocalTime.ToSystemDate()
            resource.DateTime.Value = localDate.ToLongDateString() + " " + localTime.ToLongTimeString()
        End Sub

        ''' <summary>
        ''' The order matters. The time zone values are written and saved to the model, then the
        ''' resource's UTC offset property is updated, then the device is synchronized, and finally
        ''' the time is read back so the editor shows the outcome.
        ''' </summary>
        Private Sub Synchronize(viewResource As BacnetDeviceResourceViewModel)
            WriteUtcOffsetFromTimezone(viewResource)
            Dim resource As BacnetRealTimeClockResource = CType(viewResource.ModelResource, BacnetRealTimeClockResource)
            resource.UtcOffset.Save()
            resource.TimeZoneName.Save()
            resource.UpdateUtcOffsetPropertyFromResource()
            resource.DevicePlatform.Device.GetService(Of IBacnetService)().SynchronizeDateTime(True)
            ReadDeviceTime(viewResource)
        End Sub

        Private Sub WriteUtcOffsetFromTimezone(resource As BacnetDeviceResourceViewModel)
            ' TimeZoneIndex is used as a position in the list from GetTimeZones. That entry's Bias
            ' becomes UtcOffset and its StandardName becomes TimeZoneName.
            Dim tz As Tools.TimeZoneInfo = Tools.TimeZoneInfo.GetTimeZones()(resource.TimeZoneIndex.Value)
            CType(resource.ModelResource, BacnetRealTimeClockResource).UtcOffset.Value = tz.Bias
            CType(resource.ModelResource, BacnetRealTimeClockResource).TimeZoneName.Value = tz.StandardName
        End Sub
#End Region
    End Class
End Namespace
