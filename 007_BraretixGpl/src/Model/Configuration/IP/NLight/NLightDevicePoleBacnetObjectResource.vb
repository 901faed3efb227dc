' Base for nLight BACnet object resources tied to one pole of a device. It adds a pole number
' property and keeps the short object name in step with it. InitializeProperties registers the
' PoleNumber property, sets the short name from the feature and pole number, then saves. The pole
' number is read-only except between BeginUpdate and EndUpdate. Any real change of its value
' rebuilds the short name through GetShortFormatFeature.
Imports System
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP.NLight
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Shared.Collections
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Xml

Namespace Model.Configuration.IP.NLight

   ''' <summary>
   ''' Represents a nLight Pole BACnet Object resource
   ''' </summary>
   <Serializable()>
   <ObjectXmlReader(GetType(NLightDevicePoleBacnetObjectResourceXmlReader))>
   Public MustInherit Class NLightDevicePoleBacnetObjectResource
      Inherits NLightDeviceBacnetObjectResource
      Implements INLightPoleFeatureResource


      <DisplayName("Pole number")>
      <ReadOnlyProperty(True)>
      <Category("nLight Properties")>
      <BindableProperty(False)>
      <XmlElementName("Pole")>
      <DefaultValue(1)>
      Public ReadOnly Property PoleNumberProperty As GenericProperty(Of Integer) Implements INLightPoleFeatureResource.PoleNumberProperty
         Get
            ' Returns the property registered under "PoleNumber" in InitializeProperties, so it
            ' can only be used after that method has run.
            Return DirectCast(Properties("PoleNumber"), GenericProperty(Of Integer))
         End Get
      End Property


      Public Sub New(index As Integer)
         MyBase.New(index)
      End Sub

      Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
         MyBase.New(info, context)
      End Sub

      ''' <summary>
      ''' Initializes the properties of the resource.
      ''' </summary>
      ''' <remarks>To be overriden in derived classes.</remarks>
      Protected Overrides Sub InitializeProperties()
         MyBase.InitializeProperties()

         Properties.Add(New GenericProperty(Of Integer)(Me, "PoleNumber"))

         ' The name is built from the feature's short name and the current pole number: a short
         ' name N with pole 2 gives "NP2". A feature not marked pole-applicable gives an empty
         ' name.
         Me.ShortObjectName.FastSetValue(NLightFeatureHelper.ShortFormatPoleFeature(Feature, PoleNumberProperty.Value))

         Save()
      End Sub

      Public Overrides Sub BeginUpdate()

         MyBase.BeginUpdate()

         ' Dropping the read-only flag makes the pole number editable only inside an update block;
         ' EndUpdate puts it back.
         Me.PoleNumberProperty.RemoveAttribute(Of ReadOnlyPropertyAttribute)()

      End Sub

      Public Overrides Sub EndUpdate()

         ' The read-only flag is restored before the base ends the update, so the property is
         ' locked again by the time the base finishes.
         Me.PoleNumberProperty.AddAttribute(New ReadOnlyPropertyAttribute(True))

         MyBase.EndUpdate()
      End Sub

      Protected Overrides Sub OnResourcePropertyChanged(e As ResourcePropertyChangedEventArgs)
         ' Only a real value change of the pole number refreshes the short name; the base handler
         ' still runs for every event.
         If e.RootEvent.ValueChanged AndAlso e.RootEvent.Property Is Me.PoleNumberProperty Then
            Me.OnPoleNumberChanged(e)
         End If

         MyBase.OnResourcePropertyChanged(e)
      End Sub

      Private Sub OnPoleNumberChanged(e As ResourcePropertyChangedEventArgs)

         Me.ShortObjectName.FastSetValue(Me.GetShortFormatFeature())

      End Sub

      Protected Overrides Function GetShortFormatFeature() As String
         ' Overrides the base short name so it includes the pole: short name N with pole 3 gives
         ' "NP3".
         Return NLightFeatureHelper.ShortFormatPoleFeature(Me.Feature, Me.PoleNumberProperty.Value)
      End Function

   End Class
End Namespace
