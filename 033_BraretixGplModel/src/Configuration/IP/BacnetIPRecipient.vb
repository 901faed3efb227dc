' Configures where a notification goes: either a device identified by instance number, or an
' address made of a network number plus an MSTP or IP address. RecipientType, and for addresses
' AddressType, decide which of the other properties are operational. A change to either one makes
' OnPropertyChanged re-add an OperationalAttribute to each dependent property through the
' Update…Attributes methods. The ManualChange flag stays raised for the duration of that update so
' that property events raised meanwhile are not handled again. IP addresses go through
' OnValidateIPAddress, which accepts only dotted IPv4 text.
Imports System.ComponentModel
Imports System.Net
Imports System.Runtime.Serialization
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.ObjectRead

Namespace Configuration.IP
    ''' <summary>
    ''' Represents a Bacnet IP recipient
    ''' </summary>
    <Serializable>
    <XmlElementName("Recipient")>
    <ObjectXmlReader(GetType(BacnetIPRecipientXmlReader))>
    <ObjectXmlWriter(GetType(BacnetIPRecipientXmlWriter))>
    Public Class BacnetIPRecipient
        Inherits IPResourceOwnedComponent

        ''' <summary>
        ''' Reentrancy guard: not serialized, so it is always False after deserialization.
        ''' </summary>
        <NonSerialized>
        Private m_ManualChange As Boolean

#Region " Public Properties "

        <Category("General")>
        <DisplayName("Name")>
        <XmlVisible(False)>
        Public Overrides ReadOnly Property Name As GenericProperty(Of String)
            Get
                Return MyBase.Name
            End Get
        End Property

        <Category("Recipient")>
        <DisplayName("Recipient type")>
        <XmlVisible(False)>
        Public ReadOnly Property RecipientType As GenericProperty(Of BacnetIPRecipientType)
            Get
                Return CType(Properties("RecipientType"), GenericProperty(Of BacnetIPRecipientType))
            End Get
        End Property

        ''' <summary>
        ''' Operational only when RecipientType is Device. Accepted values are 1 to 4194303.
        ''' </summary>
        <Category("Recipient")>
        <DisplayName("Device instance")>
        <DefaultValue(1)>
        <Range(1, 4194303)>
        Public ReadOnly Property DeviceInstance As GenericProperty(Of Integer)
            Get
                Return CType(Properties("DeviceInstance"), GenericProperty(Of Integer))
            End Get
        End Property

        ''' <summary>
        ''' Operational for Address and RemoteBroadcast recipient types.
        ''' </summary>
        <Category("Recipient")>
        <DisplayName("Network number")>
        <DefaultValue(0)>
        <Range(0, 65535)>
        <Operational(False)>
        <XmlElementPath("Address")>
        <XmlElementName("NetworkNumber")>
        Public ReadOnly Property NetworkNumber As GenericProperty(Of Integer)
            Get
                Return CType(Properties("NetworkNumber"), GenericProperty(Of Integer))
            End Get
        End Property

        <Category("Recipient")>
        <DisplayName("Address type")>
        <DefaultValue(0)>
        <Range(0, 65535)>
        <Operational(False)>
        <XmlVisible(False)>
        Public ReadOnly Property AddressType As GenericProperty(Of BacnetIPRecipientAddressType)
            Get
                Return CType(Properties("AddressType"), GenericProperty(Of BacnetIPRecipientAddressType))
            End Get
        End Property

        ''' <summary>
        ''' Operational only for an Address recipient whose AddressType is MSTP. Accepted values are
        ''' 0 to 127.
        ''' </summary>
        <Category("Recipient")>
        <DisplayName("MSTP Address")>
        <Operational(False)>
        <Range(0, 127)>
        Public ReadOnly Property MSTPAddress As GenericProperty(Of Integer)
            Get
                Return CType(Properties("MSTPAddress"), GenericProperty(Of Integer))
            End Get
        End Property

        <Category("Recipient")>
        <DisplayName("IP Address")>
        <Operational(False)>
        <DefaultValue("0.0.0.0")>
        <CustomValidator("OnValidateIPAddress")>
        Public ReadOnly Property IPAddress As GenericProperty(Of String)
            Get
                Return CType(Properties("IPAddress"), GenericProperty(Of String))
            End Get
        End Property

        ''' <summary>
        ''' Operational under the same condition as IPAddress.
        ''' </summary>
        <Category("Recipient")>
        <DisplayName("IP Port")>
        <DefaultValue(47808)>
        <Range(0, 65535)>
        <Operational(False)>
        <XmlVisible(False)>
        Public ReadOnly Property IPPort As GenericProperty(Of Integer)
            Get
                Return CType(Properties("IPPort"), GenericProperty(Of Integer))
            End Get
        End Property

        Protected Property ManualChange As Boolean
            Get
                Return m_ManualChange
            End Get
            Set(value As Boolean)
                m_ManualChange = value
            End Set
        End Property

#End Region

#Region " Constructors "

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal name As String)
            MyBase.New(name)
        End Sub

        Public Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub


#End Region

#Region " Initialization "

        ''' <summary>
        ''' The names given here are the keys that the property getters read, so both must change
        ''' together.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()
            AddProperty(New GenericProperty(Of BacnetIPRecipientType)(Me, "RecipientType"))
            AddProperty(New GenericProperty(Of Integer)(Me, "DeviceInstance"))
            AddProperty(New GenericProperty(Of Integer)(Me, "NetworkNumber"))
            AddProperty(New GenericProperty(Of BacnetIPRecipientAddressType)(Me, "AddressType"))
            AddProperty(New GenericProperty(Of Integer)(Me, "MSTPAddress"))
            AddProperty(New GenericProperty(Of String)(Me, "IPAddress"))
            AddProperty(New GenericProperty(Of Integer)(Me, "IPPort"))
        End Sub

