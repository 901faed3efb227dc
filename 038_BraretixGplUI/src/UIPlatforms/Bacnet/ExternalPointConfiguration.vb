' Edits a BACnet external point resource, which binds a point to an object and property on a
' BACnet device either chosen from the device database or typed in by hand. LoadUI picks the
' loader from the binding type. The database path looks up the device by the resource's DeviceID
' and fills the object list from that device's BACnet service. The custom path splits the 32-bit
' ObjectID into a type (upper 10 bits) and an instance (lower 22 bits) for two editors. Control
' edits write back into the resource, and OnResourcePropertyChanged refreshes dependent editors
' and calls UpdateFieldsVisibility. The shared m_ManualChange flag stops handlers from writing to
' the resource while code itself is setting controls.
Imports Braretix.Shared.Runtime
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Services
Imports Braretix.Network.Data.Bacnet.Services
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Network.Data.Bacnet.Asn
Imports System.Reflection
Imports Braretix.Shared.Tools
Imports Braretix.Network.Win
Imports Braretix.Win.Controls

Namespace UIPlatforms.Bacnet
''' <summary>
''' Configuration page for a BacnetExternalPointResource. The AddingEnumMember handlers below filter
''' which property, data type and access type choices the editors offer.
''' </summary>
Public Class ExternalPointConfiguration
    Inherits BacnetResourceConfiguration

