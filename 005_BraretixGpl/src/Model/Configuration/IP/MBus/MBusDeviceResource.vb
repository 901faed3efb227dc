' Holds the configuration of one M-Bus device: serial speed, addressing mode, primary and
' secondary address, manufacturer id, polling period and its list of points, each registered as a
' named property object in InitializeProperties. The addressing mode decides whether the secondary
' address and manufacturer id carry Operational and XmlVisible attributes with a true value. Those
' attributes are removed in BeginUpdate and re-added in EndUpdate, after deserialization, or when
' the mode changes outside an update. Property changes pass through OnResourcePropertyChanged,
' where m_ManualChange blocks re-entry. ValidateConfiguration checks address uniqueness against
' every other M-Bus device resource, and inserted points receive random ids.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Compilation
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.Model.Shapes.Blocks.IP.MBus
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Serialization
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Collections

Namespace Model.Configuration.IP.MBus
	<Serializable> _
	<Description("M-Bus Device")> _
	<DefaultResourceMode(ResourceMode.Advanced)> _
	<ResourceConfigurationInfo("MBusDevice")> _
	<ResourceBlockInfo(GetType(MBusDevice))> _
	<ObjectXmlReader(GetType(MBusDeviceResourceXmlReader))> _
	<ObjectXmlWriter(GetType(MBusDeviceResourceXmlWriter))> _
	Public Class MBusDeviceResource
		Inherits IPResource
		Implements ITemplatable
		Implements IIPPointComponentIdGenerator
		Implements IIPPointComponentEnumerable

		''' <summary>
		''' Registered in seconds by InitializeProperties, so the default polling period is 300
		''' seconds.
		''' </summary>
		Public Const PollingPeriodDefaultValue As Integer = 300
		''' <summary>
		''' Upper bound of the Range attribute on PrimaryAddress.
		''' </summary>
		Public Const MaxPrimaryAddress As Byte = 250

		''' <summary>
		''' True only while OnResourcePropertyChanged runs its own handlers, so changes those
		''' handlers make are not handled a second time; it is not serialized.
		''' </summary>
		<NonSerialized()> _
		Private m_ManualChange As Boolean

		''' <summary>
		''' Reset removes the dynamic attributes from the address properties, and Assign adds them
		''' from the current addressing mode.
		''' </summary>
		Private Enum AttributeAction As Integer
			Reset = 0
			Assign = 1
		End Enum

#Region "Public Properties"
		<Category("General")> _
		<DisplayName("Object name")> _
		<SerializableProperty(False)> _
		<[Shared].Properties.XmlElementName("Name")> _
		Public Overridable ReadOnly Property ObjectName As ReflectionMemberProperty(Of String)
			Get
				' Each accessor looks up the property by the name it was registered under in
				' InitializeProperties, so both strings must stay the same.
				Return MyBase.Properties("ObjectName")
			End Get
		End Property

		<DisplayName("Speed")> _
		<Category("Options")> _
		<DefaultValue(MBusSerialSpeed.Speed2400)> _
		<CustomEnumProvider("OnGetCommunicationSpeeds", False, True)> _
		Public ReadOnly Property Speed As GenericProperty(Of MBusSerialSpeed)
			Get
				Return MyBase.Properties("Speed")
			End Get
		End Property

		<DisplayName("Addressing Mode")> _
		<Category("M-Bus")> _
		<DefaultValue(MBusDeviceAddressingMode.PrimaryAddress)> _
		<XmlVisible(False)> _
		Public ReadOnly Property AddressingMode As GenericProperty(Of MBusDeviceAddressingMode)
			Get
				Return MyBase.Properties("AddressingMode")
			End Get
		End Property

		<DisplayName("Primary Address")> _
		<Category("M-Bus")> _
		<Range(0D, MBusDeviceResource.MaxPrimaryAddress)> _
		<Reportable(True)> _
		Public ReadOnly Property PrimaryAddress As GenericProperty(Of Byte)
			Get
				Return MyBase.Properties("PrimaryAddress")
			End Get
		End Property

		''' <summary>
		''' The declared Operational(False) and XmlVisible(False) are the starting point;
		''' RefreshSecondaryAddressAttribute adds attributes set to True only when the addressing
		''' mode is Full.
		''' </summary>
		<DisplayName("Secondary Address")> _
		<Category("M-Bus")> _
		<Range(0D, 99999999D)> _
		<Description("Also known as Fabrication Number or Identification Number.")> _
		<Reportable(True)> _
		<Operational(False)> _
		<XmlVisible(False)> _
		Public ReadOnly Property SecondaryAddress As GenericProperty(Of Integer)
			Get
				Return MyBase.Properties("SecondaryAddress")
			End Get
		End Property

		''' <summary>
		''' Raw 16-bit id used in the uniqueness check; users edit it through
		''' ManufacturerIdAsString.
		''' </summary>
		<Browsable(False)> _
		<NumericRepresentation(Braretix.Shared.Properties.NumericRepresentation.Hexadecimal)> _
		<Operational(False)> _
		<XmlVisible(False)> _
		Public ReadOnly Property ManufacturerId As GenericProperty(Of UInt16)
			Get
				Return MyBase.Properties("ManufacturerId")
			End Get
		End Property

		''' <summary>
		''' Has no storage of its own: the getter and setter convert to and from ManufacturerId
		''' through MBusManufacturerIdHelper, and the custom validator runs on the string first.
		''' </summary>
		<DisplayName("Manufacturer Id")> _
		<Category("M-Bus")> _
		<CustomValidator("OnValidateManufacturerIdString")> _
		<Operational(False)> _
		<XmlVisible(False)> _
		Public ReadOnly Property ManufacturerIdAsString As CustomGenericProperty(Of String)
			Get
				Return MyBase.Properties("ManufacturerIdAsString")
			End Get
		End Property

		<DisplayName("Polling period")> _
		<Category("Options")> _
		<DefaultValue(PollingPeriodDefaultValue)> _
		<Range(1D, Int32.MaxValue)> _
		Public Overridable ReadOnly Property PollingPeriod As PropertyWithUnits(Of Int32)
			Get
				Return MyBase.Properties("PollingPeriod")
			End Get
		End Property

		<Browsable(False)> _
		Public ReadOnly Property Points As GenericProperty(Of ObjectPropertyContainerCollection(Of MBusPoint))
			Get
				Return MyBase.Properties("Points")
			End Get
		End Property

		''' <summary>
		''' Exposes the same Points collection to callers that work only with IIPPointComponent.
		''' </summary>
		<Browsable(False)> _
		Private ReadOnly Property IIPPointComponentEnumerable_Points As System.Collections.Generic.IEnumerable(Of IIPPointComponent) Implements IIPPointComponentEnumerable.Points
			Get
				Return Points.Value
			End Get
		End Property

		''' <summary>
		''' A derived type returning False drops the manufacturer id from the secondary-address
		''' uniqueness check and keeps it non-operational.
		''' </summary>
		Public Overridable ReadOnly Property IsManufacturerIdSupported As Boolean
			Get
				Return True
			End Get
		End Property

#End Region

#Region "Constructors"
		Public Sub New(index As Integer)
			MyBase.New(index)
		End Sub

		Protected Sub New(info As SerializationInfo, context As StreamingContext)
			MyBase.New(info, context)
		End Sub

#End Region

		''' <summary>
		''' Shadows the base check and asks the platform's device template whether the "MBusDevice"
		''' component is supported.
		''' </summary>
		Public Shared Shadows Function IsSupportedByPlatform(platform As IPPlatform) As Boolean
			Return platform.DeviceTemplate.IsComponentSupported("MBusDevice")
		End Function

#Region "Overrides"
		''' <summary>
		''' Strips the attributes added by an earlier Assign; EndUpdate re-adds them from whatever
		''' addressing mode is in effect when the update ends.
		''' </summary>
		Public Overrides Sub BeginUpdate()
			MyBase.BeginUpdate()

			RefreshAttributes(AttributeAction.Reset)
		End Sub

		Public Overrides Sub EndUpdate()
			MyBase.EndUpdate()

			RefreshAttributes(AttributeAction.Assign)
		End Sub

		Protected Overrides Sub InitializeProperties()
			MyBase.InitializeProperties()

			' Object properties
			MyBase.Properties.Insert(MyBase.Properties.IndexOf(ObjectDescription), New ReflectionMemberProperty(Of String)(Me, "ObjectName", "Name"))

			MyBase.Properties.Add(New GenericProperty(Of MBusSerialSpeed)(Me, "Speed"))

			' - M-Bus
			MyBase.Properties.Add(New GenericProperty(Of MBusDeviceAddressingMode)(Me, "AddressingMode"))
			MyBase.Properties.Add(New GenericProperty(Of Byte)(Me, "PrimaryAddress"))
			MyBase.Properties.Add(New GenericProperty(Of Integer)(Me, "SecondaryAddress"))
			MyBase.Properties.Add(New GenericProperty(Of UInt16)(Me, "ManufacturerId"))
			MyBase.Properties.Add(New CustomGenericProperty(Of String)(Me, "ManufacturerIdAsString", AddressOf GetManufacturerIDAsString, AddressOf SetManufacturerIdAsString))

			' - Options
			MyBase.Properties.Add(New PropertyWithUnits(Of Int32)(Me, "PollingPeriod", EngineeringUnits.Seconds))

			' Advanced configuration
			MyBase.Properties.Add(New GenericProperty(Of ObjectPropertyContainerCollection(Of MBusPoint))(Me, "Points", New ObjectPropertyContainerCollection(Of MBusPoint)()))

			' Don't display polling period units
			PollingPeriod.FreezeUnits = True

			Points.Value.EnsureNamesUnique = True

			' Seeds both addresses from the resource index, with a negative index clamped to 0.
			' For example, index 3 gives primary address 3 and secondary address 3.
			PrimaryAddress.Value = CByte(Math.Max(0, Index))
			' Save is called right after each seeding, just as the point-name code saves a changed
			' name.
			PrimaryAddress.Save()

			SecondaryAddress.Value = PrimaryAddress.Value
			SecondaryAddress.Save()

			' New points get ids through this handler. DeserializeProperty hooks the Points value
			' again, because deserialization supplies that value.
			AddHandler CType(Points.Value, PowerList(Of MBusPoint)).Inserted, AddressOf OnPointInserted
		End Sub

		Public Overrides Sub Save()
			MyBase.Save()

			' Runs only after the base Save has completed.
			UpdateResourceDrivenUsers()
		End Sub

		Protected Overrides Sub OnDeserializationProcessCompleted(context As DeserializationStreamingContext)
			MyBase.OnDeserializationProcessCompleted(context)

			' ShouldHandleAttributes returns False during deserialization, so attributes for the
			' loaded addressing mode are assigned here instead.
			RefreshAttributes(AttributeAction.Assign)
		End Sub

		Protected Overrides Sub DeserializeProperty(prop As ObjectProperty, info As SerializationInfo)
			MyBase.DeserializeProperty(prop, info)

			If prop Is Points Then
				AddHandler CType(Points.Value, PowerList(Of MBusPoint)).Inserted, AddressOf OnPointInserted

				Points.Value.EnsureNamesUnique = True
			End If
		End Sub

		''' <summary>
		''' Skips events raised while a handler is already running, events whose root did not change
		''' the value, and events raised during deserialization.
		''' </summary>
		Protected Function ShouldHandleChange(e As PropertyValueChangedEventArgs) As Boolean
			If m_ManualChange Then Return False
			If Not e.RootEvent.ValueChanged Then Return False
			If InDeserializationProcess Then Return False

			Return True
		End Function

		''' <summary>
		''' Returns False during deserialization or an update, because
		''' OnDeserializationProcessCompleted and EndUpdate refresh the attributes at those points.
		''' </summary>
		Protected Function ShouldHandleAttributes() As Boolean
			If InDeserializationProcess Then Return False
			If InUpdate Then Return False

			Return True
		End Function

		Protected Overrides Sub OnResourcePropertyChanged(e As ResourcePropertyChangedEventArgs)
			If ShouldHandleChange(e) Then
				m_ManualChange = True

				Try
					' Select Case True runs only the first case whose condition holds. The base
					' handler below is always called, even when handling is skipped.
					Select Case True
						Case e.RootEvent.Property Is AddressingMode
							OnAddressingModeChanged(e)

						' Matches when the changed property is the Name of one of this device's
						' points.
						Case TypeOf e.RootEvent.Property.Owner Is MBusPoint AndAlso CType(e.RootEvent.Property.Owner, MBusPoint).Name Is e.RootEvent.Property
							OnPointNameChanged(e)
					End Select
				Finally
					' Cleared in Finally so that an exception in a handler cannot leave later
					' changes permanently ignored.
					m_ManualChange = False
				End Try
			End If

			MyBase.OnResourcePropertyChanged(e)
		End Sub

		''' <summary>
		''' Only Assign is applied here, with no Reset first.
		''' </summary>
		Private Sub OnAddressingModeChanged(e As ResourcePropertyChangedEventArgs)
			If ShouldHandleAttributes() = True Then
				RefreshAddressingModeAttributes(AttributeAction.Assign)
			End If
		End Sub

		Private Sub OnPointNameChanged(e As ResourcePropertyChangedEventArgs)
			EnsureUniquePointName(CType(e.RootEvent.Property.Owner, MBusPoint))
		End Sub

		Private Sub EnsureUniquePointName(renamedPoint As MBusPoint)
			' The renamed point is excluded from the search, so a conflict is reported only when
			' another point has the same name. Setting Name below raises another change, which
			' m_ManualChange suppresses.
			If (From p In Points.Value Where p IsNot renamedPoint AndAlso p.Name.Value = renamedPoint.Name.Value).FirstOrDefault() IsNot Nothing Then
				renamedPoint.Name.Value = Points.Value.GetUniqueNameForNewElement(renamedPoint.Name.Value)

				' Saves only when GetUniqueNameForNewElement actually produced a different name.
				If renamedPoint.Name.HasChanged Then
					renamedPoint.Name.Save()
				End If
			End If
		End Sub

