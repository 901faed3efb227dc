Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports System.ComponentModel
Imports System.Net
Imports System.Text.RegularExpressions

Namespace Configuration.IP

    ''' <summary>
    '''   Models an IP remote device connected to a BACnet device/gateway.
    ''' </summary>
    <ObjectXmlWriter(GetType(ComponentXmlWriter)),
     ObjectXmlReader(GetType(BacnetIPRemoteDeviceInfoXmlReader)),
     XmlElementName("Device")>
    Public Class BacnetIPRemoteDeviceInfo
        Inherits [Shared].Properties.Component

        ''' <inheritdoc />
        <Category("General"), ReadOnlyProperty(True), Reportable(True)>
        Public Overrides ReadOnly Property Name As GenericProperty(Of String)
            Get
                Return MyBase.Name
            End Get
        End Property

        ''' <summary>
        '''   Gets the description.
        ''' </summary>
        <Category("General"), DefaultValue(""), PropertyDisplayName("Description"), ReadOnlyProperty(True), Reportable(True)>
        Public ReadOnly Property Description As GenericProperty(Of String)
            Get
                ' The key and the cast type must match the registration in InitializeProperties.
                ' CType throws if the stored property is of another type.
                Return CType(Properties("Description"), GenericProperty(Of String))
            End Get
        End Property

        ''' <summary>
        '''   Gets the location.
        ''' </summary>
        <Category("General"), DefaultValue(""), PropertyDisplayName("Location"), ReadOnlyProperty(True), Reportable(True)>
        Public ReadOnly Property Location As GenericProperty(Of String)
            Get
                Return CType(Properties("Location"), GenericProperty(Of String))
            End Get
        End Property

        ''' <summary>
        '''   Gets the MAC address.
        ''' </summary>
        <Category("BACnet"), PropertyDisplayName("MAC Address"), ReadOnlyProperty(True), Reportable(True)>
        Public ReadOnly Property MacAddress As GenericProperty(Of String)
            Get
                Return CType(Properties("MacAddress"), GenericProperty(Of String))
            End Get
        End Property

        ''' <summary>
        '''   Gets the model name.
        ''' </summary>
        <Category("BACnet"), PropertyDisplayName("Model Name"), ReadOnlyProperty(True), XmlVisible(False), Reportable(True)>
        Public ReadOnly Property Model As CustomGenericProperty(Of String)
            Get
                Return CType(Properties("Model"), CustomGenericProperty(Of String))
            End Get
        End Property

        ''' <summary>
        '''   Gets the ModelType.
        ''' </summary>
        <Browsable(False), ReadOnlyProperty(True)>
        Public ReadOnly Property ModelType As GenericProperty(Of String)
            Get
                Return CType(Properties("ModelType"), GenericProperty(Of String))
            End Get
        End Property

        ''' <summary>
        '''   Gets the model name of the device.
        ''' </summary>
        <Browsable(False), DefaultValue(""), ReadOnlyProperty(True)>
        Public ReadOnly Property ModelName As GenericProperty(Of String)
            Get
                Return CType(Properties("ModelName"), GenericProperty(Of String))
            End Get
        End Property

        ''' <summary>
        '''   Gets the BACnet instance number.
        ''' </summary>
        <Category("BACnet"), PropertyDisplayName("Device Instance"), ReadOnlyProperty(True), Reportable(True)>
        Public ReadOnly Property InstanceNumber As GenericProperty(Of Integer)
            Get
                Return CType(Properties("InstanceNumber"), GenericProperty(Of Integer))
            End Get
        End Property

        ''' <summary>
        '''   Gets the BACnet network number.
        ''' </summary>
        <Category("BACnet"), PropertyDisplayName("Network Number"), ReadOnlyProperty(True), Reportable(True)>
        Public ReadOnly Property NetworkNumber As GenericProperty(Of Integer)
            Get
                Return CType(Properties("NetworkNumber"), GenericProperty(Of Integer))
            End Get
        End Property

        ''' <summary>
        '''   Gets the address of the device.
        ''' </summary>
        <Category("BACnet"), PropertyDisplayName("Address"), ReadOnlyProperty(True), XmlVisible(False), Reportable(True)>
        Public ReadOnly Property Address As CustomGenericProperty(Of String)
            Get
                Return CType(Properties("Address"), CustomGenericProperty(Of String))
            End Get
        End Property

        ''' <summary>
        '''   Gets the IP address.
        ''' </summary>
        <Browsable(False), Category("BACnet"), PropertyDisplayName("IP Address"), ReadOnlyProperty(True)>
        Public ReadOnly Property IpAddress As GenericProperty(Of String)
            Get
                Return CType(Properties("IpAddress"), GenericProperty(Of String))
            End Get
        End Property

        ''' <summary>
        '''   Gets the IP port.
        ''' </summary>
        <Browsable(False), Category("BACnet"), PropertyDisplayName("IP Port"), ReadOnlyProperty(True)>
        Public ReadOnly Property IpPort As GenericProperty(Of String)
            Get
                Return CType(Properties("IpPort"), GenericProperty(Of String))
            End Get
        End Property

        ''' <summary>
        '''    Gets the list of BACnet objects.
        ''' </summary>
        <Browsable(False), Category("BACnet"), ReadOnlyProperty(True)>
        Public ReadOnly Property BacnetObjects As GenericProperty(Of ObjectPropertyContainerCollection(Of BacnetIPRemoteDeviceObjectInfo))
            Get
                Return CType(Properties("BacnetObjects"), GenericProperty(Of ObjectPropertyContainerCollection(Of BacnetIPRemoteDeviceObjectInfo)))
            End Get
        End Property

        ''' <summary>
        '''   Initializes a new instance of the <see cref="BacnetIPRemoteDeviceInfo"/> class.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <inheritdoc />
        Protected Overrides Sub InitializeProperties()
            ' The base properties are added first, so base members such as Name can be reached
            ' through Properties.
            MyBase.InitializeProperties()

            ' The order in which the properties are added defines the order in which they
            ' will be displayed in the property window (unless using categories).
            AddProperty(New GenericProperty(Of Integer)(Me, "InstanceNumber"))
            AddProperty(New GenericProperty(Of Integer)(Me, "NetworkNumber"))
            ' Address is not stored. It is worked out by GetAddress on every read from IpAddress,
            ' IpPort and MacAddress, so those must be set for it to show anything but "N/A".
            AddProperty(New CustomGenericProperty(Of String)(Me, "Address", AddressOf GetAddress))
            AddProperty(New GenericProperty(Of String)(Me, "IpAddress"))
            AddProperty(New GenericProperty(Of String)(Me, "IpPort"))
            AddProperty(New GenericProperty(Of String)(Me, "Description"))
            AddProperty(New GenericProperty(Of String)(Me, "Location"))
            ' Model is worked out by GetModel on every read, from ModelName, ModelType and the
            ' device templates.
            AddProperty(New CustomGenericProperty(Of String)(Me, "Model", AddressOf GetModel))
            AddProperty(New GenericProperty(Of String)(Me, "ModelType"))
            AddProperty(New GenericProperty(Of String)(Me, "ModelName"))
            AddProperty(New GenericProperty(Of String)(Me, "MacAddress"))
            ' Each instance gets its own empty collection, so BacnetObjects starts empty rather
            ' than Nothing.
            AddProperty(New GenericProperty(Of ObjectPropertyContainerCollection(Of BacnetIPRemoteDeviceObjectInfo))(Me, "BacnetObjects", New ObjectPropertyContainerCollection(Of BacnetIPRemoteDeviceObjectInfo)()))
            ' The objects know their device as their owner (the discovered objects are added by it).
            BacnetObjects.Value.SetOwner(Me)
        End Sub

        ''' <summary>
        '''   Gets the adequate model name for this device.
        ''' </summary>
        Protected Overridable Function GetModel() As String
            ' An explicit ModelName always wins over any name looked up from a template.
            If Not String.IsNullOrEmpty(ModelName.Value) Then
                Return ModelName.Value
            End If

            ' A missing ModelType is passed to the template lookup as an empty string, never as
            ' Nothing.
            Dim modelTypeValue = If(String.IsNullOrEmpty(ModelType.Value),
                                    String.Empty,
                                    ModelType.Value)
            Dim embeddedDeviceTemplate As DeviceTemplate = Nothing

            ' The first platform type that has a template for this model type decides the name, so
            ' the order of PlatformTypes matters when several match.
            For Each platformType In PlatformManager.PlatformTypes
                embeddedDeviceTemplate = DeviceTemplateManager.GetTemplateForModelType(platformType, modelTypeValue)

                If embeddedDeviceTemplate IsNot Nothing Then
                    Exit For
                End If
            Next

            If embeddedDeviceTemplate IsNot Nothing Then
                Return embeddedDeviceTemplate.ModelName
            End If

            ' With no template found, the raw ModelType is shown, which may itself be Nothing or
            ' empty.
            Return ModelType.Value
        End Function

        ''' <summary>
        '''   Returns the BACnet address of the device.
        ''' </summary>
        ''' <remarks>
        '''   For BACnet/IP, the address simply is the IP address and port number. 
        '''   The BACnet address is <c>n/a</c> as it is not required.
        ''' </remarks>
        Protected Overridable Function GetAddress() As String
            Dim ipAddressValue As IPAddress = Nothing
            Dim parsedPort As Integer

            If Net.IPAddress.TryParse(IpAddress.Value, ipAddressValue) AndAlso
               Integer.TryParse(IpPort.Value, parsedPort) Then
                Return $"{ipAddressValue}:{parsedPort}"
            End If

            ' A null MAC is matched as an empty string, because Regex.Match throws on Nothing.
            ' Only a single hex byte in brackets is accepted, in either case. For example, "[1a]"
            ' gives "26", while "[1A2B]" or "1A" falls through to "N/A".
            Dim macMatch = Regex.Match(If(MacAddress.Value, String.Empty), "^\[(?<HexValue>[A-F0-9]{2})\]$", RegexOptions.IgnoreCase)

            If macMatch.Success Then
                Return Convert.ToInt32(macMatch.Groups("HexValue").Value, 16).ToString()
            End If

            ' This is returned when neither the IP:port form nor the one-byte MAC form can be
            ' read.
            Return "N/A"
        End Function

    End Class
End Namespace