#Region "Fields"
    ''' <summary>
    ''' Database device whose BACnet DeviceInstance matched the resource's DeviceID at load, or the
    ''' device picked in the browse dialog; Nothing when no device matches.
    ''' </summary>
    Private m_SelectedDatabaseDevice As IDevice
    ''' <summary>
    ''' Object in the selected device whose identifier matches the resource's ObjectID; cleared when
    ''' the object is not in the filtered combo list.
    ''' </summary>
    Private m_SelectedDatabaseObject As StandardBacnetObject
    Private m_SelectedDatabaseProperty As BacnetProperty
    ''' <summary>
    ''' Re-entrancy guard: while True, the selection handlers return at once, and the
    ''' UseCurrentDevice case of OnResourcePropertyChanged does not push the device instance back
    ''' into DeviceID.
    ''' </summary>
    Private m_ManualChange As Boolean
    Private m_IsNetworkPointReader As Boolean
#End Region

#Region " Initialization "

    Private Sub ExternalPointConfiguration_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' Initialize help provider
        Me.HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath()

        ' No need to display the OK, Cancel buttons
        Me.Height -= 55

        ' Builds the editors only after the height change, so the binding-dependent panels are
        ' laid out in the reduced form.
        LoadUI()
    End Sub

    ''' <summary>
    ''' Reloads every binding-dependent field; it runs at load and again whenever BindingType
    ''' changes.
    ''' </summary>
    Private Sub LoadUI()
        LayoutLogic.SuspendLayout(FlowLayoutPanel1)
        ' An Unassigned binding matches neither case, so neither loader runs and only the
        ' access-type default below applies.
        Select Case DirectCast(Me.Resource, BacnetExternalPointResource).BindingType.Value
            Case ExternalPointBindingType.DatabaseDevice
                LoadDatabaseFields()
            Case ExternalPointBindingType.Custom
                LoadCustomFields()
        End Select

        Dim ext As BacnetExternalPointResource = DirectCast(Me.Resource, BacnetExternalPointResource)

        ' The service must suit the mode: Read is only valid for a reader, so a writer holding
        ' Read becomes WriteProperty. The Automatic branch below runs only when that
        ' correction was not applied.
        If ext.NetworkPointMode.Value <> ExternalPointMode.Reader _
            AndAlso DirectCast(Me.Resource, BacnetExternalPointResource).AccessType.Value = ExternalPointAccessType.ReadProperty Then
            DirectCast(Me.Resource, BacnetExternalPointResource).AccessType.Value = ExternalPointAccessType.WriteProperty

        ElseIf ext.BindingType.Value = ExternalPointBindingType.Unassigned Then

            ' With an Unassigned binding the access type is reset on each load: a reader gets
            ' ConfirmedCOVSubscription and any other mode gets WriteProperty.
            If ext.NetworkPointMode.Value = ExternalPointMode.Reader Then
                ext.AccessType.Value = ExternalPointAccessType.ConfirmedCOVSubscription
            Else
                ext.AccessType.Value = ExternalPointAccessType.WriteProperty
            End If
        End If

        ' Runs while layout is suspended, so the panel is laid out once for all visibility
        ' changes.
        UpdateFieldsVisibility()

        LayoutLogic.ResumeLayout(FlowLayoutPanel1)

        ' Use the customizable property manager for the RepeatHS image because its image was modified
        If CustomizablePropertyManager.Exists(MyBase.GetType, "RepeatHS") Then
            Me.btnRefreshObjects.Image = CType(CustomizablePropertyManager.GetPropertyValue(MyBase.GetType, "RepeatHS"), Image)
        End If
    End Sub

    ''' <summary>
    ''' Fills the custom editors from the 32-bit ObjectID. For example, type 2 with instance 5 is
    ''' stored as (2 &lt;&lt; 22) Or 5 = 8388613.
    ''' </summary>
    Private Sub LoadCustomFields()
        Dim extPointResource As BacnetExternalPointResource = DirectCast(Me.Resource, BacnetExternalPointResource)

        ' The oject type (10 MSB) in the ObjectID must be separated from the instance (22 LSB)
        Dim objIdentifierValue As Double = extPointResource.ObjectID.Value

        Me.cboObjectType.DisplayMember = "Value"
        Me.cboObjectType.Items.Clear()

        ' Keys are the numeric ObjectType values and values are their descriptions; DisplayMember
        ' "Value" makes the combo show the description text.
        Dim objectTypes As Dictionary(Of Long, String) = EnumTools.GetEnumMembersUsingDescription(GetType(ObjectType))

        ' It's possible that the loaded ObjectType is defined using a vendor type
        ' (not part of the standard list). We must make sure we add the current type
        ' in the list so that we can display it!
        Dim existingObjType As New KeyValuePair(Of Long, String)
        Dim objectTypeFound As Boolean
        For Each pair As KeyValuePair(Of Long, String) In objectTypes
            Me.cboObjectType.Items.Add(pair)
            ' Shifting right by 22 drops the instance bits. For 8388613 this gives 2, so the pair
            ' with key 2 becomes the selection.
            If pair.Key = CLng(objIdentifierValue) >> 22 Then
                existingObjType = pair
                objectTypeFound = True
            End If
        Next

        ' Prevents cboObjectType_Changed from rebuilding ObjectID while the combo is set
        ' programmatically below.
        m_ManualChange = True
        If objectTypeFound Then
            Me.cboObjectType.SelectedItem = existingObjType
            ' Masking with &H3FFFFF keeps only the low 22 bits. For 8388613 this gives an instance
            ' of 5.
            Me.nudObjectInstance.Value = CLng(objIdentifierValue) And &H3FFFFF
        Else
            ' An ObjectID equal to UInteger.MaxValue is not shown as a type. It is replaced by 0
            ' both in the resource and in the editors.
            If objIdentifierValue = UInteger.MaxValue Then
                ' Show the first type as default with value 0
                Me.cboObjectType.SelectedIndex = 0
                extPointResource.ObjectID.Value = 0
                Me.nudObjectInstance.Value = 0
            Else
                ' Display the current type as a numeric value
                Me.cboObjectType.Text = CLng(objIdentifierValue) >> 22
                Me.nudObjectInstance.Value = CLng(objIdentifierValue) And &H3FFFFF
            End If
        End If
        m_ManualChange = False
        ' Refresh the values list only after setting the object type and instance
        Me.epeProperty.RefreshValue()
    End Sub

    ''' <summary>
    ''' Database path. Resolves the device from DeviceID, then the object from ObjectID, then the
    ''' property from PropertyID, and stops at the first link that cannot be resolved.
    ''' </summary>
    Private Sub LoadDatabaseFields()
        ' Init to set default view and variables
        m_ManualChange = True

        ' Init database device selection
        Dim extPointResource As BacnetExternalPointResource = DirectCast(Me.Resource, BacnetExternalPointResource)
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Dim databaseService As IDatabaseExplorationService = Me.Application.DevicePlatform.Device.GetRoot.GetService(Of IDatabaseExplorationService)
        ' The predicate only accepts devices that have an IBacnetService, so bacService below is
        ' non-null whenever a device was found. No match leaves the field Nothing, which is
        ' handled below.
        m_SelectedDatabaseDevice = databaseService.FindFirstObject(Of IDevice)(Function(dev)
                                                                                    Dim devService As IBacnetService = dev.GetService(Of IBacnetService)()
                                                                                    Return devService IsNot Nothing AndAlso devService.DeviceInstance = extPointResource.DeviceID.Value
                                                                                End Function)

        Dim bacService As IBacnetService = Nothing
        If m_SelectedDatabaseDevice Is Nothing = False Then
            bacService = m_SelectedDatabaseDevice.GetService(Of IBacnetService)
        End If

        ' The object list is only read when the device service state is Initializing. In any
        ' other state only the path is shown.
        If m_SelectedDatabaseDevice Is Nothing = False AndAlso bacService.State = DeviceStatus.Initializing Then
            Me.txtDevicePath.Text = m_SelectedDatabaseDevice.Path

            ' Init database object selection
            m_SelectedDatabaseObject = Nothing

            ' The ObjectID is matched against the object list as it currently stands, before
            ' LoadDatabaseDeviceObjects calls Load on it.
            Dim objectIdValue As Double = extPointResource.ObjectID.Value
            For Each obj As StandardBacnetObject In bacService.Objects
                If obj.ObjectIdentifier.ToUInt32 = CUInt(objectIdValue) Then
                    m_SelectedDatabaseObject = obj
                    Exit For
                End If
            Next

            ' Runs with m_ManualChange still True, so selecting the matched item in the combo does
            ' not write ObjectID back. It can also clear m_SelectedDatabaseObject when the object
            ' is filtered out, which skips the property lookup below.
            LoadDatabaseDeviceObjects(False)

            ' Init database property selection
            If m_SelectedDatabaseObject Is Nothing = False Then
                m_SelectedDatabaseProperty = Nothing
                ' PropertyID is compared as an Integer with each property's identifier; the first
                ' match wins.
                Dim propertyIdValue As Integer = CInt(extPointResource.PropertyID.Value)
                For Each bacProp As BacnetProperty In m_SelectedDatabaseObject.Properties
                    If bacProp.PropertyIdentifier = propertyIdValue Then
                        m_SelectedDatabaseProperty = bacProp
                        Exit For
                    End If
                Next
            End If

        ElseIf m_SelectedDatabaseDevice Is Nothing Then
            ' No device carries this DeviceID, so the path box is emptied and the object and
            ' property selections are left untouched.
            Me.txtDevicePath.Clear()

        Else
            Me.txtDevicePath.Text = m_SelectedDatabaseDevice.Path
        End If

        System.Windows.Forms.Cursor.Current = Cursors.Default
        m_ManualChange = False
    End Sub

    ''' <summary>
    ''' Fills cboDatabaseObject from the selected device and does nothing when no device is
    ''' selected. With forceRefreshFromDevice, the list is reinitialized before Load.
    ''' </summary>
    Private Sub LoadDatabaseDeviceObjects(ByVal forceRefreshFromDevice As Boolean)
        If m_SelectedDatabaseDevice Is Nothing = False Then
            Dim bacService As IBacnetService = m_SelectedDatabaseDevice.GetService(Of IBacnetService)

            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            Me.cboDatabaseObject.Items.Clear()
            If forceRefreshFromDevice Then
                bacService.Objects.Reinitialize()
            End If

            ' If Load throws, the error is logged and the method leaves with the combo already
            ' cleared, so no objects are offered.
            Try
                bacService.Objects.Load()
            Catch ex As Exception
                ErrorManager.LogError(ex, "An error occured while loading the object list. The error was: ")
                Exit Sub
            End Try

            Dim extPoint As BacnetExternalPointResource = DirectCast(Me.Resource, BacnetExternalPointResource)
            ' Sort objects
            Dim objects As New List(Of StandardBacnetObject)(bacService.Objects)
            Dim currentDatabaseObject As StandardBacnetObject = Nothing
            ' Sorting a copy leaves the service's own collection order unchanged.
            objects.Sort(AddressOf OnSortDatabaseObjects)

            For Each obj As StandardBacnetObject In objects
                ' When the point uses COV, only objects that support COV notifications are listed.
                If extPoint.IsUsingCOV() = False OrElse obj.SupportsCovNotifications Then
                    Try
                        Me.cboDatabaseObject.Items.Add(obj)
                    Catch ex As Exception
                        ErrorManager.LogError(ex, "An error occured while adding the object to list. The error was: ")
                        ' An add failure is logged and ends the loop, so objects after it are not
                        ' listed.
                        Exit For
                    End Try

                    ' Matching by identifier rather than by reference keeps the selection when the
                    ' list holds new instances after a reload.
                    If m_SelectedDatabaseObject Is Nothing = False AndAlso obj.ObjectIdentifier = m_SelectedDatabaseObject.ObjectIdentifier Then
                        currentDatabaseObject = obj
                        Me.cboDatabaseObject.SelectedItem = obj
                    End If
                End If
            Next

            ' If the previous selection was filtered out or is missing, the field is cleared. The
            ' resource's ObjectID is not changed.
            If currentDatabaseObject Is Nothing Then
                m_SelectedDatabaseObject = Nothing
            End If

            System.Windows.Forms.Cursor.Current = Cursors.Default
        End If
    End Sub

    ''' <summary>
    ''' Comparison for the object list: the device object comes first, objects of the same class are
    ''' ordered by instance number, and all others by their identifier text. Mixed types therefore
    ''' follow string order, not numeric order.
    ''' </summary>
    Private Function OnSortDatabaseObjects(ByVal obj1 As StandardBacnetObject, ByVal obj2 As StandardBacnetObject) As Integer
        Dim result As Integer
        If obj1 Is obj2 Then
            result = 0
        ElseIf TypeOf obj1 Is DeviceObject Then
            ' The device object is always first
            result = -1
        ElseIf TypeOf obj2 Is DeviceObject Then
            result = 1
        ElseIf obj1.GetType() Is obj2.GetType() Then
            ' Same object type, sort by instance number
            result = Comparer.Default.Compare(obj1.ObjectIdentifier.InstanceId, obj2.ObjectIdentifier.InstanceId)
        Else
            result = Comparer.Default.Compare(obj1.ObjectIdentifier.ToString(), obj2.ObjectIdentifier.ToString())
        End If
        Return result
    End Function

