' Presents a BACnet external point resource as a set of editable view properties and keeps them in
' step with the model resource. InitializeViewProperties binds each view property to a model
' property. Where one model value feeds several views, converter callbacks translate it: the
' packed 32-bit object identifier is split into object type and instance, and the device instance
' is shown as a device path. Model change notifications and the binding-type view handler
' recompute operational, read-only and display-name attributes through GetOperationAttrutes,
' queued in a batch scope. The CustomEnumProvider callbacks build the drop-down lists, and the
' object list of each device is cached per device instance in a dictionary shared by all instances
' of the class.
Imports System.ComponentModel
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Bacnet.Asn
Imports Braretix.Network.Data.Bacnet.Services
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Tools
Imports Braretix.Network.Data.Units
Imports System.Reflection
Imports Braretix.Gpl.Model.Resources.ViewModel
Imports Braretix.Gpl.Model.Shapes.Blocks.Bacnet
Imports Braretix.Gpl.Model.Platforms.Bacnet

Namespace Configuration.Bacnet.ViewModel
    ''' <summary>
    ''' This class is the view model for a datapoint resource contained in a bacnet network of a Bacnet device
    ''' </summary>
    <ResourceBlockInfo(GetType(ExternalPoint))>
    Public Class BacnetNetworkValueResourceViewModel
        Inherits BacnetResourceViewModel

        ''' <summary>
        ''' Re-entrancy guard for the DeviceID case of OnModelResourceResourcePropertyChanged.
        ''' Writing DeviceID.Value there pushes the value back to the model, which can raise the
        ''' same notification again; while this flag is True, that nested call is ignored.
        ''' </summary>
        Private m_ManualChange As Boolean

        ''' <summary>
        ''' This dictionary tells all of the objects existing in a device. It allows to fill the combobox of the objects
        ''' available for all devices after the refresh done with the detect devices object selection button in the points
        ''' </summary>
        Private Shared _DeviceObjects As New Dictionary(Of Double, List(Of PropertyEnumMember))
        ''' <summary>
        ''' Shared by every view model of this class, so a device's object list loaded for one point
        ''' is reused by other points with the same DeviceID. Keys are device instances as Double
        ''' (the DeviceID view value widened), and values are lists built by
        ''' CreateDeviceObjectMembers. The getter recreates the dictionary if the field has been set
        ''' to Nothing.
        ''' </summary>
        Protected ReadOnly Property DeviceObjects As Dictionary(Of Double, List(Of PropertyEnumMember))
            Get
                If _DeviceObjects Is Nothing Then _DeviceObjects = New Dictionary(Of Double, List(Of PropertyEnumMember))

                Return _DeviceObjects
            End Get
        End Property

#Region "View Properties"
        <Category("General"), DisplayName("Object name"), MaxLength(32)>
        Public ReadOnly Property ObjectName() As GenericProperty(Of String)
            Get
                Return Properties("ObjectName")
            End Get
        End Property

        ''' <summary>
        ''' 4194303 is 2^22 - 1, the largest value of the 22-bit instance field of a BACnet object
        ''' identifier.
        ''' </summary>
        <Category("Target Selection"), DisplayName("Device instance"), Range(0, 4194303)>
        Public ReadOnly Property DeviceID As GenericProperty(Of Single)
            Get
                Return Properties("DeviceID")
            End Get
        End Property

        ''' <summary>
        ''' Object type is the upper 10 bits of the packed identifier, hence the range 0 to 1023. It
        ''' is derived from the model ObjectID by OnModelObjectIDValueChanged.
        ''' </summary>
        <Category("Target Selection"), DisplayName("Object type"), Range(0, 1023), CustomEnumProvider("OnQueryObjectTypeMembers", False, False)>
        Public ReadOnly Property ObjectID() As GenericProperty(Of UInteger)
            Get
                Return Properties("ObjectID")
            End Get
        End Property

        ''' <summary>
        ''' Choices come from OnQueryObjectMembers and depend on the current object type.
        ''' GetOperationAttrutes makes this read-only while the point uses COV.
        ''' </summary>
        <Category("Target Selection"), DisplayName("Property identifier"), CustomEnumProvider("OnQueryObjectMembers", False, False)>
        Public ReadOnly Property PropertyID() As GenericProperty(Of PropertyIdentifier)
            Get
                Return Properties("PropertyID")
            End Get
        End Property

        ''' <summary>
        ''' Lower 22 bits of the same model ObjectID that feeds ObjectID. Editing either one
        ''' recombines both through OnViewObjectIDValueChanged.
        ''' </summary>
        <Category("Target Selection"), DisplayName("Object instance"), Range(0, 4194303)>
        Public ReadOnly Property ObjectInstance() As GenericProperty(Of UInteger)
            Get
                Return Properties("ObjectInstance")
            End Get
        End Property

        ''' <summary>
        ''' The list offered depends on BindingType (see OnQueryServiceMembers). A model-side change
        ''' of this value updates NetworkPointMode through UpdateNetworkPointMode.
        ''' </summary>
        <Category("Operation"), DisplayName("Operation"), CustomEnumProvider("OnQueryServiceMembers", False, True)>
        Public ReadOnly Property AccessType() As GenericProperty(Of ExternalPointAccessType)
            Get
                Return Properties("AccessType")
            End Get
        End Property

        ''' <summary>
        ''' Only operational for COV readers other than ReceiveBroadcastCOV. The lower bound is 1
        ''' here, while PollTime allows 0.
        ''' </summary>
        <Category("Network Properties"), DisplayName("Subscription time"), Range(1, 65535)>
        Public ReadOnly Property ServiceTime As PropertyWithUnits(Of Single)
            Get
                Return Properties("ServiceTime")
            End Get
        End Property

        ''' <summary>
        ''' Its display name is switched at runtime among Write interval, Max receive time and Poll
        ''' interval by GetOperationAttrutes.
        ''' </summary>
        <Category("Network Properties"), DisplayName("Poll time"), Range(0, 65535)>
        Public ReadOnly Property PollTime As PropertyWithUnits(Of Single)
            Get
                Return Properties("PollTime")
            End Get
        End Property

        ''' <summary>
        ''' Becomes read-only when the selected property has a known data type that the point
        ''' supports. It stays editable when that type is SAnyValue or unsupported.
        ''' </summary>
        <Category("Target Selection"), DisplayName("Data type"), DefaultValue(4), Operational(False), CustomEnumProvider("OnQueryDataTypeMembers", False, True), _
         ValueRepresentation(ValueRepresentation.HexadecimalNumber), Reportable(True, 60, "Data Type")>
        Public ReadOnly Property DataType() As GenericProperty(Of AsnPrimitiveType)
            Get
                Return Properties("DataType")
            End Get
        End Property

        ''' <summary>
        ''' Only operational while the point is in Reader mode.
        ''' </summary>
        <Category("Network Properties"), DisplayName("Default value"), DefaultValue(Single.NaN), Reportable(True, 40, "Default Value")>
        Public ReadOnly Property DefaultValue() As GenericProperty(Of Single)
            Get
                Return Properties("DefaultValue")
            End Get
        End Property

        ''' <summary>
        ''' A user change reruns UpdatePropertyAttrubutes through OnViewModelBindingTypeChanged.
        ''' Custom turns off the target-selection and network property groups.
        ''' </summary>
        <Category("Operation"), DisplayName("Configuration type")>
        Public ReadOnly Property BindingType() As GenericProperty(Of ExternalPointBindingType)
            Get
                Return Properties("BindingType")
            End Get
        End Property

        ''' <summary>
        ''' Hidden from the grid; its value is derived from AccessType by GetExternalPointMode
        ''' rather than chosen by the user.
        ''' </summary>
        <Browsable(False), Category("Operation"), DisplayName("Network value mode")>
        Public ReadOnly Property NetworkPointMode() As GenericProperty(Of ExternalPointMode)
            Get
                Return Properties("NetworkPointMode")
            End Get
        End Property

        ''' <summary>
        ''' Its label switches to Any devices when the access type is ReceiveBroadcastCOV.
        ''' </summary>
        <Category("Target Selection"), DisplayName("Current device")>
        Public ReadOnly Property UseCurrentDevice() As GenericProperty(Of Boolean)
            Get
                Return Properties("UseCurrentDevice")
            End Get
        End Property

        ''' <summary>
        ''' Another view of the model DeviceID, used for database-device binding. It is translated
        ''' in both directions by OnModelDeviceIDValueChanged and OnViewDevicePathValueChanged.
        ''' </summary>
        <Category("Target Selection"), DisplayName("Device path"), DefaultValue("")>
        Public ReadOnly Property DevicePath() As GenericProperty(Of String)
            Get
                Return Properties("DevicePath")
            End Get
        End Property

        ''' <summary>
        ''' Holds the full packed object identifier of a device object, so one choice sets type and
        ''' instance together. Choices come from the cached per-device list.
        ''' </summary>
        <Category("Target Selection"), DisplayName("Object"), DefaultValue(0)>
        <CustomEnumProvider("OnQueryDeviceObjectMembers", False, True)>
        Public ReadOnly Property DeviceObject() As GenericProperty(Of UInteger)
            Get
                Return Properties("DeviceObject")
            End Get
        End Property

        ''' <summary>
        ''' Report text computed on demand by GetFormattedDeviceInstance rather than stored.
        ''' </summary>
        <Browsable(False), Reportable(True, 80, "Device Instance")>
        Public ReadOnly Property ReportableDeviceInstance As CustomGenericProperty(Of String)
            Get
                Return Properties("ReportableDeviceInstance")
            End Get
        End Property

        ''' <summary>
        ''' Report text computed on demand by GetFormattedObjectInstance from the current object
        ''' type and instance.
        ''' </summary>
        <Browsable(False), Reportable(True, 70, "Object Instance")>
        Public ReadOnly Property ReportableObjectInstance As CustomGenericProperty(Of String)
            Get
                Return Properties("ReportableObjectInstance")
            End Get
        End Property
