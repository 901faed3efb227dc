' Resource for one register of a generic extension, stored as module number, register type,
' address, packed options and a default value. The register definition is looked up by matching
' ProgrammerName against the register infos of the extension that relates to this resource, and
' ConfigureProperties then copies that definition into the properties. That lookup runs lazily
' from RegisterResourceInfo and again before every GetConfigurationData. When a relation from a
' generic extension is added, the register takes its module number from that extension.
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration.Common
Imports System.Runtime.Serialization
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.Persistency

Namespace Configuration.ShortStack
	
	<Serializable>
	<DefaultResourceMode(ResourceMode.InactiveAllowed Or ResourceMode.MultipleIndexes Or ResourceMode.MultipleResources Or ResourceMode.SharingAllowed Or ResourceMode.Dynamic)>
	<Configuration.Common.ResourceConfigurationInfo("GenericExtensionRegister")>
	<Description("Subnet Extension Register")>
	<IncludeInStatistics(True)>
	Public Class ShortStackGenericExtensionRegisterResource
		Inherits ShortStackResource

		#Region "Attributes"
		''' <summary>
		''' Not serialized. It is rebuilt from the extension definition the first time
		''' RegisterResourceInfo is read.
		''' </summary>
		<NonSerialized>
		Private m_RegisterResourceInfo As GenericExtensionRegisterInfo
		#End Region

		#Region "Properties"
		Public ReadOnly Property ModuleNumber() As ScalarProperty
			Get
				Return CType(Me.Properties("ModuleNumber"), ScalarProperty)
			End Get
		End Property
		
		Public ReadOnly Property Address() As ScalarProperty
			Get
				Return CType(Me.Properties("Address"), ScalarProperty)
			End Get
		End Property
		
		Public ReadOnly Property Options() As ExtendedBitFieldProperty
			Get
				Return CType(Me.Properties("Options"), ExtendedBitFieldProperty)
			End Get
		End Property
		
		Public ReadOnly Property ReadWrite() As Boolean
			Get
				' Any nonzero value in the one-bit ReadWrite field counts as writable.
				Return Options.GetField("ReadWrite").Value <> 0
			End Get
		End Property
		
		Public ReadOnly Property Endianness() As Integer
			Get
				Return CInt(Options.GetField("Endianness").Value)
			End Get
		End Property
		
		Public ReadOnly Property [Default]() As ScalarProperty
			Get
				Return CType(Me.Properties("Default"), ScalarProperty)
			End Get
		End Property
		
		Public ReadOnly Property DataType() As GenericExtensionRegisterDataType
			Get
				Return CType(CInt(Options.GetField("DataType").Value), GenericExtensionRegisterDataType)
			End Get
		End Property
		
		Public ReadOnly Property RegisterType() As EnumerationProperty(Of GenericExtensionRegisterType)
			Get
				Return CType(Me.Properties("RegisterType"), EnumerationProperty(Of GenericExtensionRegisterType))
			End Get
		End Property

		Public Property RegisterResourceInfo() As GenericExtensionRegisterInfo
			Get
				' Fills the field by looking up the extension definition. If there is no relation,
				' no extension info or no register with a matching name, the field stays Nothing
				' and Nothing is returned.
				If m_RegisterResourceInfo Is Nothing Then
					ReadRegisterConfigurationFromFile()
				End If

				Return m_RegisterResourceInfo
			End Get

			Set(ByVal value As GenericExtensionRegisterInfo)
				Me.m_RegisterResourceInfo = value
			End Set
		End Property

		Public Overrides Property Active As Boolean
			Get
				Return MyBase.Active
			End Get
			Set
				' Ignores the assigned value and always sets the base flag to True, so this
				' register cannot be deactivated through this property.
				MyBase.Active = True
			End Set
		End Property

		#End Region

		#Region "constructors"

		Public Sub New(index As Integer)
			MyBase.New(index)
		End Sub

		Protected Sub New(info As SerializationInfo, context As StreamingContext)
			MyBase.New(info, context)
		End Sub

		#End Region

		#Region "Methods"
		<SearchableProperty(False)>
		Public ReadOnly Property ProgrammerName() As StringProperty
			Get
				Return CType(Me.Properties("ProgrammerName"), StringProperty)
			End Get
		End Property

		Protected Overrides Sub InitializeProperties()
			Me.Properties.Add(New ScalarProperty(Me, "ModuleNumber", ScalarPropertyType.UnsignedInteger8Bits))
			Me.Properties.Add(New EnumerationProperty(Of GenericExtensionRegisterType)(Me, "RegisterType", 1))
			Me.Properties.Add(New ScalarProperty(Me, "Address", ScalarPropertyType.UnsignedInteger16Bits))
			' The array gives the three option fields in order. They are then renamed DataType,
			' ReadWrite and Endianness by position, and the getters above look them up by those
			' names.
			Me.Properties.Add(New ExtendedBitFieldProperty(Me, "Options", New Integer() {4, 1, 3}))
			Options.Bits(0).ChangeName("DataType")
			Options.Bits(1).ChangeName("ReadWrite")
			Options.Bits(2).ChangeName("Endianness")
			Me.Properties.Add(New ScalarProperty(Me, "Default", ScalarPropertyType.Real32Bits))
			Me.Properties.Add(New StringProperty(Me, "ProgrammerName"))
			' 255 is the module number a new register keeps until NotifyRelationAdded copies a
			' non-negative number from its extension.
			ModuleNumber.Value = 255
			' ProgrammerName only identifies the register for the lookup by name and is kept out
			' of the binary output.
			Me.ProgrammerName.IncludeInBinaryStream = False

			Save()
		End Sub

		Public Sub ConfigureProperties(ByVal resourceInfo As GenericExtensionRegisterInfo)
			Me.RegisterResourceInfo = resourceInfo
			Me.RegisterType.Value = resourceInfo.RegisterType
			Me.Options.GetField("DataType").Value = CInt(resourceInfo.DataType)
			Me.Options.GetField("ReadWrite").Value = If(resourceInfo.ReadWrite, 1, 0)
			Me.Options.GetField("Endianness").Value = resourceInfo.Endianness

			' Chooses the type of the Default value. Unsigned data types get an unsigned 32-bit
			' type, None and Float keep the current type (Real32Bits when first created), and
			' every other data type gets a signed 32-bit type.
			Select Case resourceInfo.DataType
				Case GenericExtensionRegisterDataType.UByte, GenericExtensionRegisterDataType.ULong, GenericExtensionRegisterDataType.UInteger
					Me.Default.Type = ScalarPropertyType.UnsignedInteger32Bits

				Case GenericExtensionRegisterDataType.None,
					GenericExtensionRegisterDataType.Float
					' DO NOTHING. CAN'T SET DEFAULT => FUTURE USE
				Case Else
					Me.Default.Type = ScalarPropertyType.SignedInteger32Bits
			End Select

			' Assigned in every case, including None and Float, converted to Double.
			Me.Default.Value = CDbl(resourceInfo.DefaultValue)
			Me.Address.Value = resourceInfo.Address
			ChangeMeasurementSystem(ResourceManager.Project.MeasurementSystem)
		End Sub

		Public Overrides Function CanCopyTo(resource As ConfigurableResource) As Boolean
			If Not MyBase.CanCopyTo(resource) Then
				Return False
			End If

			' Base rules must allow the copy first. The register-specific check is consulted only
			' after that.
			Return IsConfigurationSupported(resource)
		End Function

		Private Function IsConfigurationSupported(ByVal resource As ConfigurableResource) As Boolean
			Return True
		End Function

		Public Overrides Function GetConfigurationData() As IResourceConfigurationData
			' Refreshes the properties from the current extension definition so the data built by
			' the base reflects it.
			ReadRegisterConfigurationFromFile()
			Return MyBase.GetConfigurationData()
		End Function

		Private Sub ReadRegisterConfigurationFromFile()
			' Only the first relation in which this resource is the target is used. Its source
			' must be a ShortStackGenericExtensionResource, or the cast fails.
			If GetRelationsAsTarget().Count = 0 Then Exit Sub

			Dim parentGenericExtensionResource As ShortStackGenericExtensionResource = CType(GetRelationsAsTarget()(0).FromResource, ShortStackGenericExtensionResource)
			Dim genericExtensionId As Integer = CInt(parentGenericExtensionResource.ExtensionId.Value)

			Dim genericExtensionInfo As GenericExtensionInfo = GenericExtensionManager.GetGenericExtensionInfo(genericExtensionId)

			If genericExtensionInfo Is Nothing Then Exit Sub

			For Each genericExtensionRegisterInfo As GenericExtensionRegisterInfo In genericExtensionInfo.GenericExtensionRegisterDataInfos
				' The first register whose name exactly equals ProgrammerName wins. With no match,
				' the properties keep their current values.
				If genericExtensionRegisterInfo.Name.Equals(Me.ProgrammerName.Value) Then
					ConfigureProperties(genericExtensionRegisterInfo)
					Exit For
				End If
			Next
		End Sub

		Public Function GetGenericExtensionResource() As ShortStackGenericExtensionResource
			If GetRelationsAsTarget.Count > 0 Then
				Return DirectCast(GetRelationsAsTarget()(0).FromResource, ShortStackGenericExtensionResource)
			Else
				Return Nothing
			End If
		End Function

		Public Overrides Function GetDefaultNameToDisplay() As String
			Return String.Format("{0} {1}", ResourceManager.GetResourceDisplayName(Me.GetType()), GetIndexToDisplay())
		End Function

		Public Function GetPortRegisterIndex(ByVal name As String) As Integer
			If DataType = GenericExtensionRegisterDataType.Bit OrElse DataType = GenericExtensionRegisterDataType.Update Then
				For Each gxbt As GenericExtensionBitfieldInfo In Me.RegisterResourceInfo.Bitfields
					If gxbt.Name.Equals(name) Then
						' Packs the bitfield into one integer: length in bits 0 to 3, offset in
						' bits 4 to 7 and the register index in bits 8 to 15. For example, length
						' 3, offset 2 and index 5 give 3 + 0x20 + 0x500 = 0x523.
						Return (((gxbt.Length And &HF)) Or (gxbt.Offset << 4 And &HF0) Or (Index << 8 And &HFF00))
					End If
				Next
			End If
			' For other data types, or when no bitfield has the given name, the plain index is
			' returned.
			Return Index
		End Function

		Protected Friend Overrides Sub NotifyRelationAdded(relation As ResourceRelationship)
			MyBase.NotifyRelationAdded(relation)
			If TypeOf (relation.FromResource) Is ShortStackGenericExtensionResource Then
				Dim moduleNumberHolder As Double = CType(relation.FromResource, ShortStackGenericExtensionResource).GetModuleNumber()
				' A negative module number from the extension leaves the current value unchanged.
				If moduleNumberHolder >= 0 Then
					Me.ModuleNumber.Value = moduleNumberHolder
					Me.ModuleNumber.Save()
				End If
			End If
		End Sub

		#End Region
	End Class
End Namespace
