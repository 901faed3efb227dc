' Holds the settings sent to a device to start an M-Bus device discovery: the discovery mode, a
' meter address range, the allowed serial speeds and a cache-clear flag. Each setting is a
' GenericProperty registered by name in InitializeProperties and fetched back from Properties
' under the same name. A change to DiscoveryMode is routed through OnPropertyChanged to
' OnDiscoveryModeChanged, which sets the address range's operational and XML-visible attributes so
' that they are true only in Primary mode. ValidateProperties rejects an inverted range or an
' empty speed selection before the base checks run.
Imports Braretix.Shared.Properties
Imports System.ComponentModel
Imports Braretix.Shared
Imports Braretix.Shared.ObjectWrite.Xml
Imports System.Collections.Generic
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP.MBus

Namespace Model.Configuration.IP.MBus

   <XmlElementNameAttribute("Discovery"), ObjectXmlWriterAttribute(GetType(MBusDeviceDiscoveryRequestParametersXmlWriter))>
   Public Class MBusDeviceDiscoveryRequestParameters
      Inherits Braretix.Shared.Properties.Component

      ''' <summary>
      ''' Name is marked non-operational and hidden from XML; the getter just returns the base
      ''' property, so the override exists to carry these attributes.
      ''' </summary>
      <OperationalAttribute(False, PropertyOperationState.All), XmlVisibleAttribute(False)>
      Public Overrides ReadOnly Property Name As GenericProperty(Of String)
         Get
            Return MyBase.Name
         End Get
      End Property

      <CategoryAttribute("Address"), DisplayNameAttribute("Discovery Mode"), ValueRepresentationAttribute(ValueRepresentation.StringRepresentation)>
      Public ReadOnly Property DiscoveryMode As GenericProperty(Of MBusDiscoveryMode)
         Get
            ' Each key here must match the name given to AddProperty in InitializeProperties, or
            ' the getter finds no property.
            Return Properties("DiscoveryMode")
         End Get
      End Property

      <CategoryAttribute("Address"), DisplayNameAttribute("Meter Address (low)"), RangeAttribute(0, 250)>
      Public ReadOnly Property MeterLow As GenericProperty(Of Byte)
         Get
            Return Properties("MeterLow")
         End Get
      End Property

      <CategoryAttribute("Address"), DisplayNameAttribute("Meter Address (high)"), DefaultValue(CByte(250)), RangeAttribute(0, 250)>
      Public ReadOnly Property MeterHigh As GenericProperty(Of Byte)
         Get
            Return Properties("MeterHigh")
         End Get
      End Property

      ''' <summary>
      ''' The choices offered for this flags property come from OnGetCommunicationSpeeds, not from
      ''' the full enum.
      ''' </summary>
      <CategoryAttribute("Speed"), DisplayNameAttribute("Communication Speeds"), DefaultValue(1), CustomEnumProviderAttribute("OnGetCommunicationSpeeds")>
      Public ReadOnly Property CommunicationSpeeds As GenericProperty(Of MBusSerialSpeedFlags)
         Get
            Return Properties("CommunicationSpeeds")
         End Get
      End Property

      <CategoryAttribute("Options"), DisplayNameAttribute("Clear Device Cache"), DefaultValue(False)>
      Public ReadOnly Property ClearCache As GenericProperty(Of Boolean)
         Get
            Return Properties("ClearCache")
         End Get
      End Property

      Public Sub New()
         MyBase.New()
      End Sub

      Protected Overrides Sub InitializeProperties()
         MyBase.InitializeProperties()

         ' The fixed display name is set and saved before the other properties are added.
         Name.Value = "Discovery Parameters"
         Name.Save()

         MyBase.AddProperty(New GenericProperty(Of MBusDiscoveryMode)(Me, "DiscoveryMode"))
         MyBase.AddProperty(New GenericProperty(Of Byte)(Me, "MeterLow"))
         MyBase.AddProperty(New GenericProperty(Of Byte)(Me, "MeterHigh"))
         MyBase.AddProperty(New GenericProperty(Of MBusSerialSpeedFlags)(Me, "CommunicationSpeeds"))
         MyBase.AddProperty(New GenericProperty(Of Boolean)(Me, "ClearCache"))
      End Sub

      Protected Overrides Sub OnPropertyChanged(e As PropertyValueChangedEventArgs)
         ' The check is by reference on the root event's property, so only a change that starts at
         ' DiscoveryMode updates the address attributes; the base handler still runs for every
         ' change.
         If e.RootEvent.Property Is DiscoveryMode Then
            OnDiscoveryModeChanged(e)
         End If

         MyBase.OnPropertyChanged(e)
      End Sub

      Private Sub OnDiscoveryModeChanged(e As PropertyValueChangedEventArgs)
         ' Each attribute gets True only in Primary mode; in any other mode MeterLow and MeterHigh
         ' become non-operational and not XML-visible.
         MeterLow.AddAttribute(New OperationalAttribute(DiscoveryMode.Value = MBusDiscoveryMode.Primary))
         MeterLow.AddAttribute(New XmlVisibleAttribute(DiscoveryMode.Value = MBusDiscoveryMode.Primary))

         MeterHigh.AddAttribute(New OperationalAttribute(DiscoveryMode.Value = MBusDiscoveryMode.Primary))
         MeterHigh.AddAttribute(New XmlVisibleAttribute(DiscoveryMode.Value = MBusDiscoveryMode.Primary))
      End Sub

      Public Overrides Sub ValidateProperties()
         ' Equal bounds pass: low 5 with high 5 is accepted, while low 10 with high 5 throws.
         If (MeterLow.Value > MeterHigh.Value) Then
            Throw New Configuration.InvalidConfigurationException($"{MeterLow.DisplayName} value {MeterLow.Value} must be lower or equal to {MeterHigh.DisplayName} value {MeterHigh.Value}")
         End If

         ' A value of zero means no speed flag is set.
         If (CommunicationSpeeds.Value = 0) Then
            Throw New Configuration.InvalidConfigurationException($"Select at least one {CommunicationSpeeds.DisplayName}")
         End If

         ' Base validation runs only after both local checks pass.
         MyBase.ValidateProperties()
      End Sub

      Protected Function OnGetCommunicationSpeeds(prop As ObjectProperty) As List(Of PropertyEnumMember)
         Dim speeds = New List(Of PropertyEnumMember)()
         For Each speed As Object In [Enum].GetValues(GetType(MBusSerialSpeedFlags))
            ' An enum value is kept only if it shares no bit with Speed19200 or Speed38400, so
            ' those two speeds, and any combined value containing either, are never offered.
            If ((speed And (MBusSerialSpeedFlags.Speed19200 Or MBusSerialSpeedFlags.Speed38400)) = 0) Then
               speeds.Add(New PropertyEnumMember(speed))
            End If
         Next

         Return speeds
      End Function
   End Class
End Namespace
