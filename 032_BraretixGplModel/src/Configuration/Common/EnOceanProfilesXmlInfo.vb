' Loads a tree of wireless sensor groups and devices from XML and answers lookups on it.
' EnOceanDeviceGroupInfo parses itself recursively, building child groups and then
' EnOceanDeviceInfo devices. Each device builds its inputs and their properties from the same
' node. Back-references from device to group and from group to parent let IsPlatformCompatible
' inherit the nearest platform condition up the tree. The equipment profile text "xx-xx-xx" is
' also kept as an Integer so that devices can be found by either form.
Imports Braretix.Shared.Tools
Imports Braretix.Shared.Xml
Imports Braretix.Network.Data.Units
Imports Braretix.Gpl.Model.Platforms
Imports System.Xml

Namespace Configuration.Common
	
	Public Class EnOceanDeviceGroupInfo
		
		''' <summary>
		''' Nothing for a root group, whether built with the parameterless constructor or with a
		''' Nothing parent; IsPlatformCompatible stops climbing here.
		''' </summary>
		Private m_ParentGroup As EnOceanDeviceGroupInfo
		Private m_Groups As New List(Of EnOceanDeviceGroupInfo)
		Private m_Devices As New List(Of EnOceanDeviceInfo)
		Private m_Name As String = String.Empty
		Private m_PlatformCondition As String
		
		Public ReadOnly Property ParentGroup () As EnOceanDeviceGroupInfo 
			Get
				Return Me.m_ParentGroup
			End Get
		End Property
		
		Public ReadOnly Property Groups () As List(Of EnOceanDeviceGroupInfo)
			Get
				Return Me.m_Groups
			End Get
		End Property
		
		Public ReadOnly Property Devices () As List(Of EnOceanDeviceInfo)
			Get
				Return Me.m_Devices
			End Get
		End Property
		
		Public ReadOnly Property Name () As String 
			Get
				Return Me.m_Name
			End Get
		End Property
		
		Public Property PlatformCondition () As String
			Get
				Return Me.m_PlatformCondition
			End Get
			Set
				m_PlatformCondition = value
			End Set
		End Property
		
		Public Sub New()
		End Sub
		
		''' <summary>
		''' SelectNodes with a bare element name matches direct children only, so each nesting level
		''' is parsed by its own recursive call. Me is passed down so that children can reach this
		''' group's condition later.
		''' </summary>
		Public Sub New(parentGroup As EnOceanDeviceGroupInfo, node As XmlNode)
			Me.m_ParentGroup = parentGroup			
			Me.m_Name = XmlTools.GetAttributeValue("name", node, String.Empty)
			' No default is supplied here, unlike name; an empty or missing condition makes
			' IsPlatformCompatible defer to the parent.
			Me.m_PlatformCondition = XmlTools.GetAttributeValue("platformCondition", node)
			For Each child As XmlNode In node.SelectNodes("WirelessSensorGroup")
				Dim group As New EnOceanDeviceGroupInfo(Me, child)
				Me.m_Groups.Add(group)
			Next
			
			For Each child As XmlNode In node.SelectNodes("WirelessSensor")
				Dim device As New EnOceanDeviceInfo(Me, child)
				Me.m_Devices.Add(device)
			Next
		End Sub
		
		''' <summary>
		''' Depth-first search: this group's own devices are checked before any subgroup, and
		''' subgroups are searched in document order. The first match wins, so a duplicate profile
		''' deeper in the tree or in a later group is never returned. Returns Nothing when no device
		''' anywhere below matches.
		''' </summary>
		Public Function GetDeviceInfo(equipmentProfile As String) As EnOceanDeviceInfo
			For Each dev As EnOceanDeviceInfo In Me.Devices
				If dev.EquipmentProfile = equipmentProfile Then
					Return dev
				End If
			Next			
			
			For Each group As EnOceanDeviceGroupInfo In Me.Groups
				Dim dev = group.GetDeviceInfo(equipmentProfile)
				If dev IsNot Nothing Then
					Return dev
				End If
			Next			
			Return Nothing
		End Function
		
		''' <summary>
		''' Same search order as the String overload, but it compares the numeric form produced by
		''' GetEquipmentProfileValue.
		''' </summary>
		Public Function GetDeviceInfo(equipmentProfileValue As Integer) As EnOceanDeviceInfo
			For Each dev As EnOceanDeviceInfo In Me.Devices
				If dev.EquipmentProfileValue = equipmentProfileValue Then
					Return dev
				End If
			Next			
			
			For Each group As EnOceanDeviceGroupInfo In Me.Groups
				Dim dev = group.GetDeviceInfo(equipmentProfileValue)
				If dev IsNot Nothing Then
					Return dev
				End If
			Next
			Return Nothing
		End Function
		
		''' <summary>
		''' The nearest non-empty condition decides on its own: a group's condition replaces its
		''' parent's rather than combining with it. When no group up to the root has a condition,
		''' the result is True.
		''' </summary>
		Public Function IsPlatformCompatible(platform As Platform) As Boolean
			If Not String.IsNullOrEmpty(Me.m_PlatformCondition) Then
				Return ObjectTools.IsFilterFits(platform, Me.m_PlatformCondition)	
			End If
			If Me.ParentGroup IsNot Nothing Then
				Return Me.ParentGroup.IsPlatformCompatible(platform)
			End If
			Return True
		End Function
		
	End Class
	
	Public Class EnOceanDeviceInfo
		
		Private m_Group As EnOceanDeviceGroupInfo
		Private m_DeviceInputProperties As New List(Of EnOceanDeviceInputPropertyInfo)
		Private m_DeviceInputs As New List(Of EnOceanDeviceInputInfo)
		Private m_EquipmentProfile As String
		Private m_EquipmentProfileValue As Integer
		Private m_Name As String
		Private m_PlatformCondition As String
		
		Public ReadOnly Property Group () As EnOceanDeviceGroupInfo 
			Get
				Return Me.m_Group
			End Get
		End Property
		
		Public ReadOnly Property DeviceInputProperties() As List(Of EnOceanDeviceInputPropertyInfo)
			Get
				Return Me.m_DeviceInputProperties
			End Get
		End Property
		
		Public ReadOnly Property DeviceInputs() As List(Of EnOceanDeviceInputInfo)
			Get
				Return Me.m_DeviceInputs
			End Get
		End Property
		
		Public ReadOnly Property EquipmentProfile () As String
			Get
				Return Me.m_EquipmentProfile
			End Get
		End Property
		
		Public ReadOnly Property EquipmentProfileValue() As Integer
			Get
				Return Me.m_EquipmentProfileValue
			End Get
		End Property
		
		Public ReadOnly Property Name () As String 
			Get
				Return Me.m_Name
			End Get
		End Property
		
		Public Property PlatformCondition () As String
			Get
				Return Me.m_PlatformCondition
			End Get
			Set
				m_PlatformCondition = value
			End Set
		End Property
		
		Public Sub New(group As EnOceanDeviceGroupInfo, node As XmlNode)
			Me.m_Group = group			
			Me.m_Name = XmlTools.GetAttributeValue("name", node, String.Empty)
			' When the eep attribute is absent, this default keeps GetEquipmentProfileValue
			' supplied with three hex parts.
			Me.m_EquipmentProfile = XmlTools.GetAttributeValue("eep", node, "00-00-00")
			Me.m_PlatformCondition = XmlTools.GetAttributeValue("platformCondition", node)
			Me.m_EquipmentProfileValue = GetEquipmentProfileValue(Me.m_EquipmentProfile)
			
			' Inputs must be built before the property loop below, because that loop searches
			' m_DeviceInputs to flag repeated inputs.
			For Each child As XmlNode In node.SelectNodes("Input")
				Me.m_DeviceInputs.Add(New EnOceanDeviceInputInfo(child))
			Next
			
			' These are properties placed directly under the device node; properties nested inside
			' an Input are parsed by EnOceanDeviceInputInfo instead. A repeat attribute marks only
			' the first input whose name matches it, ignoring case. A name that matches no input
			' marks nothing, and the property is still added.
			For Each child As XmlNode In node.SelectNodes("UserProperty|SystemProperty")
				Dim info As New EnOceanDeviceInputPropertyInfo(child)
				If Not String.IsNullOrEmpty(info.RepeatNode) Then
					For Each input As EnOceanDeviceInputInfo In Me.m_DeviceInputs
						If String.Equals(input.Name, info.RepeatNode, StringComparison.InvariantCultureIgnoreCase) Then
							input.IsRepeated = True
							Exit For
						End If
					Next
				End If
				Me.m_DeviceInputProperties.Add(info)
			Next
		End Sub
		
		''' <summary>
		''' For example, "A5-02-05" gives buf = {&amp;HA5, &amp;H02, &amp;H05, 0}, and the fourth
		''' byte is always left at 0. Each part is parsed as hex, so a non-hex part throws
		''' FormatException. Fewer than three dash-separated parts throws IndexOutOfRangeException,
		''' and any parts after the third are ignored.
		''' </summary>
		Public Shared Function GetEquipmentProfileValue(value As String) As Integer
			Dim values() As String = value.Split("-"c)
			Dim buf(3) As Byte
			buf(0) = Convert.ToByte(values(0), 16)
			buf(1) = CType(Convert.ToByte(values(1), 16), Byte)
			buf(2) = CType(Convert.ToByte(values(2), 16), Byte)
			Return BinaryConverter.ToInt32(buf)
		End Function
		
		''' <summary>
		''' Formats the first three bytes from BinaryConverter.GetBytes as two-digit uppercase hex
		''' joined by dashes, matching the text layout GetEquipmentProfileValue reads.
		''' </summary>
		Public Shared Function GetEquipmentProfile(value As Integer) As String
			Dim buf() As Byte = BinaryConverter.GetBytes(value)
			Return String.Format("{0:X2}-{1:X2}-{2:X2}", buf(0), buf(1), buf(2))
		End Function
		
		''' <summary>
		''' A device's own condition takes precedence; otherwise the answer comes from its group
		''' chain.
		''' </summary>
		Public Function IsPlatformCompatible(platform As Platform) As Boolean
			If Not String.IsNullOrEmpty(Me.m_PlatformCondition) Then
				Return ObjectTools.IsFilterFits(platform, Me.m_PlatformCondition)	
			End If
			If Me.Group IsNot Nothing Then
				Return Me.Group.IsPlatformCompatible(platform)
			End If
			Return True
		End Function
	End Class
		
		
	Public Class EnOceanDeviceInputPropertyInfo
		
		Private m_Type As EnOceanDeviceInputPropertyType
		Private m_Name As String
		Private m_NameSize As Integer
		Private m_BoundProperty As String
		Private m_UnitId As Integer
		Private m_MinimumValue As Double
		Private m_MaximumValue As Double
		Private m_EnumerationValues As New Dictionary(Of Double, String)
		Private m_RepeatNode As String
		Private m_DefaultValue As Object
		Private m_IsVisible As Boolean
		Private m_IsSyncWithProjectUnit As Boolean

		Public ReadOnly Property Type () As EnOceanDeviceInputPropertyType
			Get
				Return Me.m_Type
			End Get
		End Property
		
		Public ReadOnly Property Name () As String 
			Get
				Return Me.m_Name
			End Get
		End Property
		
		Public ReadOnly Property NameSize () As Integer
			Get
				Return Me.m_NameSize
			End Get
		End Property
		
		Public ReadOnly Property BoundProperty() As String
			Get
				Return Me.m_BoundProperty
			End Get
		End Property
		
		Public ReadOnly Property UnitId() As Integer
			Get
				Return Me.m_UnitId 
			End Get
		End Property
		
		Public ReadOnly Property MinimumValue() As Double
			Get
				Return Me.m_MinimumValue
			End Get
		End Property
		
		Public ReadOnly Property MaximumValue() As Double
			Get
				Return Me.m_MaximumValue
			End Get
		End Property
		
		Public ReadOnly Property EnumerationValues() As Dictionary(Of Double, String)
			Get
				Return Me.m_EnumerationValues
			End Get
		End Property
		
		Public ReadOnly Property RepeatNode() As String
			Get
				Return Me.m_RepeatNode
			End Get
		End Property
		
		Public ReadOnly Property IsVisibleToUser() As Boolean
			Get
				Return Me.m_IsVisible
			End Get
		End Property
		
		Public ReadOnly Property DefaultValue As Object
			Get
				Return Me.m_DefaultValue
			End Get
		End Property
		
		Public ReadOnly Property IsSyncWithProjectUnit As Boolean
			Get
				Return Me.m_IsSyncWithProjectUnit
			End Get
		End Property
		
		Public Sub New(node As XmlNode)
			Me.m_Name = XmlTools.GetAttributeValue("name", node, String.Empty)
			' A missing nameSize gives -1; a present but non-numeric value throws from
			' Int32.Parse.
			Me.m_NameSize = Int32.Parse(XmlTools.GetAttributeValue("nameSize", node, -1))
			Me.m_BoundProperty = XmlTools.GetAttributeValue("bindTo", node, String.Empty)
			Me.m_UnitId = Int32.Parse(XmlTools.GetAttributeValue("unitId", node, EngineeringUnits.NoUnits))
			' The defaults are written with the round-trip "r" format and the invariant culture,
			' so parsing them back yields exactly Double.MinValue or Double.MaxValue. Absent
			' bounds therefore mean the whole Double range.
			Me.m_MinimumValue = Double.Parse(XmlTools.GetAttributeValue("minValue", node, Double.MinValue.ToString("r", System.Globalization.CultureInfo.InvariantCulture)), System.Globalization.CultureInfo.InvariantCulture)
			Me.m_MaximumValue = Double.Parse(XmlTools.GetAttributeValue("maxValue", node, Double.MaxValue.ToString("r", System.Globalization.CultureInfo.InvariantCulture)), System.Globalization.CultureInfo.InvariantCulture)
			Me.m_RepeatNode = XmlTools.GetAttributeValue("repeat", node, String.Empty)
			Me.m_DefaultValue = XmlTools.GetAttributeValue("value", node, nothing)
			Me.m_IsSyncWithProjectUnit =  XmlTools.GetAttributeValue("syncUnitWithProject", node, false)

			' Only UserProperty elements are user-visible; SystemProperty and any other element
			' name give False.
			Me.m_IsVisible = node.Name.Equals("UserProperty", StringComparison.InvariantCultureIgnoreCase) 
			' Without a type attribute m_Type keeps the enum's default value. Parsing ignores
			' case, and an unknown name throws from Enum.Parse.
			If XmlTools.GetAttributeValue("type", node, String.Empty) <> String.Empty Then
				Me.m_Type = CType([Enum].Parse(GetType(EnOceanDeviceInputPropertyType), XmlTools.GetAttributeValue("type", node), True), EnOceanDeviceInputPropertyType)
			End If
			
			' Parses "key=text;key=text", for example "0=Off;1=On" becomes {0: "Off", 1: "On"}.
			' Entries without exactly one "=" or with a key that does not parse as a number are
			' skipped. TryParse here uses the current culture, unlike the bounds above. A repeated
			' key throws from Dictionary.Add.
			For Each pair As String In Microsoft.VisualBasic.Split(XmlTools.GetAttributeValue("values", node, String.Empty), ";")
				Dim subvalues() As String = Microsoft.VisualBasic.Split(pair, "=")
				Dim valueKey As Double
				If subvalues.Length = 2 AndAlso Double.TryParse(subvalues(0), valueKey) Then
					Me.m_EnumerationValues.Add(valueKey, subvalues(1))
				End If
			Next
		End Sub
		
	End Class
	
	Public Class EnOceanDeviceInputInfo	
		
		Private m_DeviceProperties As New List(Of EnOceanDeviceInputPropertyInfo)
		Private m_Id As Integer
		Private m_Name As String
		Private m_IsRepeated As Boolean
			
		Public ReadOnly Property DeviceProperties() As List(Of EnOceanDeviceInputPropertyInfo)
			Get
				Return Me.m_DeviceProperties
			End Get
		End Property
		
		Public ReadOnly Property Id() As Integer
			Get
				Return Me.m_Id
			End Get
		End Property
		
		Public ReadOnly Property Name() As String
			Get
				Return Me.m_Name
			End Get
		End Property
		
		''' <summary>
		''' Set by the owning EnOceanDeviceInfo while it parses device-level properties, not by this
		''' class.
		''' </summary>
		Public Property IsRepeated() As Boolean
			Get
				Return Me.m_IsRepeated
			End Get
			Set
				m_IsRepeated = value
			End Set
		End Property
	
		Public Sub New(node As XmlNode)
			' The "1" default is converted to Integer on assignment, so an input without an id
			' gets 1.
			Me.m_Id = XmlTools.GetAttributeValue("id", node, "1")
			Me.m_Name = XmlTools.GetAttributeValue("name", node, String.Empty)
			
			Dim userProperties As XmlNodeList = node.SelectNodes("UserProperty|SystemProperty")
			For Each childNode As XmlNode In userProperties
				Me.m_DeviceProperties.Add(New EnOceanDeviceInputPropertyInfo(childNode))
			Next
		End Sub
	
	End Class
	
End Namespace