#End Region

#Region "Interfaces"
		Protected Overridable Sub OnPointInserted(sender As Object, e As PowerListEventArgs(Of MBusPoint))
			GeneratePointId(e.Element)
		End Sub

#End Region

#Region "Private methods"
		''' <summary>
		''' Its body is the same as RefreshAddressingModeAttributes: both refresh the secondary
		''' address and then the manufacturer id.
		''' </summary>
		Private Sub RefreshAttributes(action As AttributeAction)
			RefreshSecondaryAddressAttribute(action)
			RefreshManufacturerIdAttribute(action)
		End Sub

		Private Sub RefreshAddressingModeAttributes(action As AttributeAction)
			RefreshSecondaryAddressAttribute(action)
			RefreshManufacturerIdAttribute(action)
		End Sub

		Private Sub RefreshSecondaryAddressAttribute(action As AttributeAction)
			' True only in Full addressing mode; in any other mode both added attributes carry
			' False.
			Dim secondaryAddressAsOperational = (AddressingMode.Value = MBusDeviceAddressingMode.Full)

			Select Case action
				Case AttributeAction.Reset
					SecondaryAddress.RemoveAttribute(Of OperationalAttribute)()
					SecondaryAddress.RemoveAttribute(Of XmlVisibleAttribute)()

				Case AttributeAction.Assign
					SecondaryAddress.AddAttribute(New OperationalAttribute(secondaryAddressAsOperational))
					SecondaryAddress.AddAttribute(New XmlVisibleAttribute(secondaryAddressAsOperational))
			End Select
		End Sub

		Private Sub RefreshManufacturerIdAttribute(action As AttributeAction)
			' Requires both support and Full mode. For example, Full mode with
			' IsManufacturerIdSupported False gives False.
			Dim manufacturerIdAsOperational = IsManufacturerIdSupported AndAlso (AddressingMode.Value = MBusDeviceAddressingMode.Full)

			Select Case action
				Case AttributeAction.Reset
					ManufacturerId.RemoveAttribute(Of OperationalAttribute)()
					ManufacturerId.RemoveAttribute(Of XmlVisibleAttribute)()

					' ManufacturerIdAsString receives only the Operational attribute, never
					' XmlVisible.
					ManufacturerIdAsString.RemoveAttribute(Of OperationalAttribute)()

				Case AttributeAction.Assign
					ManufacturerId.AddAttribute(New OperationalAttribute(manufacturerIdAsOperational))
					ManufacturerId.AddAttribute(New XmlVisibleAttribute(manufacturerIdAsOperational))

					ManufacturerIdAsString.AddAttribute(New OperationalAttribute(manufacturerIdAsOperational))
			End Select
		End Sub