#End Region

        Public Sub New(owner As BacnetExternalPointResource)
            MyBase.New(owner)
        End Sub

        ''' <summary>
        ''' Every bound view property must exist before UpdatePropertyAttrubutes runs, because that
        ''' method reads them all through the Properties lookups.
        ''' </summary>
        Protected Overrides Sub InitializeViewProperties()
            MyBase.InitializeViewProperties()

            ' The base ModelResource is narrowed to the BACnet point type so that its specific
            ' properties can be bound.
            Dim externalPointResource As BacnetExternalPointResource = ModelResource

            ' No model reference is given: the name is copied once from the resource and is not
            ' kept in sync through a binding.
            AddViewModelPropertyWithReference(Nothing, New GenericProperty(Of String)(Me, "ObjectName", MyBase.ModelResource.Name),
                                              New CategoryAttribute("General"), _
                                              New DisplayNameAttribute("Object name"), _
                                              New MaxLengthAttribute(32))

            AddViewModelPropertyWithReference(externalPointResource.NetworkPointMode, New GenericProperty(Of ExternalPointMode)(Me, "NetworkPointMode"))
            AddViewModelPropertyWithReference(externalPointResource.BindingType, New GenericProperty(Of ExternalPointBindingType)(Me, "BindingType"))
            AddViewModelPropertyWithReference(externalPointResource.AccessType, New GenericProperty(Of ExternalPointAccessType)(Me, "AccessType"))
            AddViewModelPropertyWithReference(externalPointResource.UseCurrentDevice, New GenericProperty(Of Boolean)(Me, "UseCurrentDevice"))
            AddViewModelPropertyWithReference(externalPointResource.DeviceID, New GenericProperty(Of Single)(Me, "DeviceID"))
            ' ObjectID and ObjectInstance share the model ObjectID. The model-side callback splits
            ' the packed value, and the view-side callback packs it again.
            AddViewModelPropertyWithReference(externalPointResource.ObjectID, New GenericProperty(Of UInteger)(Me, "ObjectID"), "OnModelObjectIDValueChanged", "OnViewObjectIDValueChanged")
            AddViewModelPropertyWithReference(externalPointResource.ObjectID, New GenericProperty(Of UInteger)(Me, "ObjectInstance"), "OnModelObjectIDValueChanged", "OnViewObjectIDValueChanged")
            ' DevicePath is bound to the model DeviceID rather than to a string property, so its
            ' callbacks translate between a device instance number and a device path.
            AddViewModelPropertyWithReference(externalPointResource.DeviceID, New GenericProperty(Of String)(Me, "DevicePath"), "OnModelDeviceIDValueChanged", "OnViewDevicePathValueChanged")
            ' DeviceObject uses the packed identifier unchanged, and so do the member values
            ' produced by CreateDeviceObjectMembers.
            AddViewModelPropertyWithReference(externalPointResource.ObjectID, New GenericProperty(Of UInteger)(Me, "DeviceObject"))
            AddViewModelPropertyWithReference(externalPointResource.PropertyID, New GenericProperty(Of PropertyIdentifier)(Me, "PropertyID"))

            AddViewModelPropertyWithReference(externalPointResource.DataType, New GenericProperty(Of AsnPrimitiveType)(Me, "DataType"))
            AddViewModelPropertyWithReference(externalPointResource.DefaultValue, New GenericProperty(Of Single)(Me, "DefaultValue"))

            AddViewModelPropertyWithReference(externalPointResource.PollTime, New PropertyWithUnits(Of Single)(Me, "PollTime", UnitsManager.GetUnit(EngineeringUnits.Seconds)))
            AddViewModelPropertyWithReference(externalPointResource.ServiceTime, New PropertyWithUnits(Of Single)(Me, "ServiceTime", UnitsManager.GetUnit(EngineeringUnits.Seconds)))

            ' These report-only properties call their functions when read, so they reflect the
            ' current DeviceID, ObjectID and ObjectInstance.
            MyBase.AddProperty(New CustomGenericProperty(Of String)(Me, "ReportableDeviceInstance", AddressOf GetFormattedDeviceInstance))
            MyBase.AddProperty(New CustomGenericProperty(Of String)(Me, "ReportableObjectInstance", AddressOf GetFormattedObjectInstance))

            ServiceTime.FreezeUnits = True
            PollTime.FreezeUnits = True

            ' Sets the initial attributes before the BindingType handler is attached.
            UpdatePropertyAttrubutes()

            ' Detached again in RemoveHandlers before reinitialization and on disposal, so
            ' handlers do not accumulate across rebuilds of the property set.
            AddHandler Me.BindingType.ValueChanged, AddressOf OnViewModelBindingTypeChanged
        End Sub

        Protected Overrides Sub OnReinitializeViewProperties()
            ' Must run before the base rebuilds the properties, while BindingType still refers to
            ' the property the handler was attached to.
            RemoveHandlers()

            MyBase.OnReinitializeViewProperties()
        End Sub

        Private Sub RemoveHandlers()
            RemoveHandler Me.BindingType.ValueChanged, AddressOf OnViewModelBindingTypeChanged
        End Sub