#End Region

#Region " Property event handlers "


        ''' <summary>
        ''' Skips changes that arrive while an attribute update is already running, and changes
        ''' whose old and new values are equal. Object.Equals also treats two Nothing values as
        ''' equal.
        ''' </summary>
        Private Function ShouldHandleChange(e As PropertyValueChangedEventArgs) As Boolean

            If ManualChange Then
                Return False
            ElseIf Object.Equals(e.RootEvent.OldValue, e.RootEvent.NewValue) Then
                Return False
            End If

            Return True
        End Function

        Private Function ShouldAutoUpdateProperties() As Boolean

            If Me.Resource IsNot Nothing AndAlso Me.Resource.InUpdate Then
                Return False
            ElseIf Me.Deserializing OrElse Me.InDeserializationProcess Then
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' Raises ManualChange before each update and clears it in Finally, so an exception cannot
        ''' leave later changes ignored. The base handler runs afterwards in every case, including
        ''' changes that were skipped.
        ''' </summary>
        Protected Overrides Sub OnPropertyChanged(e As PropertyValueChangedEventArgs)

            If Me.ShouldHandleChange(e) Then
                Try
                    Select Case True
                        Case e.RootEvent.Property Is Me.RecipientType
                            Me.ManualChange = True
                            Me.UpdateConfigurationAfterRecipientTypeChanged()

                        Case e.RootEvent.Property Is Me.AddressType
                            Me.ManualChange = True
                            Me.UpdateConfigurationAfterAddressTypeChanged()

                    End Select
                Finally
                    Me.ManualChange = False
                End Try
            End If

            MyBase.OnPropertyChanged(e)

        End Sub


        ''' <summary>
        ''' A recipient type change can alter every dependent property, so all six are recomputed.
        ''' </summary>
        Protected Overridable Sub UpdateConfigurationAfterRecipientTypeChanged()
            Me.UpdateDeviceInstanceAttributes()
            Me.UpdateNetworkNumberAttributes()
            Me.UpdateAddressTypeAttributes()
            Me.UpdateMSTPAddressAttributes()
            Me.UpdateIPAddressAttributes()
            Me.UpdateIPPortAttributes()
        End Sub

        ''' <summary>
        ''' AddressType affects only the MSTP address, IP address and IP port, so only those three
        ''' are recomputed.
        ''' </summary>
        Protected Overridable Sub UpdateConfigurationAfterAddressTypeChanged()
            Me.UpdateMSTPAddressAttributes()
            Me.UpdateIPAddressAttributes()
            Me.UpdateIPPortAttributes()
        End Sub

        ''' <summary>
        ''' Same six updates, in the same order, as a recipient type change. Overrides can use it to
        ''' refresh every attribute at once.
        ''' </summary>
        Protected Overridable Sub UpdateConfigurationAttributes()
            Me.UpdateDeviceInstanceAttributes()
            Me.UpdateNetworkNumberAttributes()
            Me.UpdateAddressTypeAttributes()
            Me.UpdateMSTPAddressAttributes()
            Me.UpdateIPAddressAttributes()
            Me.UpdateIPPortAttributes()
        End Sub

        Protected Overridable Sub UpdateDeviceInstanceAttributes()
            Me.DeviceInstance.AddAttribute(New OperationalAttribute(Me.RecipientType.Value = BacnetIPRecipientType.Device))
        End Sub

        Protected Overridable Sub UpdateNetworkNumberAttributes()
            ' For example, RecipientType Address makes NetworkNumber, AddressType, and then either
            ' MSTPAddress or IPAddress and IPPort operational, while DeviceInstance is not.
            Me.NetworkNumber.AddAttribute(New OperationalAttribute(Me.RecipientType.Value = BacnetIPRecipientType.Address OrElse Me.RecipientType.Value = BacnetIPRecipientType.RemoteBroadcast))
        End Sub

        Protected Overridable Sub UpdateAddressTypeAttributes()
            Me.AddressType.AddAttribute(New OperationalAttribute(Me.RecipientType.Value = BacnetIPRecipientType.Address))
        End Sub

        Protected Overridable Sub UpdateMSTPAddressAttributes()
            ' MSTPAddress and the IP pair are mutually exclusive because AddressType has a single
            ' value.
            Me.MSTPAddress.AddAttribute(New OperationalAttribute(Me.RecipientType.Value = BacnetIPRecipientType.Address AndAlso Me.AddressType.Value = BacnetIPRecipientAddressType.MSTP))
        End Sub

        Protected Overridable Sub UpdateIPAddressAttributes()
            Me.IPAddress.AddAttribute(New OperationalAttribute(Me.RecipientType.Value = BacnetIPRecipientType.Address AndAlso Me.AddressType.Value = BacnetIPRecipientAddressType.IP))
        End Sub

        Protected Overridable Sub UpdateIPPortAttributes()
            Me.IPPort.AddAttribute(New OperationalAttribute(Me.RecipientType.Value = BacnetIPRecipientType.Address AndAlso Me.AddressType.Value = BacnetIPRecipientAddressType.IP))
        End Sub

        Protected Sub OnValidateIPAddress(ByVal prop As ObjectProperty, ByVal value As String)
            Dim valid As Boolean = False
            Try
                Dim address As System.Net.IPAddress = Nothing
                If System.Net.IPAddress.TryParse(value, address) Then
                    Select Case address.AddressFamily
                        Case Net.Sockets.AddressFamily.InterNetwork
                            valid = value.Contains(".")

                        Case Else

                    End Select
                End If
            Catch ex As Exception
            End Try

            ' Blank input gets "Invalid value", while non-blank text that failed the checks gets
            ' the format message.
            If Not valid Then
                If value.Trim().Length <> 0 Then
                    Throw New Exception("Invalid IP address format")
                Else
                    Throw New Exception("Invalid value")
                End If
            End If
        End Sub


#End Region

    End Class


End Namespace