#End Region

#Region "Public methods"
		''' <summary>
		''' The secondary-address check runs first, then the primary-address check, then each point.
		''' The first failure throws, so each call reports at most one address conflict.
		''' </summary>
		Public Overrides Sub ValidateConfiguration(platform As Platforms.Platform)
			MyBase.ValidateConfiguration(platform)

			' The secondary address is checked in every addressing mode, not only in Full.
			If IsSecondaryAddressAlreadyInUse() Then
				If IsManufacturerIdSupported Then
					Throw New InvalidConfigurationException("More than one M-Bus device share the same Secondary Address and Manufacturer Id.", Nothing, ErrorSeverity.[Error])
				Else
					Throw New InvalidConfigurationException("More than one M-Bus device share the same Secondary Address.", Nothing, ErrorSeverity.[Error])
				End If
			End If

			If IsPrimaryAddressAlreadyInUse() Then
				Throw New InvalidConfigurationException("More than one M-Bus device share the same Primary Address.", Nothing, ErrorSeverity.[Error])
			End If

			For Each point In Points.Value
				point.ValidateProperties()
			Next
		End Sub

#Region "Primary Address"
		Public Function IsPrimaryAddressAlreadyInUse() As Boolean
			Return IsPrimaryAddressAlreadyInUse(CInt(PrimaryAddress.Value))
		End Function

		Private Function IsPrimaryAddressAlreadyInUse(primaryAddress As Integer) As Boolean
			' Compares against every other MBusDeviceResource returned by the resource manager;
			' the Byte address is widened to Integer for the comparison.
			Dim mbusDevice = (From res In ResourceManager.GetResources(Of MBusDeviceResource)(True) Where res IsNot Me AndAlso res.PrimaryAddress.Value = primaryAddress).FirstOrDefault()

			Return (mbusDevice IsNot Nothing)
		End Function

