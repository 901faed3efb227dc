' Defines XML readers and BACnet object and property info components for a remote BACnet/IP
' device. A BacnetIPRemoteDeviceObjectInfo holds an object type, an instance number and a
' collection of BacnetIPRemoteDeviceObjectPropertyInfo name/value pairs. Its ObjectName and
' Description are computed on demand from that collection and are neither serialized nor written
' to XML. Its Name is rewritten from SummarizedObjectIdentification whenever the type, instance or
' collection changes. When reading XML, the object reader turns the object type text into the enum
' and stores -1 when the text does not parse.
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Bacnet.ServiceParams
Imports Braretix.Shared.Properties
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.Tools
Imports System.ComponentModel
Imports System.Text

Namespace Configuration.IP
	'''<summary>XmlReader for <see cref="BacnetIPRemoteDeviceInfo"/>.</summary>
	Public Class BacnetIPRemoteDeviceInfoXmlReader
	Inherits ComponentXmlReader
   
#Region " Props Area "
   
	''' <summary>Gets or Sets the <see cref="BacnetIPRemoteDeviceInfo"/> associated to the reader.</summary>
	Public Shadows Property ObjectToRead As BacnetIPRemoteDeviceInfo
		Get
			' CType returns Nothing when the base holds Nothing, and throws when the base holds an
			' object of another type.
			Return CType(MyBase.ObjectToRead, BacnetIPRemoteDeviceInfo)
		End Get
		Set(value As BacnetIPRemoteDeviceInfo)
			MyBase.ObjectToRead = value
		End Set
	End Property
 
	Protected Overrides ReadOnly Property DefaultXmlTypeNameResolver As XmlTypeNameResolver
		Get
			' Type names in the XML are resolved against the assembly that contains this reader.
			Return New XmlTypeNameResolver(Reflection.Assembly.GetExecutingAssembly())
		End Get
	End Property
   
#End Region
   
#Region " Public Area "
   
	Public Overrides Function CanRead(objectType As Type) As Boolean
		' Accepts the info type itself and any type derived from it.
		Return GetType(BacnetIPRemoteDeviceInfo).IsAssignableFrom(objectType)
   End Function
   
#End Region

	End Class

	''' <summary>Serves as a Bacnet/IP remote device Info for reading purposes.</summary>
	Public Class BacnetIPRemoteDeviceObjectInfoXmlReader
	Inherits ComponentXmlReader
   
#Region " Props Area "
   
	''' <summary>Gets or Sets the <see cref="BacnetIPRemoteDeviceObjectInfo"/> associated to the reader.</summary>
	Public Shadows Property ObjectToRead As BacnetIPRemoteDeviceObjectInfo
		Get
			Return CType(MyBase.ObjectToRead, BacnetIPRemoteDeviceObjectInfo)
		End Get
		Set(value As BacnetIPRemoteDeviceObjectInfo)
			MyBase.ObjectToRead = value
		End Set
	End Property
   
#End Region
   
#Region " Public Area "
   
	Public Overrides Function CanRead(objectType As Type) As Boolean
		Return GetType(BacnetIPRemoteDeviceObjectInfo).IsAssignableFrom(objectType)
   End Function
   
   Protected Overrides Sub ReadPropertyFromXmlNode(prop As ObjectProperty, parentNode As XML.XmlNode)
      ' Checks by reference, so only the ObjectType property instance of the object being read
      ' takes this path. ObjectToRead must be set before reading starts.
      If prop Is ObjectToRead.ObjectType Then
         Dim objType As ObjectType
         ' The child node is found by the property's XML name. Its text is parsed ignoring case,
         ' so "analoginput" and "AnalogInput" give the same member.
         If [Enum].TryParse(Of ObjectType)(parentNode.SelectSingleNode(XmlAttributeResolver.GetXmlPropertyName(ObjectToRead.ObjectType)).InnerText, True, objType) Then
            prop.FastSetValue(objType)
         Else
            ' Text that does not parse stores the -1 sentinel instead of failing the read.
            prop.FastSetValue(BacnetIPRemoteDeviceObjectInfo.InvalidBacnetObjectType)
         End If
         ' Returning here keeps the base reader from reading ObjectType a second time.
         Return
      End If
      MyBase.ReadPropertyFromXmlNode(prop, parentNode)

   End Sub
   
