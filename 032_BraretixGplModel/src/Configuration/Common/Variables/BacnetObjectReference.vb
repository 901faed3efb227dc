' Describes one property of a BACnet object and writes it to XML in a compact form.
' BacnetObjectReference keeps six named GenericProperty values, which InitializeProperties
' registers and each getter reads back by name. ToObjectPropertyReference turns those values into
' a network ObjectPropertyReference. BacnetObjectReferenceXmlWriter, bound to the class through
' the ObjectXmlWriter attribute, merges object type and instance into one ObjectIdentifier
' element, writes the device only when the local device is not used, and drops an array index of
' -1. The local-device case resolves differently on each path: the XML gets
' DeviceUniversalIdentifier, while the live reference gets the caller's device instance.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports System.Xml
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Xml
Imports netdat = Braretix.Network.Data.Bacnet

Namespace Configuration.Common.Variables

#Region "xml"
  Public Class BacnetObjectReferenceXmlWriter
    Inherits ComponentXmlWriter

    Public Shadows Property ObjectToWrite As BacnetObjectReference
      Get
        Return DirectCast(MyBase.ObjectToWrite, BacnetObjectReference)
      End Get
      Set(value As BacnetObjectReference)
        MyBase.ObjectToWrite = value
      End Set
    End Property

    Public Overrides Function CanWrite(objectType As Type) As Boolean
      Return GetType(BacnetObjectReference).IsAssignableFrom(objectType)
    End Function

    ''' <summary>
    ''' Called once per property. Branches that reach Exit Sub have written their element. Branches
    ''' that fall through to End Sub write nothing, so DeviceInstance while the local device is
    ''' used, ObjectInstance, and PropertyArrayIndex at -1 never reach the base writer.
    ''' </summary>
    Protected Overrides Sub WritePropertyToXmlNode(prop As ObjectProperty, node As XmlNode)

      If prop Is ObjectToWrite.DeviceInstance Then
        If Not ObjectToWrite.UseLocalDevice.Value Then
          ' With device instance 12 this writes "Device,12" under DeviceIdentifier.
          XmlTools.WriteElementValueFromPath(node, "DeviceIdentifier",
                                             String.Format("{0},{1}", "Device", ObjectToWrite.DeviceInstance.Value.ToString))
          Exit Sub
        End If

      ElseIf prop Is ObjectToWrite.ObjectType Then

        Dim instance = ObjectToWrite.ObjectInstance.Value
        ' For the local device object the stored instance is replaced, so type Device with
        ' UseLocalDevice on is written with DeviceUniversalIdentifier whatever ObjectInstance
        ' holds.
        If ObjectToWrite.UseLocalDevice.Value AndAlso ObjectToWrite.ObjectType.Value = netdat.ObjectType.Device Then
          instance = BacnetObjectReference.DeviceUniversalIdentifier
        End If

        XmlTools.WriteElementValueFromPath(node, "ObjectIdentifier",
                                           String.Format("{0},{1}", ObjectToWrite.ObjectType.Value.ToString, instance.ToString))
        Exit Sub

      ElseIf prop Is ObjectToWrite.ObjectInstance Then

        'ignore this prop (already treated with ObjectType prop)

      ElseIf prop Is ObjectToWrite.PropertyArrayIndex Then
        ' -1, the declared default, stands for no array index and is left out of the XML.
        If ObjectToWrite.PropertyArrayIndex.Value <> -1 Then
          MyBase.WritePropertyToXmlNode(prop, node)
          Exit Sub
        End If

      Else
        MyBase.WritePropertyToXmlNode(prop, node)
      End If

    End Sub

  End Class
#End Region

  <Serializable,
   ObjectXmlWriter(GetType(BacnetObjectReferenceXmlWriter))>
  Public Class BacnetObjectReference
    Inherits Braretix.Shared.Properties.Component

    ''' <summary>
    ''' Serves as the upper bound of both instance ranges and as the instance written to XML for the
    ''' local device object.
    ''' </summary>
    Public Const DeviceUniversalIdentifier As Integer = 4194303

#Region "properties"

    <Browsable(False),
    XmlVisible(False),
    Operational(False)>
    Overrides ReadOnly Property Name As GenericProperty(Of String)
      Get
        Return MyBase.Name
      End Get
    End Property
    ''' <summary>
    ''' Not written to XML itself; its effect shows in the writer through the missing
    ''' DeviceIdentifier and the substituted instance.
    ''' </summary>
    <DisplayName("Use local device"), DefaultValue(False), XmlVisible(False), Browsable(False)>
    ReadOnly Property UseLocalDevice As GenericProperty(Of Boolean)
      Get
        Return DirectCast(Properties("UseLocalDevice"), GenericProperty(Of Boolean))
      End Get
    End Property
    <DisplayName("Device instance"), DefaultValue(0), Range(0, DeviceUniversalIdentifier)>
    ReadOnly Property DeviceInstance As GenericProperty(Of Integer)
      Get
        Return DirectCast(Properties("DeviceInstance"), GenericProperty(Of Integer))
      End Get
    End Property
    <DisplayName("Object type"), DefaultValue(netdat.ObjectType.AnalogValue), CustomEnumProvider("", False, False, True), ValueRepresentationAttribute(ValueRepresentation.Name)>
    ReadOnly Property ObjectType As GenericProperty(Of ObjectType)
      Get
        Return DirectCast(Properties("ObjectType"), GenericProperty(Of ObjectType))
      End Get
    End Property
    <DisplayName("Object instance"), DefaultValue(1), Range(0, DeviceUniversalIdentifier)>
    ReadOnly Property ObjectInstance As GenericProperty(Of Integer)
      Get
        Return DirectCast(Properties("ObjectInstance"), GenericProperty(Of Integer))
      End Get
    End Property
    <DisplayName("Property identifier"), CustomEnumProvider("OnGetPropertyIdentifiersForObject", False, True, True), DefaultValue(netdat.PropertyIdentifier.PresentValue), ValueRepresentationAttribute(ValueRepresentation.Name)>
    ReadOnly Property PropertyIdentifier As GenericProperty(Of PropertyIdentifier)
      Get
        Return DirectCast(Properties("PropertyIdentifier"), GenericProperty(Of PropertyIdentifier))
      End Get
    End Property
    <DisplayName("Property array index"), DefaultValue(-1), Operational(False)>
    ReadOnly Property PropertyArrayIndex As GenericProperty(Of Integer)
      Get
        Return DirectCast(Properties("PropertyArrayIndex"), GenericProperty(Of Integer))
      End Get
    End Property

#End Region


#Region "initialize"
    Public Sub New()
      MyBase.New()
    End Sub
    ''' <summary>
    ''' Deserialization constructor that goes with the Serializable attribute; it only forwards to
    ''' the base.
    ''' </summary>
    Protected Sub New(info As SerializationInfo, context As StreamingContext)
      MyBase.New(info, context)
    End Sub

    ''' <summary>
    ''' Each name must match the key its getter looks up in Properties, with the same generic type,
    ''' or that getter's DirectCast fails.
    ''' </summary>
    Protected Overrides Sub InitializeProperties()
      MyBase.InitializeProperties()
      AddProperty(New GenericProperty(Of Boolean)(Me, "UseLocalDevice"))
      AddProperty(New GenericProperty(Of Integer)(Me, "DeviceInstance"))
      AddProperty(New GenericProperty(Of ObjectType)(Me, "ObjectType"))
      AddProperty(New GenericProperty(Of Integer)(Me, "ObjectInstance"))
      AddProperty(New GenericProperty(Of PropertyIdentifier)(Me, "PropertyIdentifier"))
      AddProperty(New GenericProperty(Of Integer)(Me, "PropertyArrayIndex"))
    End Sub
    Protected Overrides Sub OnPropertyChanged(e As PropertyValueChangedEventArgs)
      MyBase.OnPropertyChanged(e)
      ' A new object type changes what the instance and the property identifier refer to, so
      ' change notifications are raised on both.
      If e.Property Is ObjectType Then

        ObjectInstance.NotifyValueChanged(ObjectInstance, Nothing)
        PropertyIdentifier.NotifyValueChanged(PropertyIdentifier, Nothing)

      ElseIf e.Property Is UseLocalDevice Then

        ' DeviceInstance is flagged non-operational while the local device is used, since the XML
        ' writer skips it then.
        DeviceInstance.AddAttribute(New OperationalAttribute(Not UseLocalDevice.Value))

      End If
    End Sub

#End Region

    ''' <summary>
    ''' Example: with UseLocalDevice on, ObjectType Device and deviceInstance 1234, the identifier
    ''' is Device 1234 whatever ObjectInstance holds; any other combination uses ObjectType and
    ''' ObjectInstance unchanged. The DeviceInstance property is not read here, and
    ''' PropertyArrayIndex is passed on as is, -1 included.
    ''' </summary>
    Public Function ToObjectPropertyReference(deviceInstance As Integer) As ObjectPropertyReference

      Dim oid As ObjectIdentifier
      If UseLocalDevice.Value AndAlso ObjectType.Value = netdat.ObjectType.Device Then
        oid = New ObjectIdentifier(netdat.ObjectType.Device, deviceInstance)
      Else
        oid = New ObjectIdentifier(ObjectType.Value, ObjectInstance.Value)
      End If

      Return New ObjectPropertyReference(oid, PropertyIdentifier.Value, PropertyArrayIndex.Value)

    End Function

  End Class

End Namespace