#End Region
#Region "Secondary Address"
		Public Function IsSecondaryAddressAlreadyInUse() As Boolean
			' With manufacturer id support, a conflict needs both values to match. For example,
			' two devices with secondary address 12345678 but different manufacturer ids do not
			' conflict.
			If IsManufacturerIdSupported Then
				Return IsSecondaryAddressAlreadyInUse(SecondaryAddress.Value, ManufacturerId.Value)
			Else
				Return IsSecondaryAddressAlreadyInUse(SecondaryAddress.Value)
			End If
		End Function

		Private Function IsSecondaryAddressAlreadyInUse(secondaryAddress As Integer) As Boolean
			Dim mbusDevice = (From res In ResourceManager.GetResources(Of MBusDeviceResource)(True) Where res IsNot Me AndAlso res.SecondaryAddress.Value = secondaryAddress).FirstOrDefault()

			Return (mbusDevice IsNot Nothing)
		End Function

		Private Function IsSecondaryAddressAlreadyInUse(secondaryAddress As Integer, manufacturerId As UInt16) As Boolean
			Dim mbusDevice = (From res In ResourceManager.GetResources(Of MBusDeviceResource)(True) Where res IsNot Me AndAlso res.SecondaryAddress.Value = secondaryAddress AndAlso res.ManufacturerId.Value = manufacturerId).FirstOrDefault()

			Return (mbusDevice IsNot Nothing)
		End Function