#End Region
   
  End Class

   ''' <summary>Serves as a Bacnet/IP remote device Object Property Info for reading purposes.</summary>
   <XmlElementName("BacnetProperty")>
	<ObjectXmlReader(GetType(ComponentXmlReader))>
	Public Class BacnetIPRemoteDeviceObjectPropertyInfo
	Inherits [Shared].Properties.Component

#Region " Props Area "

   ''' <summary>Gets the name of the Bacnet property.</summary>
   <Category("BACnet")>
   <ReadOnlyProperty(True)>
   Public Overrides ReadOnly Property Name As GenericProperty(Of String)
      Get
         ' Overridden only to attach the BACnet category and read-only attributes to the inherited
         ' name.
         Return MyBase.Name
      End Get
   End Property

   ''' <summary>Gets the value of the Bacnet property.</summary>
   <Category("BACnet")>
   <ReadOnlyProperty>
   Public ReadOnly Property Value As GenericProperty(Of String)
      Get
         ' The "Value" key must match the name registered in InitializeProperties.
         Return CType(Properties("Value"), GenericProperty(Of String))
      End Get
   End Property
   
#End Region
   
#Region " Protected Area "
   
	Protected Overrides Sub InitializeProperties()
		MyBase.InitializeProperties()

      AddProperty(New GenericProperty(Of String)(Me, "Value"))

   End Sub
   
#End Region
   
	End Class

	''' <summary>Serves as a Bacnet/IP remote device Info for reading purposes.</summary>
   <XmlElementName("BacnetObject")>
   <ObjectXmlReader(GetType(BacnetIPRemoteDeviceObjectInfoXmlReader))>
	Public Class BacnetIPRemoteDeviceObjectInfo
      Inherits [Shared].Properties.Component
      Implements ISummarizedObjectIdentification