#End Region

    Private Sub btnBrowseDevice_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowseDevice.Click
        Using dlg As DatabaseDeviceSelection = New DatabaseDeviceSelection

            dlg.Application = Me.Application
            dlg.SelectedDevice = m_SelectedDatabaseDevice
            If dlg.ShowDialog() = DialogResult.OK Then
                m_SelectedDatabaseDevice = dlg.SelectedDevice
                ' Only an OK result replaces the device. Cancel keeps both the previous device and
                ' the DeviceID.
                Me.txtDevicePath.Text = m_SelectedDatabaseDevice.Path
                Dim bacService As IBacnetService = m_SelectedDatabaseDevice.GetService(Of IBacnetService)
                ' DeviceID is stored as the device's BACnet instance number, which is the key
                ' LoadDatabaseFields searches with.
                DirectCast(Me.Resource, BacnetExternalPointResource).DeviceID.Value = bacService.DeviceInstance
                ' DoEvents and Update let the form repaint the closed dialog area and the new path
                ' before the object load, which can keep the UI thread busy.
                System.Windows.Forms.Application.DoEvents()
                Me.Update()
                System.Windows.Forms.Application.DoEvents()
                LoadDatabaseDeviceObjects(False)
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Forces Reinitialize so the object list is re-read instead of reusing what is already loaded.
    ''' </summary>
    Private Sub btnRefreshObjects_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRefreshObjects.Click
        LoadDatabaseDeviceObjects(True)
    End Sub

    Private Sub cboDatabaseObject_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboDatabaseObject.SelectedIndexChanged
        ' Ignores selections made by the load code. Setting the flag during the write also stops
        ' any handler that the write triggers from reacting again.
        If m_ManualChange = False Then
            m_ManualChange = True
            If Me.cboDatabaseObject.SelectedItem Is Nothing = False Then
                m_SelectedDatabaseObject = DirectCast(Me.cboDatabaseObject.SelectedItem, StandardBacnetObject)
                ' The object's full 32-bit identifier, type plus instance, replaces ObjectID.
                DirectCast(Me.Resource, BacnetExternalPointResource).ObjectID.Value = m_SelectedDatabaseObject.ObjectIdentifier.ToUInt32
            End If
            m_ManualChange = False
        End If
    End Sub

    ''' <summary>
    ''' Also handles Leave, so a type number typed as free text is committed when focus leaves the
    ''' combo.
    ''' </summary>
    Private Sub cboObjectType_Changed(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboObjectType.SelectedIndexChanged, cboObjectType.Leave
        If m_ManualChange = False Then
            m_ManualChange = True
            Dim objTypeValue As Integer
            If Me.cboObjectType.SelectedItem Is Nothing = False Then
                Dim selItem As KeyValuePair(Of Long, String) = DirectCast(Me.cboObjectType.SelectedItem, KeyValuePair(Of Long, String))
                objTypeValue = CInt(selItem.Key)
            Else
                ' A failed TryParse leaves objTypeValue at 0, so the type bits become 0. Resetting
                ' SelectedIndex does not re-enter this handler, because the flag is set.
                If Integer.TryParse(Me.cboObjectType.Text, objTypeValue) = False Then
                    Me.cboObjectType.SelectedIndex = 0
                End If
            End If

            Dim newObjectId As UInteger = CUInt(DirectCast(Me.Resource, BacnetExternalPointResource).ObjectID.Value)
            ' Keeps the instance and replaces the type. For example, 8388613 with new type 3 gives
            ' 5 Or (3 << 22) = 12582917.
            newObjectId = newObjectId And &H3FFFFFUL
            newObjectId = newObjectId Or (CUInt(objTypeValue) << 22)

            DirectCast(Me.Resource, BacnetExternalPointResource).ObjectID.Value = newObjectId

            m_ManualChange = False
        End If
    End Sub

    ''' <summary>
    ''' Replaces only the instance bits of ObjectID with the numeric editor's value, leaving the
    ''' type bits unchanged.
    ''' </summary>
    Private Sub nudObjectInstance_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudObjectInstance.Validated
        If m_ManualChange = False Then
            LayoutLogic.SuspendLayout(Me.FlowLayoutPanel1)
            ' PropertyID is saved because the ObjectID change makes OnResourcePropertyChanged
            ' refresh the property editor; writing the saved value back afterwards keeps the
            ' earlier selection.
            Dim currPropertyId As PropertyIdentifier = DirectCast(Me.Resource, BacnetExternalPointResource).PropertyID.Value
            Dim currentId As Double = DirectCast(Me.Resource, BacnetExternalPointResource).ObjectID.Value
            ' The mask keeps the type bits and clears the low 22 instance bits. For example,
            ' 8388613 becomes 8388608, and Or with instance 7 gives 8388615.
            currentId = CLng(currentId) And CLng(&HFFC00000)
            currentId = CLng(currentId) Or CLng(Me.nudObjectInstance.Value)
            DirectCast(Me.Resource, BacnetExternalPointResource).ObjectID.Value = currentId
            DirectCast(Me.Resource, BacnetExternalPointResource).PropertyID.Value = currPropertyId
            LayoutLogic.ResumeLayout(Me.FlowLayoutPanel1)
        End If
    End Sub

    ''' <summary>
    ''' Filters the property list. A property is kept only if it resolves to a primitive type that
    ''' this external point supports.
    ''' </summary>
    Private Sub epeProperty_AddingEnumMember(ByVal sender As Object, ByVal e As AddingEnumMemberEventArgs) Handles epeProperty.AddingEnumMember
        ' Make sure that the property can be converted to the 
        ' supported number of bytes
        Dim ext As BacnetExternalPointResource = DirectCast(Me.Resource, BacnetExternalPointResource)

        Dim objId As ObjectIdentifier = ext.GetObjectIdentifier
        If objId Is Nothing Then
            Exit Sub
        End If

        Dim objType As Type = objId.GetAssociatedStandardObjectType()
        If objType IsNot Nothing Then
            ' Builds a throwaway object of the standard class for the current identifier, with
            ' constructor arguments (Nothing, objId), just to query its property table.
            Dim objInstance As StandardBacnetObject = DirectCast(Activator.CreateInstance(objType, New Object() {Nothing, objId}), StandardBacnetObject)

            Dim bacProperty As BacnetProperty = objInstance.Properties.GetPropertyFromIdentifier(CType(e.Item.NumericValue, PropertyIdentifier))

            If bacProperty Is Nothing Then
                e.Cancel = True
            ElseIf ext.IsPrimitiveTypeSupported(bacProperty.PrimitiveType) = False Then
                e.Cancel = True
            End If
        Else
            ' Vendor properties cannot be added to the list
            Dim fld As FieldInfo = GetType(PropertyIdentifier).GetField(CType(e.Item.NumericValue, PropertyIdentifier).ToString)
            Dim attribs() As Object = fld.GetCustomAttributes(GetType(AsnMapToPrimitiveAttribute), False)
            If attribs.Length > 0 Then
                If ext.IsPrimitiveTypeSupported(DirectCast(attribs(0), AsnMapToPrimitiveAttribute).PrimitiveType) = False Then
                    e.Cancel = True
                End If
            Else
                ' If there is no mapping to primtive, do not display item
                e.Cancel = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Enumerated is never offered; any other primitive type is offered only if the resource
    ''' supports it.
    ''' </summary>
    Private Sub epeDataType_AddingEnumMember(ByVal sender As Object, ByVal e As AddingEnumMemberEventArgs) Handles epeDataType.AddingEnumMember
        If CInt(e.Item.NumericValue) = AsnPrimitiveType.Enumerated Then
            e.Cancel = True
        Else
            e.Cancel = Not DirectCast(Me.Resource, BacnetExternalPointResource).IsPrimitiveTypeSupported(CType(CInt(e.Item.NumericValue), AsnPrimitiveType))
        End If
    End Sub

    ''' <summary>
    ''' Access-type filter. The read services are offered only to readers. WriteOnceOnDefault and
    ''' NoService are offered only to non-readers with a DatabaseDevice binding. Every other service
    ''' is offered only to non-readers.
    ''' </summary>
    Private Sub epeAccessType_AddingEnumMember(ByVal sender As Object, ByVal e As AddingEnumMemberEventArgs) Handles epeAccessType.AddingEnumMember
        Dim ext As BacnetExternalPointResource = DirectCast(Me.Resource, BacnetExternalPointResource)

        Select Case CInt(e.Item.NumericValue)
            Case ExternalPointAccessType.ReadProperty, ExternalPointAccessType.ConfirmedCOVSubscription, ExternalPointAccessType.ReadPropertyMultiple, _
              ExternalPointAccessType.ReadWithPriority, ExternalPointAccessType.RecurrentTrigger
                e.Cancel = ext.NetworkPointMode.Value <> ExternalPointMode.Reader
            Case ExternalPointAccessType.WriteOnceOnDefault, ExternalPointAccessType.NoService
                e.Cancel = ext.NetworkPointMode.Value = ExternalPointMode.Reader OrElse _
                    DirectCast(Me.Resource, BacnetExternalPointResource).BindingType.Value <> ExternalPointBindingType.DatabaseDevice
            Case Else
                e.Cancel = ext.NetworkPointMode.Value = ExternalPointMode.Reader
        End Select
    End Sub

    Protected Overrides Sub OnResourcePropertyChanged(ByVal sender As Object, ByVal e As Braretix.Gpl.Model.Configuration.ResourcePropertyChangedEventArgs)
        ' Skipped once the form is disposed, because every branch touches controls.
        If Me.IsDisposed = False Then
            Dim res As BacnetExternalPointResource = DirectCast(Me.Resource, BacnetExternalPointResource)
            Dim bacService As IBacnetService = res.DevicePlatform.Device.GetService(Of IBacnetService)

            ' Select Case True runs only the first branch whose property is the changed one,
            ' compared by reference.
            Select Case True
                Case e.Property Is res.AccessType
                    ' The object list is rebuilt when the access type enters or leaves
                    ' RecurrentTrigger, so the COV filter in LoadDatabaseDeviceObjects is applied
                    ' again.
                    If e.OldValue = ExternalPointAccessType.RecurrentTrigger OrElse e.NewValue = ExternalPointAccessType.RecurrentTrigger Then
                        LoadDatabaseDeviceObjects(False)
                    End If
                    UpdateFieldsVisibility()

                Case e.Property Is res.BindingType
                    LayoutLogic.SuspendLayout(Me.epeAccessType)
                    ' The access-type choices depend on the binding, so they are re-filtered
                    ' before LoadUI adjusts AccessType.
                    Me.epeAccessType.RefreshValue()
                    LayoutLogic.ResumeLayout(Me.epeAccessType)

                    LoadUI()

                Case e.Property Is res.DeviceID
                    LoadDatabaseFields()
                    UpdateFieldsVisibility()

                    ' UseCurrentDevice becomes True only when DeviceID equals this platform
                    ' device's instance. The flag stops the UseCurrentDevice branch from writing
                    ' DeviceID again.
                    m_ManualChange = True
                    res.UseCurrentDevice.Value = (res.DeviceID.Value = bacService.DeviceInstance)
                    m_ManualChange = False

                Case e.Property Is res.ObjectID
                    LayoutLogic.SuspendLayout(Me.epeProperty)
                    ' The property choices depend on the object type, so they are re-filtered
                    ' whenever ObjectID changes.
                    Me.epeProperty.RefreshValue()
                    LayoutLogic.ResumeLayout(Me.epeProperty)
                    UpdateFieldsVisibility()

                Case e.Property Is res.PropertyID
                    LayoutLogic.SuspendLayout(Me.epeDataType)
                    Me.epeDataType.RefreshValue()
                    LayoutLogic.ResumeLayout(Me.epeDataType)
                    UpdateFieldsVisibility()

                Case e.Property Is res.DataType
                    UpdateFieldsVisibility()

                Case e.Property Is res.UseCurrentDevice
                    ' Turning UseCurrentDevice on by hand copies this device's instance into
                    ' DeviceID, which then runs the DeviceID branch and reloads the database
                    ' fields.
                    If m_ManualChange = False AndAlso res.UseCurrentDevice.Value = True AndAlso res.DeviceID.Value <> bacService.DeviceInstance Then
                        res.DeviceID.Value = bacService.DeviceInstance
                    End If
                    UpdateFieldsVisibility()

                Case e.Property Is res.NetworkPointMode
                    LayoutLogic.SuspendLayout(Me.epeAccessType)
                    ' The access-type filter depends on the network point mode, so the list is
                    ' rebuilt when the mode changes.
                    Me.epeAccessType.RefreshValue()
                    LayoutLogic.ResumeLayout(Me.epeAccessType)

            End Select
        End If
    End Sub

    ''' <summary>
    ''' Recomputes which editors are visible or enabled and which labels they show, from the
    ''' binding, mode, access type and selected device.
    ''' </summary>
    Private Sub UpdateFieldsVisibility()
        Dim ext As BacnetExternalPointResource = DirectCast(Me.Resource, BacnetExternalPointResource)

        Dim dataType As AsnPrimitiveType = ext.GetDataTypeForProperty(ext.PropertyID.Value)

        Me.grpParameters.ProgrammerVisible = (ext.BindingType.Value <> ExternalPointBindingType.Unassigned)

        Me.epeAccessType.Enabled = (ext.BindingType.Value <> ExternalPointBindingType.Unassigned)
        Me.pnlDatabaseDevice.ProgrammerVisible = (ext.BindingType.Value = ExternalPointBindingType.DatabaseDevice)

        Dim bacService As IBacnetService = Nothing

        If m_SelectedDatabaseDevice Is Nothing = False Then
            bacService = m_SelectedDatabaseDevice.GetService(Of IBacnetService)
        End If

        ' The object combo is editable only for a device whose service is Initializing, the same
        ' state in which LoadDatabaseFields reads the object list.
        Me.cboDatabaseObject.Enabled = (m_SelectedDatabaseDevice Is Nothing = False) AndAlso (bacService.State = DeviceStatus.Initializing)
        Me.pnlCustomDevice.ProgrammerVisible = (ext.BindingType.Value = ExternalPointBindingType.Custom)

        ' Property and data type stay disabled until the resource yields an object identifier.
        Me.epeProperty.Enabled = (ext.GetObjectIdentifier Is Nothing = False)
        Me.bpeUseCurrentDevice.PropertyName = "Current device:"

        If ext.IsUsingCOV Then
            Me.epeProperty.DisplayMode = PropertyEditorDisplayMode.Standard
        Else
            Me.epeProperty.DisplayMode = PropertyEditorDisplayMode.Standard
        End If

        Me.epeDataType.Enabled = Me.epeProperty.Enabled
        If dataType = AsnPrimitiveType.Enumerated Then
            Me.epeDataType.DisplayMode = PropertyEditorDisplayMode.Standard
        ElseIf ext.IsPrimitiveTypeSupported(dataType) Then
            Me.epeDataType.DisplayMode = PropertyEditorDisplayMode.Standard
        Else
            ' The property is not primitive (not supported)
            Me.epeDataType.DisplayMode = PropertyEditorDisplayMode.Standard
        End If

        Me.npeDefaultValue.ProgrammerVisible = (ext.NetworkPointMode.Value = ExternalPointMode.Reader)
        ' For readers, the poll time is hidden only when all three hold: RecurrentTrigger, Custom
        ' binding and current device. For other modes, the assignment in the Else branch overrides
        ' this.
        Me.npePollTime.ProgrammerVisible = (ext.AccessType.Value <> ExternalPointAccessType.RecurrentTrigger) _
         OrElse (ext.BindingType.Value <> ExternalPointBindingType.Custom) OrElse (ext.UseCurrentDevice.Value = False)
        If ext.NetworkPointMode.Value = ExternalPointMode.Reader Then
            If ext.IsUsingCOV Then
                Me.npePollTime.PropertyName = "Max receive time:"
            Else
                Me.npePollTime.PropertyName = "Poll interval:"
            End If
            If ext.AccessType.Value = ExternalPointAccessType.RecurrentTrigger Then
                ' With RecurrentTrigger the same checkbox is relabelled, replacing the "Current
                ' device:" text set above.
                Me.bpeUseCurrentDevice.PropertyName = "Any devices:"
            End If

        Else
            Me.npePollTime.PropertyName = "Write interval:"
            Me.npePollTime.ProgrammerVisible = Not ((ext.AccessType.Value = ExternalPointAccessType.WriteOnceOnDefault) Or (ext.AccessType.Value = ExternalPointAccessType.NoService))

        End If
        ' The service time is shown only for COV readers that are not RecurrentTrigger.
        Me.npeServiceTime.ProgrammerVisible = (ext.NetworkPointMode.Value = ExternalPointMode.Reader) _
         AndAlso (ext.IsUsingCOV) AndAlso (ext.AccessType.Value <> ExternalPointAccessType.RecurrentTrigger)

        Me.btnBrowseDevice.Enabled = Not (ext.AccessType.Value = ExternalPointAccessType.WriteOnceOnDefault) And Not (ext.AccessType.Value = ExternalPointAccessType.NoService)

        ' Clears messages set by PerformValidation, so errors do not linger after the next change.
        Me.errProvider.SetError(Me.btnBrowseDevice, String.Empty)
        Me.errProvider.SetError(Me.btnRefreshObjects, String.Empty)
    End Sub

    Public Overrides Function PerformValidation() As Boolean
        Dim extExternalPointResource As BacnetExternalPointResource = DirectCast(Me.Resource, BacnetExternalPointResource)
        Dim hasError As Boolean


        If extExternalPointResource.BindingType.Value = ExternalPointBindingType.DatabaseDevice Then
            ' Unlike LoadDatabaseFields, the device is matched on its device object's instance ID
            ' rather than on DeviceInstance.
            Dim selectedDevice As IDevice = extExternalPointResource.DevicePlatform.Device.GetRoot.GetService(Of IDatabaseExplorationService).FindFirstObject(Of IDevice)(Function(dev) dev.GetService(Of IBacnetService) IsNot Nothing AndAlso dev.GetService(Of IBacnetService).DeviceObject.ObjectIdentifier.InstanceId = extExternalPointResource.DeviceID.Value)
            Dim bacService As IBacnetService = Nothing

            If selectedDevice Is Nothing = False Then
                bacService = selectedDevice.GetService(Of IBacnetService)
            End If

            If bacService Is Nothing Then
                hasError = True
                Me.errProvider.SetError(Me.btnBrowseDevice, "The configuration refers to an invalid device instance.")
            ElseIf bacService.State = DeviceStatus.Initializing AndAlso bacService.GetObject(New ObjectIdentifier(CUInt(extExternalPointResource.ObjectID.Value))) Is Nothing Then
                hasError = True
                Me.errProvider.SetError(Me.btnRefreshObjects, "The configuration refers to an invalid BACnet object.")
            End If
        End If

        ' AndAlso skips the base validation once an error has been found here, so the method
        ' returns False without running it.
        Return hasError = False AndAlso MyBase.PerformValidation()
    End Function
End Class
End Namespace