#End Region

		''' <summary>
		''' Keeps any positive id already present. Otherwise it draws ids in 1 to 65534 (Random.Next
		''' excludes the upper bound &amp;HFFFF) until one is unused by this device's points and
		''' absent from reservedIds.
		''' </summary>
		Private Sub GeneratePointId(point As MBusPoint, Optional reservedIds As IEnumerable(Of Integer) = Nothing)
			If point.Id.Value > 0 Then
				Return
			End If

			' The mask keeps the low 31 bits of the tick count, so CInt always receives a
			' non-negative value that fits in Integer.
			Dim rng As New Random(CInt(DateTime.Now.Ticks And &H7FFFFFFFL))

			' Generate unique id
			Dim id As Integer = 0

			Do
				id = rng.Next(1, &HFFFF)

				' Check if the id is already used
				If (From loopPoint In Points.Value Where loopPoint.Id.Value = id).FirstOrDefault() IsNot Nothing Then
					' In a Do…Loop While, Continue Do evaluates the condition; the id is still not
					' positive, so another id is drawn.
					Continue Do
				End If

				If reservedIds IsNot Nothing AndAlso reservedIds.Contains(id) Then
					Continue Do
				End If

				' New unique id generated
				point.Id.Value = id
				point.Id.Save()

				' Leaves after the first unique id is saved, because the loop condition alone
				' would also end once Id is positive.
				Exit Do
			Loop While point.Id.Value <= 0
		End Sub
#End Region

#Region "ITemplatable"
		Public Sub LoadTemplate(info As TemplateInfo) Implements ITemplatable.LoadTemplate
			' The cast throws InvalidCastException unless info is an MBusDeviceTemplateInfo.
			' ForceDeviceConfiguration is set only after the copy succeeds.
			MBusDeviceTemplateHelper.CopyTemplateToResource(CType(info, MBusDeviceTemplateInfo), Me)

			ForceDeviceConfiguration = True
		End Sub
#End Region

#Region "IIPPointComponentIdGenerator"
		Private Sub GeneratePointId(point As IIPPointComponent, Optional reservedIds As IEnumerable(Of Integer) = Nothing) Implements IIPPointComponentIdGenerator.GeneratePointId
			' Adapts the interface call to the MBusPoint overload; a point of another type fails
			' the cast.
			GeneratePointId(CType(point, MBusPoint), reservedIds)
		End Sub
#End Region

#Region "M-Bus Utility methods"
		''' <summary>
		''' Returns one entry per MBusMedium value, in enum order, each labelled with its
		''' description text.
		''' </summary>
		Public Shared Function GetMediumTypes() As List(Of PropertyEnumMember)
			Dim result As New List(Of PropertyEnumMember)

			For Each medium As MBusMedium In System.Enum.GetValues(GetType(MBusMedium))
				result.Add(New PropertyEnumMember(medium, EnumTools.GetEnumMemberDescription(GetType(MBusMedium), medium)))
			Next

			Return result
		End Function

		''' <summary>
		''' Feeds the CustomEnumProvider on Speed. It lists every MBusSerialSpeed except 19200 and
		''' 38400.
		''' </summary>
		Protected Function OnGetCommunicationSpeeds(prop As ObjectProperty) As List(Of PropertyEnumMember)
			Dim result As New List(Of PropertyEnumMember)

			For Each speed As MBusSerialSpeed In System.Enum.GetValues(GetType(MBusSerialSpeed))
				Select Case speed
					Case MBusSerialSpeed.Speed19200, MBusSerialSpeed.Speed38400 : Continue For
				End Select

				result.Add(New PropertyEnumMember(speed, EnumTools.GetEnumMemberDescription(GetType(MBusSerialSpeed), speed)))
			Next

			Return result
		End Function

#End Region

#Region "ManufacturerId-related code"
		''' <summary>
		''' Returns the value unchanged; any rejection comes from the helper's validation.
		''' </summary>
		Protected Function OnValidateManufacturerIdString(prop As ObjectProperty, value As Object) As Object
			MBusManufacturerIdHelper.ValidateManufacturerIdString(CType(value, String))

			Return value
		End Function

		Private Function GetManufacturerIDAsString() As String
			Return MBusManufacturerIdHelper.ConvertManufacturerIdFromValue(ManufacturerId.Value)
		End Function

		Private Sub SetManufacturerIdAsString(value As String)
			ManufacturerId.Value = MBusManufacturerIdHelper.ConvertManufacturerIdFromString(value)
		End Sub

#End Region

	End Class
End Namespace