#Region "View Model Event Handlers"
        ' A view model property changed its value
        Private Sub OnViewModelBindingTypeChanged(sender As Object, e As PropertyValueChangedEventArgs)
            ' Only user-side changes arrive here; model-side BindingType changes go through
            ' OnModelResourceResourcePropertyChanged.
            UpdatePropertyAttrubutes()
        End Sub

        ' A model property changed its value - the view
        ' may or may not be affected
        Private Sub OnModelDeviceIDValueChanged(viewProp As ObjectProperty, modelProp As ObjectProperty)
            ' The owning network is found from the platform's device. With no network, the path
            ' becomes an empty string.
            Dim network As INetwork = ModelResource.DevicePlatform.Device.GetOwnerOfType(Of INetwork)
            Dim dev As IDevice = Nothing
            ' Matches the first device with a BACnet service whose device instance equals the
            ' model value. For example, a model value of 1234 selects the device whose service
            ' reports 1234.
            If network IsNot Nothing Then dev = network.FindFirstObject(Of IDevice)(Function(d)
                                                                            Dim bacnetService As IBacnetService = d.GetService(Of IBacnetService)()
                                                                            Return bacnetService IsNot Nothing AndAlso bacnetService.DeviceInstance = modelProp.Value
                                                                        End Function)
            ' An unmatched instance clears the path instead of leaving a stale one.
            viewProp.FastSetValue(If(dev IsNot Nothing, dev.Path, ""))
        End Sub

        ''' <summary>
        ''' Reverse of OnModelDeviceIDValueChanged: resolves a device path to its BACnet device
        ''' instance and writes that instance into the model DeviceID.
        ''' </summary>
        Private Sub OnViewDevicePathValueChanged(viewProp As ObjectProperty, modelProp As ObjectProperty)
            Dim deviceName As String = TryCast(viewProp.Value, String)
            Dim network As INetwork = ModelResource.DevicePlatform.Device.GetOwnerOfType(Of INetwork)

            ' 0 is both the default written to the model and the marker that no device has been
            ' found yet.
            Dim foundDeviceInstance As Integer = 0

            If (Not String.IsNullOrEmpty(deviceName)) AndAlso (network IsNot Nothing) Then
                ' Look if there is a device connected on the network that has the name
                For Each dev As IDevice In network.Devices
                    ' The path comparison is exact and case-sensitive; devices without a BACnet
                    ' service are skipped.
                    If dev.Path.Equals(deviceName) AndAlso dev.GetService(Of IBacnetService)() IsNot Nothing Then
                        foundDeviceInstance = dev.GetService(Of IBacnetService).DeviceInstance
                        Exit For
                    End If
                Next

                ' For the devices not connected, we peek over the devices connected to the folders.
                If foundDeviceInstance = 0 Then
                    ' Devices held in folders are only searched when the connected devices gave no
                    ' match.
                    For Each f As DeviceFolder In network.DeviceFolders
                        For Each dev As IDevice In f.Devices
                            If dev.Path.Equals(deviceName) AndAlso dev.GetService(Of IBacnetService)() IsNot Nothing Then
                                foundDeviceInstance = dev.GetService(Of IBacnetService).DeviceInstance
                                Exit For
                            End If
                        Next
                    Next
                End If
            End If

            ' An empty name, a missing network or no matching device all write 0 to the model.
            modelProp.FastSetValue(foundDeviceInstance)
        End Sub

        ''' <summary>
        ''' The model ObjectID packs the type in the upper 10 bits and the instance in the lower 22.
        ''' Example: 8388613 &gt;&gt; 22 = 2 for ObjectID, and 8388613 And 4194303 = 5 for
        ''' ObjectInstance.
        ''' </summary>
        Private Sub OnModelObjectIDValueChanged(ByVal viewProp As ObjectProperty, modelProp As ObjectProperty)
            ' The same callback serves both bound views, so the view name decides which half to
            ' extract.
            If viewProp.Name.Equals("ObjectID") Then
                viewProp.FastSetValue(modelProp.Value >> 22)
            Else
                viewProp.FastSetValue(modelProp.Value And 4194303)
            End If
        End Sub

        Private Sub OnViewObjectIDValueChanged(viewProp As ObjectProperty, modelProp As ObjectProperty)
            ' Rebuilds the value from both current view values, whichever one changed. Type 2 and
            ' instance 5 give (5 And 4194303) Or (2 << 22) = 8388613. The mask keeps an oversize
            ' instance from spilling into the type bits.
            modelProp.FastSetValue((ObjectInstance.Value And 4194303L) Or (ObjectID.Value << 22))
        End Sub

        ''' <summary>
        ''' True for the five COV-based access types: both subscription kinds, both broadcast sends
        ''' and the broadcast receive.
        ''' </summary>
        Public Function IsUsingCOV() As Boolean
            Select Case AccessType.Value
                Case ExternalPointAccessType.ConfirmedCOVSubscription, ExternalPointAccessType.UnconfirmedCOVSubscription, ExternalPointAccessType.SendLocalBroadcastCOV,
                    ExternalPointAccessType.SendGlobalBroadcastCOV, ExternalPointAccessType.ReceiveBroadcastCOV
                    Return True

                Case Else
                    Return False

            End Select
        End Function

#End Region

#Region "Model Event Handlers"

        ''' <summary>
        ''' Routes each model property change to the attribute groups it affects. Changes to any
        ''' other property reach only the base handler.
        ''' </summary>
        Protected Overrides Sub OnModelResourceResourcePropertyChanged(sender As Object, e As ResourcePropertyChangedEventArgs)
            MyBase.OnModelResourceResourcePropertyChanged(sender, e)

            Dim p As BacnetExternalPointResource = ModelResource

            ' Select Case True takes the first case whose reference comparison holds, so each
            ' event runs at most one branch.
            Select Case True
                Case e.Property Is p.AccessType
                    ' The mode is updated before the attributes, so GetOperationAttrutes reads the
                    ' new NetworkPointMode.
                    UpdateNetworkPointMode()
                    UpdatePropertyAttrubutes()

                Case e.Property Is p.BindingType
                    UpdatePropertyAttrubutes()

                Case e.Property Is p.ObjectID
                    ' The object type affects which data type and property identifier attributes
                    ' apply.
                    UpdateObjectTypeGroupAttributes()

                Case e.Property Is p.DeviceID
                    If Not m_ManualChange Then
                        m_ManualChange = True
                        Try
                            ' Copies the new device instance from the root event into the view,
                            ' then loads or reuses the cached object list for that device.
                            DeviceID.Value = CType(e.RootEvent.NewValue, Single)
                            LoadDeviceObjects()
                        Finally
                            ' Reset in Finally so that a failure in LoadDeviceObjects does not
                            ' cause later DeviceID changes to be ignored.
                            m_ManualChange = False
                        End Try
                    End If

                Case e.Property Is p.PropertyID
                    UpdateObjectTypeGroupAttributes()

                Case e.Property Is p.UseCurrentDevice
                    ' Only PollTime and ServiceTime depend on UseCurrentDevice.
                    UpdateUseCurrentDeviceGroupAttributes()

            End Select
        End Sub
#End Region

#Region "Update group attributes"

        ''' <summary>
        ''' Keeps the hidden NetworkPointMode consistent with the mode implied by AccessType.
        ''' </summary>
        Private Sub UpdateNetworkPointMode()
            Dim p As BacnetExternalPointResource = ModelResource

            ' Writes only when the mode differs, which avoids a change notification when nothing
            ' changes.
            If NetworkPointMode.Value <> GetExternalPointMode() Then
                ' The access type is read before and written back afterwards, so the model holds
                ' the chosen access type once the mode has been set.
                Dim accessSave As Object = p.AccessType.Value
                NetworkPointMode.Value = GetExternalPointMode()
                p.AccessType.Value = accessSave
            End If
        End Sub