#Region " Props Area "

   ''' <summary>
   ''' Marker value stored in ObjectType when the XML text cannot be parsed into the enum.
   ''' </summary>
   Public Const InvalidBacnetObjectType As Integer = -1

   ''' <summary>Gets the name of the Bacnet property.</summary>
   <Browsable(False)>
   <XmlVisible(False)>
   Public Overrides ReadOnly Property Name As GenericProperty(Of String)
      Get
         ' Hidden from the browser and from XML because OnPropertyChanged keeps recomputing it.
         Return MyBase.Name
      End Get
   End Property
   
		''' <summary>Gets the  object's Bacnet object type object.</summary>
	<Category("BACnet")>
   <PropertyDisplayName("Object Type")>
   <ValueRepresentation(ValueRepresentation.String)>
	<ReadOnlyProperty>
   <Reportable(True)>
   Public ReadOnly Property ObjectType As GenericProperty(Of ObjectType)
		Get
			Return CType(Properties("ObjectType"), GenericProperty(Of ObjectType))
		End Get
	End Property  
	''' <summary>Gets the  object's Bacnet object instance.</summary>
	<Category("BACnet")>
   <PropertyDisplayName("Object Instance")>
   <ReadOnlyProperty>
   <Reportable(True)>
   Public ReadOnly Property ObjectInstance As GenericProperty(Of Int32)
		Get
			Return CType(Properties("ObjectInstance"), GenericProperty(Of Int32))
		End Get
   End Property
   ''' <summary>Gets the object's Bacnet properties object.</summary>
   <Browsable(False)>
	Public ReadOnly Property BacnetProperties As GenericProperty(Of ObjectPropertyContainerCollection(Of BacnetIPRemoteDeviceObjectPropertyInfo))
		Get
			Return CType(Properties("BacnetProperties"), GenericProperty(Of ObjectPropertyContainerCollection(Of BacnetIPRemoteDeviceObjectPropertyInfo)))
		End Get
   End Property

   ''' <summary>Gets the object's Bacnet ObjectName property.</summary>
   <Category("BACnet")>
   <PropertyDisplayName("Object Name")>
   <ReadOnlyProperty>
   <SerializableProperty(False)>
   <XmlVisible(False)>
   <Reportable(True)>
   Public ReadOnly Property ObjectName As CustomGenericProperty(Of String)
      Get
         Return CType(Properties("ObjectName"), CustomGenericProperty(Of String))
      End Get
   End Property

   ''' <summary>Gets the object's Bacnet Description property.</summary>
   <Category("BACnet")>
   <ReadOnlyProperty>
   <SerializableProperty(False)>
   <XmlVisible(False)>
   <Reportable(True)>
   Public ReadOnly Property Description As CustomGenericProperty(Of String)
      Get
         Return CType(Properties("Description"), CustomGenericProperty(Of String))
      End Get
   End Property

#End Region

#Region " Public Area "

   Public Sub New()
      MyBase.New()

   End Sub

#End Region

#Region " Protected Area "

   Protected Overrides Sub InitializeProperties()
      MyBase.InitializeProperties()

      ' Registration keys must match the strings used by the property getters above.
      AddProperty(New GenericProperty(Of ObjectType)(Me, "ObjectType"))
      AddProperty(New GenericProperty(Of Integer)(Me, "ObjectInstance"))
      ' The getter delegates are evaluated when the value is read, so ObjectName and Description
      ' follow the current BacnetProperties contents.
      AddProperty(New CustomGenericProperty(Of String)(Me, "ObjectName", AddressOf GetObjectName))
      AddProperty(New CustomGenericProperty(Of String)(Me, "Description", AddressOf GetDescription))
      ' Each instance gets its own empty collection.
      AddProperty(New GenericProperty(Of ObjectPropertyContainerCollection(Of BacnetIPRemoteDeviceObjectPropertyInfo))(Me, "BacnetProperties", New ObjectPropertyContainerCollection(Of BacnetIPRemoteDeviceObjectPropertyInfo)))
   End Sub

      ''' <summary>
      ''' All three branches do the same recomputation. A change to Name itself matches none of
      ''' them, so setting Name here does not send control back through these branches.
      ''' </summary>
      Protected Overrides Sub OnPropertyChanged(e As PropertyValueChangedEventArgs)
      If e.Property Is ObjectType Then
         Name.Value = SummarizedObjectIdentification
      ElseIf e.Property Is ObjectInstance Then
         Name.Value = SummarizedObjectIdentification
      ElseIf e.Property Is BacnetProperties Then
         Name.Value = SummarizedObjectIdentification
      End If

      ' The base handler runs after Name has been updated.
      MyBase.OnPropertyChanged(e)
   End Sub

   Protected Overridable Function GetObjectName() As String
      Return GetBacnetPropertyValue("ObjectName")
   End Function

   Protected Overridable Function GetDescription() As String
      Return GetBacnetPropertyValue("Description")
   End Function

   Private Function GetBacnetPropertyValue(ByVal propertyName As String) As String
      ' String.Equals without a comparison type is ordinal and case-sensitive, so only an exact
      ' "ObjectName" or "Description" matches. Among duplicate names, the first one wins.
      Dim bacnetProperty = BacnetProperties.Value.FirstOrDefault(Function(prop As BacnetIPRemoteDeviceObjectPropertyInfo) String.Equals(prop.Name.Value, propertyName))
      Dim value As String
      If bacnetProperty IsNot Nothing Then
         value = bacnetProperty.Value.Value
      Else
         ' "N/A" is shown when the collection has no property with that name.
         value = "N/A"
      End If
      Return value
   End Function

#End Region

#Region " ISummarizedObjectIdentification Implementations "

   Public ReadOnly Property SummarizedObjectIdentification As String Implements ISummarizedObjectIdentification.SummarizedObjectIdentification
      Get
         ' Enum.GetName returns Nothing for an undefined value such as the -1 sentinel.
         ' String.Concat treats that as empty, so type -1 with instance 5 gives " 5".
         Dim objectTypeAsString = [Enum].GetName(GetType(ObjectType), ObjectType.Value)
         Dim objectIdentificationSummary = String.Concat(objectTypeAsString, " ", CStr(ObjectInstance.Value))

         Dim builder = New StringBuilder()

         ' Matches "objectName" ignoring case, so "ObjectName" and "OBJECTNAME" both count.
         Dim objectNameProp = BacnetProperties.Value.FirstOrDefault(Function(obj) String.Equals(obj.Name.Value, "objectName", StringComparison.InvariantCultureIgnoreCase))
         If objectNameProp IsNot Nothing Then
            ' With type AnalogInput, instance 3 and objectName "Room Temp", the result is
            ' TextTools.SummarizeName("AnalogInput 3") followed by " - Room Temp".
            builder.Append(TextTools.SummarizeName(objectIdentificationSummary))
            builder.Append(" - ")
            builder.Append(objectNameProp.Value.Value)
         Else
            ' Without a name entry, the full type and instance text is used without shortening.
            builder.Append(objectIdentificationSummary)
         End If

         Return builder.ToString()

      End Get
   End Property

#End Region

End Class

End Namespace
