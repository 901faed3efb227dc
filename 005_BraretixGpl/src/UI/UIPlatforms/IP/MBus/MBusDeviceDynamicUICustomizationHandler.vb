' Adds a "Select device..." link beside the addressing-mode editor of M-Bus device resources shown
' in a property-container dynamic UI, and marks duplicate primary or secondary addresses as custom
' errors on their editors. A resource is registered when CustomizePropertyEditor receives one of
' its properties. Registering hooks the value-change events of its primary address, secondary
' address and manufacturer ID, and each of these reruns the matching duplicate check over all
' registered resources. The control's EvaluateChildErrors event reruns both checks, and Dispose
' unhooks everything. The link reads the device list from the online device, shows a selection
' dialog and copies the chosen entry into the resource between BeginUpdate and EndUpdate.
Imports System.Windows.Forms

Imports Braretix.Gpl.Model.Configuration.IP.MBus
Imports Braretix.Gpl.Network.Data.MBus
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree
Imports Braretix.Gpl.UI.UIPlatforms.IP
Imports Braretix.Network.Win
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Shared.Linq.Extension
Imports Braretix.Shared.Properties

Namespace UI.UIPlatforms.IP.MBus
  Public Class MBusDeviceDynamicUICustomizationHandler
    Inherits DynamicUICustomizationHandler

    ''' <summary>
    ''' The duplicate checks walk these resources. Because the set makes registration idempotent,
    ''' each value-change handler is attached only once per resource.
    ''' </summary>
    Private m_RegisteredResources As New HashSet(Of MBusDeviceResource)

    ' One font shared by every "Select device..." link.
    Private Shared ReadOnly s_LinkFont As New Drawing.Font("Tahoma", 8)

    Public Overrides ReadOnly Property CustomizesPropertyEditors() As Boolean
      Get
        Return True
      End Get
    End Property

    Public Sub New(dynamicUIControl As PropertyContainerDynamicUI)
      MyBase.New(dynamicUIControl)
      ' Hooking here means both checks run whenever the control evaluates child errors, covering
      ' every resource registered by then.
      AddHandler dynamicUIControl.EvaluateChildErrors, AddressOf OnEvaluateChildErrors
    End Sub

    Public Overrides Sub Dispose()
      If False = IsDisposed Then
        RemoveHandler DynamicUIControl.EvaluateChildErrors, AddressOf OnEvaluateChildErrors

        ' ToList takes a copy because UnregisterResourceHandlers removes items from the set, and
        ' changing a HashSet while enumerating it throws InvalidOperationException.
        For Each res As MBusDeviceResource In m_RegisteredResources.ToList()
          UnregisterResourceHandlers(res)
        Next
      End If
      MyBase.Dispose()
    End Sub

    Private Sub OnEvaluateChildErrors(sender As Object, e As EventArgs)
      CheckPrimaryAddress()
      CheckSecondaryAddress()
    End Sub

    Private Sub CheckPrimaryAddress()
      For Each res As MBusDeviceResource In m_RegisteredResources
        ' A resource whose primary-address editor isn't found in the control is skipped silently.
        Dim editor As PropertyEditor = ObjectBindingHelper.FindPropertyEditorControl(DynamicUIControl, res.PrimaryAddress)
        If Nothing IsNot editor Then
          ' The error is cleared first so that an editor flagged earlier loses its message once
          ' the conflict is gone. The state is recomputed on each pass, not accumulated.
          editor.CustomError = String.Empty

          If True = res.IsPrimaryAddressAlreadyInUse() Then
            editor.CustomError = "Primary Address is already used by another device."
          End If
        End If
      Next
    End Sub

    Private Sub CheckSecondaryAddress()
      For Each res As MBusDeviceResource In m_RegisteredResources
        Dim editor As PropertyEditor = ObjectBindingHelper.FindPropertyEditorControl(DynamicUIControl, res.SecondaryAddress)
        If Nothing IsNot editor Then
          editor.CustomError = String.Empty

          If True = res.IsSecondaryAddressAlreadyInUse() Then
            ' Only the message wording depends on IsManufacturerIdSupported. The duplicate test
            ' itself is the same IsSecondaryAddressAlreadyInUse call in both cases.
            If True = res.IsManufacturerIdSupported Then
              editor.CustomError = "Secondary Address and Manufacturer ID is already used by another device."
            Else
              editor.CustomError = "Secondary Address is already used by another device."
            End If
          End If
        End If
      Next
    End Sub

    Public Overrides Function CanCustomizePropertyEditor(prop As ObjectProperty, editor As PropertyEditor) As Boolean
      ' Only the AddressingMode property of an M-Bus device resource is claimed. Every other
      ' property, including one with no owner, gets False.
      If prop.Owner IsNot Nothing AndAlso True = TypeOf prop.Owner Is MBusDeviceResource Then
        Dim res As MBusDeviceResource = prop.Owner

        If prop Is res.AddressingMode Then
          Return True
        End If
      End If

      Return False
    End Function

    Public Overrides Sub CustomizePropertyEditor(prop As ObjectProperty, editor As PropertyEditor)
      ' The base notification's result gates all of this work, so nothing is registered or added
      ' when it returns False.
      If True = NotifyPropertyEditorCustomizing(prop, editor) Then
        Dim res As MBusDeviceResource = TryCast(prop.Owner, MBusDeviceResource)

        If Nothing IsNot res Then
          ' Registration runs before the AddressingMode test, so any property of the resource that
          ' reaches this point hooks the resource's events. The set prevents a second hook.
          RegisterResourceHandlers(res)

          If prop Is res.AddressingMode Then
            Dim lnklbl As New LinkLabel
            lnklbl.AutoSize = True
            lnklbl.Cursor = Cursors.Hand
            lnklbl.Text = "Select device..."
            lnklbl.Font = s_LinkFont
            lnklbl.LinkColor = Drawing.Color.CornflowerBlue
            lnklbl.Enabled = True

            ' The lambda captures res, so each link opens the selection for its own resource. The
            ' handler is never removed and lives as long as the label.
            AddHandler lnklbl.Click, Sub(clickSender As Object, clickEvent As EventArgs)
                                       Me.SelectDevice(res)
                                     End Sub

            editor.ExtraControls.Add(lnklbl)
          End If
        End If
      End If
    End Sub

    Private Sub RegisterResourceHandlers(resource As MBusDeviceResource)
      If False = m_RegisteredResources.Contains(resource) Then
        m_RegisteredResources.Add(resource)

        AddHandler resource.PrimaryAddress.ValueChanged, AddressOf OnPrimaryAddressChanged
        AddHandler resource.SecondaryAddress.ValueChanged, AddressOf OnSecondaryAddressChanged
        AddHandler resource.ManufacturerId.ValueChanged, AddressOf OnManufacturerIdChanged
      End If
    End Sub

    Private Sub UnregisterResourceHandlers(resource As MBusDeviceResource)
      If True = m_RegisteredResources.Contains(resource) Then
        m_RegisteredResources.Remove(resource)

        RemoveHandler resource.PrimaryAddress.ValueChanged, AddressOf OnPrimaryAddressChanged
        RemoveHandler resource.SecondaryAddress.ValueChanged, AddressOf OnSecondaryAddressChanged
        RemoveHandler resource.ManufacturerId.ValueChanged, AddressOf OnManufacturerIdChanged
      End If
    End Sub

    Private Sub OnPrimaryAddressChanged(sender As Object, e As Braretix.Shared.Properties.PropertyValueChangedEventArgs)
      ' These handlers are shared by all registered resources, so each one confirms that the root
      ' event's property really is its resource's PrimaryAddress and that the value actually
      ' changed before rechecking every resource.
      If e.RootEvent.Property.Owner IsNot Nothing AndAlso True = TypeOf e.RootEvent.Property.Owner Is MBusDeviceResource Then
        If e.RootEvent.Property Is CType(e.RootEvent.Property.Owner, MBusDeviceResource).PrimaryAddress AndAlso True = e.RootEvent.ValueChanged Then
          CheckPrimaryAddress()
        End If
      End If
    End Sub

    Private Sub OnSecondaryAddressChanged(sender As Object, e As Braretix.Shared.Properties.PropertyValueChangedEventArgs)
      If e.RootEvent.Property.Owner IsNot Nothing AndAlso True = TypeOf e.RootEvent.Property.Owner Is MBusDeviceResource Then
        If e.RootEvent.Property Is CType(e.RootEvent.Property.Owner, MBusDeviceResource).SecondaryAddress AndAlso True = e.RootEvent.ValueChanged Then
          CheckSecondaryAddress()
        End If
      End If
    End Sub

    Private Sub OnManufacturerIdChanged(sender As Object, e As Braretix.Shared.Properties.PropertyValueChangedEventArgs)
      If e.RootEvent.Property.Owner IsNot Nothing AndAlso True = TypeOf e.RootEvent.Property.Owner Is MBusDeviceResource Then
        If e.RootEvent.Property Is CType(e.RootEvent.Property.Owner, MBusDeviceResource).ManufacturerId AndAlso True = e.RootEvent.ValueChanged Then
          CheckSecondaryAddress()
          ' A manufacturer ID change reruns the secondary-address check, then asks the control to
          ' rebuild its UI asynchronously.
          DynamicUIControl.BuildUIAsync()
        End If
      End If
    End Sub

    Private Sub SelectDevice(resource As MBusDeviceResource)
      ' The project is reached by casting TreeManager to IPResourceConfigurationManager. With any
      ' other manager type the cast throws InvalidCastException.
      Dim project As Model.Project = CType(DynamicUIControl.TreeManager, IPResourceConfigurationManager).Application.ProjectManager.Project

      ' This guard comes before any device access, because both the list read and the discovery
      ' manager below talk to the live device.
      If False = project.DevicePlatform.DeviceIsOnline Then
        MessageBox.Show("This action can only be done when the device is online.", [Shared].Runtime.ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Return
      End If

      Dim devs As MBusDeviceInfoCollection = Model.Platforms.Platform.CreateSurrogateInstance(Of MBusDeviceInfoCollection)(project.DevicePlatform)
      Try
        ' Any exception while reading the list is shown in a message box and cancels the
        ' selection, leaving the resource untouched.
        devs.ReadFromDevice(project.DevicePlatform.Device)
      Catch ex As Exception
        MessageBox.Show(ex.Message, [Shared].Runtime.ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Return
      End Try

      ' The discovery manager comes from the resource's own platform and device, while the
      ' selectable list above was read through the project's platform.
      Dim sld As MBusDiscoveryManager = Model.Platforms.Platform.CreateSurrogateInstance(Of MBusDiscoveryManager)(resource.DevicePlatform, resource.DevicePlatform.Device)
      Using mbusDevSelectionDlg As New MBusDeviceSelectionForm(sld)
        mbusDevSelectionDlg.SelectableDevices = devs
        mbusDevSelectionDlg.Project = project
        mbusDevSelectionDlg.Owner = DynamicUIControl.FindForm()
        ' Cancel, or any result other than OK, returns without changing the resource.
        If DialogResult.OK <> mbusDevSelectionDlg.ShowDialog(mbusDevSelectionDlg.Owner) Then
          Return
        End If

        'on prend seulement le premier car on n'edite qu'une seule ressource, donc meme si plusieurs objets sont selectionnés
        If 0 = mbusDevSelectionDlg.SelectedObjects.Count Then
          Return
        End If

        Dim di As MBusDeviceInfo = mbusDevSelectionDlg.SelectedObjects(0)

        Try
          ' Because EndUpdate sits in Finally, it runs even if the copy throws, so the resource is
          ' never left in update mode.
          resource.BeginUpdate()

          CopyInfoToResource(di, resource)
        Finally
          resource.EndUpdate()
        End Try
      End Using
    End Sub

    ''' <summary>
    ''' This is an overridable hook, so a subclass can change what is copied from the selected
    ''' device. By default it delegates to MBusDeviceHelper.
    ''' </summary>
    Protected Overridable Sub CopyInfoToResource(deviceInfo As MBusDeviceInfo, deviceResource As MBusDeviceResource)
      MBusDeviceHelper.CopyInfoToResource(deviceInfo, deviceResource)
    End Sub

  End Class
End Namespace