#End Region

        ''' <summary>
        ''' Lists every AsnPrimitiveType value except SAnyValue that the point reports as supported.
        ''' The member name is the enum name.
        ''' </summary>
        Private Function OnQueryDataTypeMembers(prop As ObjectProperty) As List(Of PropertyEnumMember)
            Dim members As New List(Of PropertyEnumMember)
            Dim point As BacnetExternalPointResource = ModelResource
            For Each dt As AsnPrimitiveType In [Enum].GetValues(GetType(AsnPrimitiveType))
                If dt <> AsnPrimitiveType.SAnyValue AndAlso point.IsPrimitiveTypeSupported(dt) Then
                    members.Add(New PropertyEnumMember(dt, dt.ToString))
                End If
            Next
            Return members
        End Function

        ''' <summary>
        ''' Builds the property identifier choices for the current object identifier. With no
        ''' identifier, the list is empty.
        ''' </summary>
        Private Function OnQueryObjectMembers(p As ObjectProperty) As List(Of PropertyEnumMember)
            Dim members As New List(Of PropertyEnumMember)
            Dim point As BacnetExternalPointResource = ModelResource

            Dim objId As ObjectIdentifier = point.GetObjectIdentifier()
            If objId Is Nothing Then Return members

            ' For a known standard object type, an instance is created without a device only to
            ' read its property table. Only the properties it defines with a supported primitive
            ' type are offered.
            Dim objType As Type = objId.GetAssociatedStandardObjectType()
            If objType IsNot Nothing Then
                Dim obj As StandardBacnetObject = Activator.CreateInstance(objType, DirectCast(Nothing, IDevice), objId)
                For Each propId As PropertyIdentifier In [Enum].GetValues(GetType(PropertyIdentifier))
                    Dim prop As BacnetProperty = obj.Properties.GetPropertyFromIdentifier(propId)
                    If prop IsNot Nothing AndAlso point.IsPrimitiveTypeSupported(prop.PrimitiveType) Then members.Add(New PropertyEnumMember(propId, propId.ToString))
                Next
            Else
                ' For other types, each PropertyIdentifier whose enum field carries an
                ' AsnMapToPrimitiveAttribute with a supported primitive type is offered.
                ' Identifiers without that attribute are left out.
                For Each propId As PropertyIdentifier In [Enum].GetValues(GetType(PropertyIdentifier))
                    Dim attr() As Object = GetType(PropertyIdentifier).GetField(propId.ToString).GetCustomAttributes(GetType(Asn.AsnMapToPrimitiveAttribute), False)
                    If attr.Length > 0 AndAlso point.IsPrimitiveTypeSupported(DirectCast(attr(0), Asn.AsnMapToPrimitiveAttribute).PrimitiveType) Then _
                        members.Add(New PropertyEnumMember(propId, propId.ToString))
                Next
            End If

            Return members
        End Function

        ''' <summary>
        ''' Fills the cache on first use for this device instance and returns a new list, so callers
        ''' cannot change the shared cached list.
        ''' </summary>
        Private Function OnQueryDeviceObjectMembers(prop As ObjectProperty) As List(Of PropertyEnumMember)
            If Not DeviceObjects.ContainsKey(Me.DeviceID.Value) Then
                RefreshDeviceObjects()
            End If

            Return New List(Of PropertyEnumMember)(DeviceObjects(Me.DeviceID.Value))
        End Function

        ''' <summary>
        ''' Builds the object choices for the device whose BACnet device instance equals index, by
        ''' reading that device's object database. It returns an empty list while the project is
        ''' being deserialized, when there is no network or matching device, or when loading fails.
        ''' </summary>
        Private Function CreateDeviceObjectMembers(index As Double) As List(Of PropertyEnumMember)
            Dim members As New List(Of PropertyEnumMember)

            If ViewModelManager.Project.InDeserializationProcess Then
                Return members
            End If

            Dim externalPointResource As BacnetExternalPointResource = CType(Me.ModelResource, BacnetExternalPointResource)

            Dim device As IDevice = Nothing
            ' The network is reached from the device of the platform, which is cast to
            ' BacnetPlatform.
            Dim network As INetwork = CType(Me.ModelResource.DevicePlatform, BacnetPlatform).Device.GetOwnerOfType(Of INetwork)()

            If network IsNot Nothing Then
                device = network.FindFirstObject(Of IDevice)(Function(dev)
                                                     Dim bacnetService As IBacnetService = dev.GetService(Of IBacnetService)()
                                                     Return bacnetService IsNot Nothing AndAlso bacnetService.DeviceInstance = index
                                                 End Function)
            End If

            If device Is Nothing Then
                Return members
            End If

            ' Parse the database objects held in the device
            Dim bacService As IBacnetService = device.GetService(Of IBacnetService)()

            Dim dbObjList As List(Of StandardBacnetObject)

            ' Load database if requested
            Try
                ' The object database is reinitialized and reloaded on each call, so the list
                ' reflects the device's current database rather than an earlier load.
                bacService.Objects.Reinitialize()
                bacService.Objects.Load()
                dbObjList = New List(Of StandardBacnetObject)(bacService.Objects)
                ' Sorted with OnSortDatabaseObjects so the device object appears first.
                dbObjList.Sort(AddressOf Me.OnSortDatabaseObjects)
            Catch ex As Exception
                ' A load failure is logged and yields an empty list. RefreshDeviceObjects caches
                ' that empty list like any other result.
                ErrorManager.LogError(ex, "An error occured while loading the object list. The error was: ")
                Return members
            End Try


            For Each stdObj In dbObjList
                ' When the point uses COV, objects that do not support COV notifications are
                ' dropped.
                If externalPointResource.IsUsingCOV AndAlso Not stdObj.SupportsCovNotifications Then
                    Continue For
                End If
                Try
                    ' The member value is the packed 32-bit identifier, matching what DeviceObject
                    ' and the model ObjectID hold.
                    members.Add(New PropertyEnumMember(stdObj.ObjectIdentifier.ToUInt32(), stdObj.ToString))
                Catch ex As Exception
                    ErrorManager.LogError(ex, "An error occured while adding the object to list. The error was: ")
                    ' A failure while adding is logged and ends the loop, so the members added so
                    ' far are returned.
                    Exit For
                End Try
            Next

            Return members
        End Function

        ' Sorts the objects so that the device object comes first, then by object id
        Private Function OnSortDatabaseObjects(obj1 As StandardBacnetObject, obj2 As StandardBacnetObject) As Integer
            ' Resulting order: the device object first, then objects of the same class by instance
            ' id, and objects of different classes by the string form of their identifiers.
            If obj1 Is obj2 Then
                Return 0
            ElseIf TypeOf obj1 Is Network.Data.Bacnet.DeviceObject Then
                Return -1
            ElseIf TypeOf obj2 Is Network.Data.Bacnet.DeviceObject Then
                Return 1
            ElseIf obj1.GetType() Is obj2.GetType Then
                ' Within one class, the numeric instance comparison keeps 2 before 10, which a
                ' string comparison would not.
                Return Collections.Comparer.Default.Compare(obj1.ObjectIdentifier.InstanceId, obj2.ObjectIdentifier.InstanceId)
            Else
                Return Collections.Comparer.Default.Compare(obj1.ObjectIdentifier.ToString, obj2.ObjectIdentifier.ToString)
            End If
        End Function

        ''' <summary>
        ''' Orders members alphabetically by name, using String.Compare's culture-sensitive
        ''' comparison.
        ''' </summary>
        Private Function OnSortPropertyEnumMembers(obj1 As PropertyEnumMember, obj2 As PropertyEnumMember) As Integer
            ' We compare the names The combobox will use them as a lookup name
            Return String.Compare(obj1.Name, obj2.Name)
        End Function

        ''' <summary>
        ''' Lists all ObjectType members by their descriptions, sorted by name.
        ''' </summary>
        Protected Function OnQueryObjectTypeMembers(prop As ObjectProperty) As List(Of PropertyEnumMember)
            Dim members As New List(Of PropertyEnumMember)
            Dim point As BacnetExternalPointResource = CType(Me.ModelResource, BacnetExternalPointResource)

            ' The current model value is read before the members are built and checked afterwards.
            Dim previousPointListSelected As Double = point.ObjectID.Value
            Dim dictOfObjectTypes As Dictionary(Of Long, String) = EnumTools.GetEnumMembersUsingDescription(GetType(ObjectType))

            For Each n In dictOfObjectTypes
                members.Add(New PropertyEnumMember(n.Key, n.Value))
            Next

            members.Sort(AddressOf OnSortPropertyEnumMembers)

            ' When the model ObjectID holds 4294967295 (UInteger.MaxValue, all 32 bits set), it is
            ' reset to 0 as a side effect of building the list.
            If previousPointListSelected = 4294967295.0 Then
                point.ObjectID.Value = 0
            End If

            Return members
        End Function

        ''' <summary>
        ''' Seven access types are always offered; ReadPropertyMultiple and
        ''' UnconfirmedCOVSubscription are added only for DatabaseDevice binding. Display text comes
        ''' from the enum descriptions, keyed by numeric value.
        ''' </summary>
        Private Function OnQueryServiceMembers(prop As ObjectProperty) As List(Of PropertyEnumMember)
            Dim members As New List(Of PropertyEnumMember)
            Dim dictOfServices As Dictionary(Of Long, String) = EnumTools.GetEnumMembersUsingDescription(GetType(ExternalPointAccessType))

            members.Add(New PropertyEnumMember(ExternalPointAccessType.ReadProperty, dictOfServices(ExternalPointAccessType.ReadProperty)))
            members.Add(New PropertyEnumMember(ExternalPointAccessType.ConfirmedCOVSubscription, dictOfServices(ExternalPointAccessType.ConfirmedCOVSubscription)))
            members.Add(New PropertyEnumMember(ExternalPointAccessType.ReceiveBroadcastCOV, dictOfServices(ExternalPointAccessType.ReceiveBroadcastCOV)))
            members.Add(New PropertyEnumMember(ExternalPointAccessType.SendGlobalBroadcastCOV, dictOfServices(ExternalPointAccessType.SendGlobalBroadcastCOV)))
            members.Add(New PropertyEnumMember(ExternalPointAccessType.SendLocalBroadcastCOV, dictOfServices(ExternalPointAccessType.SendLocalBroadcastCOV)))

            members.Add(New PropertyEnumMember(ExternalPointAccessType.WriteProperty, dictOfServices(ExternalPointAccessType.WriteProperty)))
            members.Add(New PropertyEnumMember(ExternalPointAccessType.WriteMultiple, dictOfServices(ExternalPointAccessType.WriteMultiple)))

            If BindingType.Value = ExternalPointBindingType.DatabaseDevice Then
                members.Add(New PropertyEnumMember(ExternalPointAccessType.ReadPropertyMultiple, dictOfServices(ExternalPointAccessType.ReadPropertyMultiple)))
                members.Add(New PropertyEnumMember(ExternalPointAccessType.UnconfirmedCOVSubscription, dictOfServices(ExternalPointAccessType.UnconfirmedCOVSubscription)))
            End If

            Return members
        End Function

        ''' <summary>
        ''' ReadProperty, ReadPropertyMultiple, both COV subscriptions and ReceiveBroadcastCOV make
        ''' the point a reader. Every other access type, including the broadcast sends and the
        ''' writes, makes it a writer.
        ''' </summary>
        Private Function GetExternalPointMode() As ExternalPointMode
            Select Case AccessType.Value
                Case ExternalPointAccessType.ReadProperty, ExternalPointAccessType.ReadPropertyMultiple, ExternalPointAccessType.ConfirmedCOVSubscription,
                        ExternalPointAccessType.UnconfirmedCOVSubscription, ExternalPointAccessType.ReceiveBroadcastCOV

                    Return ExternalPointMode.Reader

                Case Else
                    Return ExternalPointMode.Writer

            End Select
        End Function

        ''' <summary>
        ''' Recomputes the attributes of the whole property set from BindingType, queuing every
        ''' change in one batch scope.
        ''' </summary>
        Private Sub UpdatePropertyAttrubutes()
            Using propertyAttributeUpdate As PropertyAttributeBatchUpdateScope = PropertyAttributeBatchUpdateScope.Acquire(Me)
                Select Case BindingType.Value

                    ' Custom binding turns off every target-selection and network property.
                    ' AccessType also receives the NotStarted operation state.
                    Case ExternalPointBindingType.Custom

                        propertyAttributeUpdate.BatchUpdater.QueuePropertyAttributeAddition(DeviceID, New OperationalAttribute(False))
                        propertyAttributeUpdate.BatchUpdater.QueuePropertyAttributeAddition(ObjectID, New OperationalAttribute(False))
                        propertyAttributeUpdate.BatchUpdater.QueuePropertyAttributeAddition(PropertyID, New OperationalAttribute(False))
                        propertyAttributeUpdate.BatchUpdater.QueuePropertyAttributeAddition(ServiceTime, New OperationalAttribute(False))
                        propertyAttributeUpdate.BatchUpdater.QueuePropertyAttributeAddition(PollTime, New OperationalAttribute(False))
                        propertyAttributeUpdate.BatchUpdater.QueuePropertyAttributeAddition(DataType, New OperationalAttribute(False))
                        propertyAttributeUpdate.BatchUpdater.QueuePropertyAttributeAddition(DefaultValue, New OperationalAttribute(False))
                        propertyAttributeUpdate.BatchUpdater.QueuePropertyAttributeAddition(UseCurrentDevice, New OperationalAttribute(False))
                        propertyAttributeUpdate.BatchUpdater.QueuePropertyAttributeAddition(ObjectInstance, New OperationalAttribute(False))
                        propertyAttributeUpdate.BatchUpdater.QueuePropertyAttributeAddition(DevicePath, New OperationalAttribute(False))
                        propertyAttributeUpdate.BatchUpdater.QueuePropertyAttributeAddition(DeviceObject, New OperationalAttribute(False))
                        propertyAttributeUpdate.BatchUpdater.QueuePropertyAttributeAddition(AccessType, New OperationalAttribute(False, PropertyOperationState.NotStarted))

                    ' Other bindings take per-property attributes from GetOperationAttrutes, and
                    ' AccessType is always operational.
                    Case Else
                        propertyAttributeUpdate.BatchUpdater.QueuePropertyAttributesAddition(ServiceTime, GetOperationAttrutes(ServiceTime, ModelResource))
                        propertyAttributeUpdate.BatchUpdater.QueuePropertyAttributesAddition(DefaultValue, GetOperationAttrutes(DefaultValue, ModelResource))
                        propertyAttributeUpdate.BatchUpdater.QueuePropertyAttributesAddition(PollTime, GetOperationAttrutes(PollTime, ModelResource))
                        propertyAttributeUpdate.BatchUpdater.QueuePropertyAttributesAddition(DataType, GetOperationAttrutes(DataType, ModelResource))
                        propertyAttributeUpdate.BatchUpdater.QueuePropertyAttributesAddition(UseCurrentDevice, GetOperationAttrutes(UseCurrentDevice, ModelResource))
                        propertyAttributeUpdate.BatchUpdater.QueuePropertyAttributesAddition(PropertyID, GetOperationAttrutes(PropertyID, ModelResource))
                        propertyAttributeUpdate.BatchUpdater.QueuePropertyAttributesAddition(ObjectID, GetOperationAttrutes(ObjectID, ModelResource))
                        propertyAttributeUpdate.BatchUpdater.QueuePropertyAttributesAddition(DeviceID, GetOperationAttrutes(DeviceID, ModelResource))
                        propertyAttributeUpdate.BatchUpdater.QueuePropertyAttributesAddition(ObjectInstance, GetOperationAttrutes(ObjectInstance, ModelResource))
                        propertyAttributeUpdate.BatchUpdater.QueuePropertyAttributesAddition(DevicePath, GetOperationAttrutes(DevicePath, ModelResource))
                        propertyAttributeUpdate.BatchUpdater.QueuePropertyAttributesAddition(DeviceObject, GetOperationAttrutes(DeviceObject, ModelResource))
                        propertyAttributeUpdate.BatchUpdater.QueuePropertyAttributeAddition(AccessType, New OperationalAttribute(True))

                End Select
            End Using
        End Sub


        ''' <summary>
        ''' Refreshes only the two timing properties, whose attributes depend on UseCurrentDevice.
        ''' </summary>
        Private Sub UpdateUseCurrentDeviceGroupAttributes()
            Using propertyAttributeUpdate As PropertyAttributeBatchUpdateScope = PropertyAttributeBatchUpdateScope.Acquire(Me)
                propertyAttributeUpdate.BatchUpdater.QueuePropertyAttributesAddition(PollTime, GetOperationAttrutes(PollTime, ModelResource))
                propertyAttributeUpdate.BatchUpdater.QueuePropertyAttributesAddition(ServiceTime, GetOperationAttrutes(ServiceTime, ModelResource))
            End Using
        End Sub

        ''' <summary>
        ''' Refreshes DataType and PropertyID after the object type or the property identifier
        ''' changes.
        ''' </summary>
        Private Sub UpdateObjectTypeGroupAttributes()
            Using propertyAttributeUpdate As PropertyAttributeBatchUpdateScope = PropertyAttributeBatchUpdateScope.Acquire(Me)
                propertyAttributeUpdate.BatchUpdater.QueuePropertyAttributesAddition(DataType, GetOperationAttrutes(DataType, ModelResource))
                propertyAttributeUpdate.BatchUpdater.QueuePropertyAttributesAddition(PropertyID, GetOperationAttrutes(PropertyID, ModelResource))
            End Using
        End Sub

        ''' <summary>
        ''' Computes the attributes that a view property must have for the current state of the point
        ''' </summary>
        ''' <param name="prop">View property to be scanned</param>
        ''' <returns>The matching operational attributes for the property</returns>
        Private Function GetOperationAttrutes(prop As ObjectProperty, point As BacnetExternalPointResource) As IEnumerable(Of Attribute)
            Dim attributes As New List(Of Attribute)

            Select Case True
                Case prop Is ServiceTime
                    ' Operational only for a COV reader, with ReceiveBroadcastCOV excluded.
                    attributes.AddRange(New Attribute() {New OperationalAttribute(point.NetworkPointMode.Value = ExternalPointMode.Reader AndAlso point.IsUsingCOV AndAlso point.AccessType.Value <> ExternalPointAccessType.ReceiveBroadcastCOV)})

                Case prop Is DefaultValue
                    attributes.AddRange(New Attribute() {New OperationalAttribute(point.NetworkPointMode.Value = ExternalPointMode.Reader)})

                Case prop Is PollTime
                    ' Off in only two situations: ReceiveBroadcastCOV with Custom binding and
                    ' UseCurrentDevice set (read from the view, unlike the other values), or a
                    ' broadcast COV send while the mode is Writer. Example: SendLocalBroadcastCOV
                    ' as Writer makes the second clause False, so the property is not operational.
                    Dim bIsOperational As Boolean = (point.AccessType.Value <> ExternalPointAccessType.ReceiveBroadcastCOV OrElse point.BindingType.Value <> ExternalPointBindingType.Custom OrElse Not UseCurrentDevice.Value) AndAlso
                        ((point.AccessType.Value <> ExternalPointAccessType.SendLocalBroadcastCOV AndAlso point.AccessType.Value <> ExternalPointAccessType.SendGlobalBroadcastCOV) OrElse point.NetworkPointMode.Value <> ExternalPointMode.Writer)

                    ' Display name: Writer gives Write interval; otherwise, COV gives Max receive
                    ' time and polling gives Poll interval.
                    attributes.AddRange(New Attribute() {New OperationalAttribute(bIsOperational), If(point.NetworkPointMode.Value = ExternalPointMode.Writer, New DisplayNameAttribute("Write interval"), If(point.IsUsingCOV(), New DisplayNameAttribute("Max receive time"), New DisplayNameAttribute("Poll interval")))})

                Case prop Is DataType
                    ' DataType stays operational in both branches. It is editable only when the
                    ' property's own type is SAnyValue or unsupported, and read-only when the
                    ' property fixes a supported type.
                    If point.GetDataTypeForProperty(point.PropertyID.Value) = AsnPrimitiveType.SAnyValue OrElse Not point.IsPrimitiveTypeSupported(point.GetDataTypeForProperty(point.PropertyID.Value)) Then
                        attributes.AddRange(New Attribute() {New OperationalAttribute(True), New ReadOnlyAttribute(False)})
                    Else
                        attributes.AddRange(New Attribute() {New OperationalAttribute(True), New ReadOnlyAttribute(True)})
                    End If

                Case prop Is UseCurrentDevice
                    ' Operational only under Custom binding. The label becomes Any devices for
                    ' ReceiveBroadcastCOV and Current device otherwise.
                    attributes.AddRange(New Attribute() {New OperationalAttribute(point.BindingType.Value = ExternalPointBindingType.Custom), If(point.AccessType.Value = ExternalPointAccessType.ReceiveBroadcastCOV, New DisplayNameAttribute("Any devices"), New DisplayNameAttribute("Current device"))})

                Case prop Is PropertyID
                    ' The property identifier is fixed while the point uses COV.
                    attributes.AddRange(New Attribute() {New ReadOnlyAttribute(point.IsUsingCOV()), New OperationalAttribute(True)})

                Case prop Is ObjectID
                    ' ObjectID, DeviceID and ObjectInstance are for direct entry, so they are
                    ' turned off for DatabaseDevice binding, where DeviceObject and DevicePath
                    ' take over.
                    attributes.AddRange(New Attribute() {New OperationalAttribute(point.BindingType.Value <> ExternalPointBindingType.DatabaseDevice)})

                Case prop Is DeviceID
                    attributes.AddRange(New Attribute() {New OperationalAttribute(point.BindingType.Value <> ExternalPointBindingType.DatabaseDevice)})

                Case prop Is ObjectInstance
                    attributes.AddRange((New Attribute() {New OperationalAttribute(point.BindingType.Value <> ExternalPointBindingType.DatabaseDevice)}))

                Case prop Is DeviceObject
                    ' Opposite of the direct-entry group: these are only operational for
                    ' DatabaseDevice binding.
                    attributes.AddRange(New Attribute() {New OperationalAttribute(point.BindingType.Value = ExternalPointBindingType.DatabaseDevice)})

                Case prop Is DevicePath
                    attributes.AddRange(New Attribute() {New OperationalAttribute(point.BindingType.Value = ExternalPointBindingType.DatabaseDevice)})

            End Select

            ' A property that matches no case gets an empty list.
            Return attributes
        End Function

