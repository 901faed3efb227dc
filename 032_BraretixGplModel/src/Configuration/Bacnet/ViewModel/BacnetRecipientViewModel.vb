' Edits one BACnet recipient, which is either a device given by instance number or an address
' given by network number and MAC. Each view property is linked to a field of the model
' BacnetRecipientProperty. AddressType and MSTPAddress both share the MAC length field, and
' IPAddress is built from the MAC byte list, with callbacks translating in both directions.
' Changing RecipientType or AddressType recomputes OperationalAttribute flags that decide which
' fields are active. The ManualChange flag keeps the handler from reacting to side effects while
' those updates run. For recipients owned by an automatic time sync resource, the display name and
' ObjectName come from the entry in RecipientNames or UtcRecipientNames at the same index.
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Network.Bacnet
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.Configuration.Common.ViewModel

Namespace Configuration.Bacnet.ViewModel
Public Class BacnetRecipientViewModel
    Inherits ResourcePropertyViewModel

    ''' <summary>
    ''' ShouldHandleChange reads this flag. It is True only while OnPropertyChanged is applying an
    ''' update and is cleared in a Finally block.
    ''' </summary>
    Private m_ManualChange As Boolean
    ''' <summary>
    ''' Set during InitializeViewProperties from GetResource and exposed read-only through Resource.
    ''' </summary>
    Private m_Resource As BacnetResource
    Public ReadOnly Property Resource As BacnetResource
        Get
            Return m_Resource
        End Get
    End Property

#Region "User-Visible Properties"

    <Category("General")>
    <DisplayName("Name")>
    <Operational(False)>
    Public Overrides ReadOnly Property Name As GenericProperty(Of String)
        Get
            Return MyBase.Name
        End Get
    End Property

    <Category("General")>
    <DisplayName("Object name")>
    <MaxLength(32)>
    Public ReadOnly Property ObjectName As GenericProperty(Of String)
        Get
            Return Properties(NameOf(ObjectName))
        End Get
    End Property

    <Category("Recipient")>
    <DisplayName("Recipient type")>
    Public ReadOnly Property RecipientType As GenericProperty(Of BacnetRecipientType)
        Get
            Return Properties(NameOf(RecipientType))
        End Get
    End Property

    <Category("Recipient")>
    <DisplayName("Device instance")>
    <DefaultValue(1)>
    <Range(1, &H3FFFFF)>
    Public ReadOnly Property DeviceInstance As GenericProperty(Of Integer)
        Get
            Return Properties(NameOf(DeviceInstance))
        End Get
    End Property

    <Category("Recipient")>
    <DisplayName("Network number")>
    <DefaultValue(0)>
    <Range(0, &HFFFF)>
    <Operational(False)>
    Public ReadOnly Property NetworkNumber As GenericProperty(Of Integer)
        Get
            Return Properties(NameOf(NetworkNumber))
        End Get
    End Property

    <Category("Recipient")>
    <DisplayName("Address type")>
    <DefaultValue(0)>
    <Range(0, &HFFFF)>
    <Operational(False)>
    Public ReadOnly Property AddressType As GenericProperty(Of BacnetRecipientAddressType)
        Get
            Return Properties(NameOf(AddressType))
        End Get
    End Property

    <Category("Recipient")>
    <DisplayName("MSTP Address")>
    <Operational(False)>
    <Range(0, &H7F)>
    Public ReadOnly Property MSTPAddress As GenericProperty(Of Integer)
        Get
            Return Properties(NameOf(MSTPAddress))
        End Get
    End Property

    <Category("Recipient")>
    <DisplayName("IP Address")>
    <Operational(False)>
    <DefaultValue("0.0.0.0")>
    <CustomValidator("OnValidateIPAddress")>
    Public ReadOnly Property IPAddress As GenericProperty(Of String)
        Get
            Return Properties(NameOf(IPAddress))
        End Get
    End Property

    <Category("Recipient")>
    <DisplayName("IP Port")>
    <DefaultValue(47808)>
    <Range(0, &HFFFF)>
    <Operational(False)>
    Public ReadOnly Property IPPort As GenericProperty(Of Integer)
        Get
            Return Properties(NameOf(IPPort))
        End Get
    End Property

#End Region

#Region "Internal Properties"

    Protected Property ManualChange As Boolean
        Get
            Return m_ManualChange
        End Get
        Set(value As Boolean)
            m_ManualChange = value
        End Set
    End Property

    Public ReadOnly Property ModelProperty As BacnetRecipientProperty
        Get
            ' ModelObject is returned as BacnetRecipientProperty, the type the constructor
            ' receives.
            Return ModelObject
        End Get
    End Property

#End Region

#Region "Construction"


    Public Sub New(prop As BacnetRecipientProperty)
        ' The name is produced by a Shared function because it must be passed to MyBase.New,
        ' before any instance member can be used.
        MyBase.New(prop, GetRecipientName(prop))

    End Sub


#End Region

#Region "Initialization"

    Protected Overrides Sub InitializeViewProperties()
        MyBase.InitializeViewProperties()

        Dim Prop = DirectCast(Me.ModelObject, BacnetRecipientProperty)

        m_Resource = GetResource(ModelObject)
        If TypeOf Prop.ResourceOwner Is BacnetAutomaticTimeSyncResource Then

            Dim AutomaticTimeSync = DirectCast(Prop.ResourceOwner, BacnetAutomaticTimeSyncResource)
            ' Recipients is checked before UtcRecipients. The list position picks the parallel
            ' name entry: a recipient at index 2 of Recipients binds ObjectName to
            ' RecipientNames(2). If the recipient is in neither list, ObjectName is not bound at
            ' all.
            If AutomaticTimeSync.Recipients.Elements.Contains(Prop) Then

                AddViewModelPropertyWithReference(AutomaticTimeSync.RecipientNames(AutomaticTimeSync.Recipients.Elements.IndexOf(Prop)), New GenericProperty(Of String)(Me, NameOf(ObjectName)))
            ElseIf AutomaticTimeSync.UtcRecipients.Elements.Contains(Prop) Then

                AddViewModelPropertyWithReference(AutomaticTimeSync.UtcRecipientNames(AutomaticTimeSync.UtcRecipients.Elements.IndexOf(Prop)), New GenericProperty(Of String)(Me, NameOf(ObjectName)))
            End If
        End If

        AddViewModelPropertyWithReference(Prop.Type, New GenericProperty(Of BacnetRecipientType)(Me, NameOf(RecipientType)))
        AddViewModelPropertyWithReference(Prop.DeviceObjectInstance, New GenericProperty(Of Integer)(Me, NameOf(DeviceInstance)))
        AddViewModelPropertyWithReference(Prop.Network, New GenericProperty(Of Integer)(Me, NameOf(NetworkNumber)))
        ' AddressType and MSTPAddress are both linked to MacAddressLength, so the callbacks must
        ' tell them apart by the view property's name.
        AddViewModelPropertyWithReference(Prop.MacAddressLength, New GenericProperty(Of BacnetRecipientAddressType)(Me, NameOf(AddressType)), NameOf(OnModelMacAddressValueChanged), NameOf(OnViewMacAddressValueChanged))
        AddViewModelPropertyWithReference(Prop.MacAddressLength, New GenericProperty(Of Integer)(Me, NameOf(MSTPAddress)), NameOf(OnModelMacAddressValueChanged), NameOf(OnViewMacAddressValueChanged))
        ' IPAddress is linked to the whole MAC byte list. The conversion callbacks read and write
        ' its first four elements.
        AddViewModelPropertyWithReference(Prop.MacAddress, New GenericProperty(Of String)(Me, NameOf(IPAddress)), NameOf(OnModelMacAddressValueChanged), NameOf(OnViewMacAddressValueChanged))
        AddViewModelPropertyWithReference(Prop.MacAddressPort, New GenericProperty(Of Integer)(Me, NameOf(IPPort)))

        ' Sets the initial active or inactive state of each field from the recipient type that was
        ' loaded.
        UpdateConfigurationAfterRecipientTypeChanged()

    End Sub


    Private Shared Function GetRecipientName(prop As BacnetRecipientProperty) As String
        ' Used when the owner is not an automatic time sync resource or the property is in neither
        ' recipient list.
        Dim RecipientName As String = "Recipient"
        If TypeOf prop.ResourceOwner Is BacnetAutomaticTimeSyncResource Then
            Dim AutomaticTimeSync = DirectCast(prop.ResourceOwner, BacnetAutomaticTimeSyncResource)
            If AutomaticTimeSync.Recipients.Elements.Contains(prop) Then

                RecipientName = AutomaticTimeSync.RecipientNames.Elements(AutomaticTimeSync.Recipients.Elements.IndexOf(prop)).Value
            ElseIf AutomaticTimeSync.UtcRecipients.Elements.Contains(prop) Then

                RecipientName = AutomaticTimeSync.UtcRecipientNames.Elements(AutomaticTimeSync.UtcRecipients.Elements.IndexOf(prop)).Value
            End If
        End If

        Return RecipientName
    End Function

    Private Sub OnModelMacAddressValueChanged(ByVal viewProperty As ObjectProperty, ByVal modelProperty As ObjectProperty)
        Dim Prop = DirectCast(Me.ModelObject, BacnetRecipientProperty)

        Dim CurrentMac = Prop.MacAddress

        ' Select Case True runs only the branch whose view property name matches, so one callback
        ' can serve three bindings.
        Select Case True
            Case viewProperty.Name.Equals(NameOf(AddressType))
                ' A MAC length of 1 means MS/TP, and any other length is shown as IP.
                viewProperty.FastSetValue(If(CInt(modelProperty.Value) = 1, BacnetRecipientAddressType.MSTP, BacnetRecipientAddressType.IP))

            Case viewProperty.Name.Equals(NameOf(IPAddress))
                viewProperty.FastSetValue(New Net.IPAddress({CByte(CurrentMac.Elements(0).Value), CByte(CurrentMac.Elements(1).Value), CByte(CurrentMac.Elements(2).Value), CByte(CurrentMac.Elements(3).Value)}).ToString)

            Case viewProperty.Name.Equals(NameOf(MSTPAddress))
                ' When the length is 1, the MS/TP address is the first MAC byte. Otherwise it
                ' shows 0.
                viewProperty.FastSetValue(If(CInt(modelProperty.Value) = 1, CurrentMac.Elements(0).Value, 0))

        End Select


    End Sub

    Private Sub OnViewMacAddressValueChanged(ByVal viewProperty As ObjectProperty, ByVal modelProperty As ObjectProperty)
        Dim Prop = DirectCast(Me.ModelObject, BacnetRecipientProperty)

        Dim CurrentMac = Prop.MacAddress

        Select Case True
            Case viewProperty.Name.Equals(NameOf(AddressType))
                ' Choosing MSTP sets the MAC length to 1. Any other choice sets it to 6.
                modelProperty.FastSetValue(If(Object.Equals(viewProperty.Value, BacnetRecipientAddressType.MSTP), 1, 6))

            Case viewProperty.Name.Equals(NameOf(IPAddress))
                Dim Addr As Net.IPAddress = Nothing
                ' Text that does not parse leaves the MAC bytes unchanged. On success, only bytes
                ' 0 through 3 are copied.
                If Net.IPAddress.TryParse(CStr(viewProperty.Value), Addr) Then
                    CurrentMac.Elements(0).FastSetValue(Addr.GetAddressBytes()(0))
                    CurrentMac.Elements(1).FastSetValue(Addr.GetAddressBytes()(1))
                    CurrentMac.Elements(2).FastSetValue(Addr.GetAddressBytes()(2))
                    CurrentMac.Elements(3).FastSetValue(Addr.GetAddressBytes()(3))
                End If
            Case viewProperty.Name.Equals(NameOf(MSTPAddress))
                ' The MS/TP address is stored in MAC element 0, the same byte that
                ' OnModelMacAddressValueChanged reads back.
                CurrentMac.Elements(0).FastSetValue(viewProperty.Value)

        End Select

    End Sub

    Private Function ShouldHandleChange(e As PropertyValueChangedEventArgs) As Boolean
        If ManualChange Then
            'we already handled manually, no reason to listen to side effects
            Return False
        End If

        ' A change whose old and new values are equal triggers no attribute updates.
        If Object.Equals(e.RootEvent.OldValue, e.RootEvent.NewValue) Then
            Return False
        End If

        Return True

    End Function

    Protected Overrides Sub OnPropertyChanged(e As PropertyValueChangedEventArgs)
        If ShouldHandleChange(e) Then
            ' Finally clears ManualChange even if an update throws, so later edits are still
            ' handled.
            Try
                Select Case True
                    Case e.RootEvent.Property Is RecipientType
                        ManualChange = True
                        UpdateConfigurationAfterRecipientTypeChanged()
                    Case e.RootEvent.Property Is AddressType
                        ManualChange = True
                        UpdateConfigurationAfterAddressTypeChanged()
                End Select
            Finally
                ManualChange = False
            End Try
        End If 'ShouldHandleChange
        ' The event is always forwarded to the base class, whether or not it was handled here.
        MyBase.OnPropertyChanged(e)
    End Sub

#Region "Property Updates"

    ''' <summary>
    ''' Recipient type affects every recipient field, so all six attribute updates run.
    ''' </summary>
    Protected Overridable Sub UpdateConfigurationAfterRecipientTypeChanged()

        UpdateDeviceInstanceAttributes()
        UpdateNetworkNumberAttributes()
        UpdateAddressTypeAttributes()
        UpdateMSTPAddressAttributes()
        UpdateIPAddressAttributes()
        UpdateIPPortAttributes()

    End Sub

    ''' <summary>
    ''' Address type only affects the MS/TP address, the IP address and the port.
    ''' </summary>
    Protected Overridable Sub UpdateConfigurationAfterAddressTypeChanged()

        UpdateMSTPAddressAttributes()
        UpdateIPAddressAttributes()
        UpdateIPPortAttributes()

    End Sub

    Protected Overridable Sub UpdateConfigurationAttributes()
        UpdateDeviceInstanceAttributes()
        UpdateNetworkNumberAttributes()
        UpdateAddressTypeAttributes()
        UpdateMSTPAddressAttributes()
        UpdateIPAddressAttributes()
        UpdateIPPortAttributes()

    End Sub

    Protected Overridable Sub UpdateDeviceInstanceAttributes()
        ' The device instance is active only for device recipients.
        DeviceInstance.AddAttribute(New OperationalAttribute(RecipientType.Value = BacnetRecipientType.Device))
    End Sub

    Protected Overridable Sub UpdateNetworkNumberAttributes()
        ' The network number is active for Address and RemoteBroadcast recipients.
        NetworkNumber.AddAttribute(New OperationalAttribute(RecipientType.Value = BacnetRecipientType.Address OrElse RecipientType.Value = BacnetRecipientType.RemoteBroadcast))
    End Sub

    Protected Overridable Sub UpdateAddressTypeAttributes()
        ' The address type can be chosen only for Address recipients.
        AddressType.AddAttribute(New OperationalAttribute(RecipientType.Value = BacnetRecipientType.Address))
    End Sub

    Protected Overridable Sub UpdateMSTPAddressAttributes()
        ' The MS/TP address needs both an Address recipient and the MSTP address type.
        MSTPAddress.AddAttribute(New OperationalAttribute(RecipientType.Value = BacnetRecipientType.Address AndAlso AddressType.Value = BacnetRecipientAddressType.MSTP))
    End Sub

    Protected Overridable Sub UpdateIPAddressAttributes()
        IPAddress.AddAttribute(New OperationalAttribute(RecipientType.Value = BacnetRecipientType.Address AndAlso AddressType.Value = BacnetRecipientAddressType.IP))
    End Sub

    Protected Overridable Sub UpdateIPPortAttributes()
        ' The port shares the IP address condition because both describe a BACnet/IP destination.
        IPPort.AddAttribute(New OperationalAttribute(RecipientType.Value = BacnetRecipientType.Address AndAlso AddressType.Value = BacnetRecipientAddressType.IP))
    End Sub

#End Region

#Region "Validation Handlers"

    Protected Sub OnValidateIPAddress(ByVal prop As ObjectProperty, ByVal value As String)
        Dim Valid As Boolean = False
        Try
            Dim Addr As System.Net.IPAddress = Nothing
            If System.Net.IPAddress.TryParse(value, Addr) Then

                Select Case Addr.AddressFamily
                    Case Net.Sockets.AddressFamily.InterNetwork
                        Valid = value.Contains(".")

                End Select
            End If

        Catch ex As Exception
            'consider invalid

        End Try

        If Not Valid Then
            ' Blank input and malformed input are reported with different messages. Both reject
            ' the value by throwing.
            If value.Trim.Length = 0 Then
                Throw New Exception("Invalid value")
            Else
                Throw New Exception("Invalid IP address format")
            End If
        End If

    End Sub

#End Region

#End Region

End Class

End Namespace