#Region "Load Objects from Database Device Next to the Current Device"

        ''' <summary>
        ''' Makes sure the cache holds a list for the current DeviceID, then raises a value change
        ''' on DeviceObject so that its choices are queried again.
        ''' </summary>
        Public Sub LoadDeviceObjects()
            If Not DeviceObjects.ContainsKey(Me.DeviceID.Value) Then
                RefreshDeviceObjects()
            End If

            DeviceObject.NotifyValueChanged(DeviceObject, Nothing)
        End Sub

        ''' <summary>
        ''' Always rebuilds, replacing any cached list for the current DeviceID, including one that
        ''' was empty.
        ''' </summary>
        Public Sub RefreshDeviceObjects()
            DeviceObjects(Me.DeviceID.Value) = CreateDeviceObjectMembers(Me.DeviceID.Value)
            DeviceObject.NotifyValueChanged(DeviceObject, Nothing)
        End Sub

#End Region

        ''' <summary>
        ''' Handlers are removed only while the object is not yet disposed; a repeated Dispose goes
        ''' straight to the base.
        ''' </summary>
        Protected Overrides Sub Dispose(disposing As Boolean)
            If Not Me.Disposed Then

                RemoveHandlers()
            End If

            MyBase.Dispose(disposing)
        End Sub

        Private Function GetFormattedDeviceInstance() As String
            ' The device instance is formatted with CStr; for example, 1234 gives "1234".
            Return CStr(DeviceID.Value)
        End Function

        Private Function GetFormattedObjectInstance() As String
            ' Combines the view's object type and instance into an ObjectIdentifier and returns
            ' its string form.
            Return New ObjectIdentifier(CType(ObjectID.Value, ObjectType), CType(ObjectInstance.Value, Integer)).ToString()
        End Function

    End Class


End Namespace
