' Adds IP2 SmartSense support on top of the IP SmartSense platform extension. It registers this
' assembly for type surrogates, plus the toolbox, the compiler methods and three resource types.
' It also registers JSON writers and readers, display names for model types, the embedded device
' template XML, and the component class for "smartsensemodule" template elements. The writer,
' reader and template-component overrides call the base first and then add their own entries. The
' toolbox, compiler, resource-type and mapper overrides do not call the base.
Imports System.Text
Imports System.Reflection
Imports Braretix.Gpl.Model.Platforms.Common
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Gpl.Model.Toolboxes
Imports Braretix.Shared.ObjectRead
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization.SmartSense
Imports Braretix.Shared.ObjectWrite
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense

Namespace Platforms.IP2.SmartSense
	Public Class IP2SmartSensePlatformExtension
		Inherits IP.SmartSense.SmartSensePlatformExtension

#Region "Toolboxes"

		''' <summary>
		''' A null platform is still passed to the base constructor; only the surrogate registration
		''' is skipped. Registering the executing assembly lets the platform's inherited-type
		''' surrogate resolver find types defined here.
		''' </summary>
		Public Sub New(platform As Platforms.IP.IPPlatform)
			MyBase.New(platform)
			If platform IsNot Nothing Then
				platform.InheritedTypesSurrogateResolver.Register(System.Reflection.Assembly.GetExecutingAssembly())

			End If
		End Sub
		Protected Overrides Sub RegisterToolboxes()

			' The toolbox is added only when a platform is set and it supports the
			' "Template:SmartSenseModule" requirement.
			If (Me.Platform IsNot Nothing AndAlso Me.Platform.SupportsRequirement("Template:SmartSenseModule")) Then
				Me.DefaultToolboxExtensions.Add(New IP2SmartSenseToolbox())
			End If
		End Sub


#End Region

#Region "Compiler"

		Protected Overrides Sub RegisterCompiler()

			Dim c As New Compilation.IP2.SmartSense.IP2SmartSenseCompilation()

			' The compilation object registers its methods on this extension; no reference to it
			' is kept here.
			c.RegisterMethods(Me)

		End Sub

#End Region 'Compiler


#Region "ConfigurationResources"

		Protected Overrides Sub RegisterSupportedResourceTypes()
			' The common resource listed here is the type that the IP2 common resource converter
			' produces.
			Me.SupportedResourceTypes.Add(GetType(Configuration.IP2.SmartSense.IP2SmartSenseCommonResource))
			Me.SupportedResourceTypes.Add(GetType(Configuration.IP2.SmartSense.IP2SmartSenseModuleResource))
			Me.SupportedResourceTypes.Add(GetType(Configuration.IP2.SmartSense.IP2SmartSenseObjectResource))
		End Sub

#End Region 'ConfigurationResources


#Region "Writers & Readers"

		Public Overrides Sub RegisterConfigurationDefaultWriters(resolver As Braretix.Shared.ObjectWrite.ObjectWriterResolver)
			' The base writers are registered first. The entries below then map IP-namespace
			' SmartSense configuration types and enumeration member types to their IP2 JSON
			' writers.
			MyBase.RegisterConfigurationDefaultWriters(resolver)

			'SmartSense common resource
			resolver.RegisterObjectWriter(GetType(Configuration.IP.SmartSense.SmartSenseCustomAction), GetType(IP2SmartSenseCustomActionJsonWriter))
			resolver.RegisterObjectWriter(GetType(Configuration.IP.SmartSense.SmartSenseCustomActionCollection), GetType(IP2SmartSenseCustomActionCollectionJsonWriter))
			resolver.RegisterObjectWriter(GetType(Configuration.IP.SmartSense.SmartSenseEnumeration), GetType(IP2SmartSenseEnumerationJsonWriter))
			resolver.RegisterObjectWriter(GetType(FixedValueEnumerationMember), GetType(IP2SmartSenseFixedValueEnumerationMemberJsonWriter))
			resolver.RegisterObjectWriter(GetType(RangeEnumerationMember), GetType(IP2SmartSenseRangeEnumerationMemberJsonWriter))
			resolver.RegisterObjectWriter(GetType(Configuration.IP.SmartSense.SmartSenseLightGroupDefinition), GetType(IP2SmartSenseLightGroupDefinitionJsonWriter))
			resolver.RegisterObjectWriter(GetType(Configuration.IP.SmartSense.SmartSenseSunblindGroupDefinition), GetType(IP2SmartSenseSunblindGroupDefinitionJsonWriter))
			resolver.RegisterObjectWriter(GetType(Configuration.IP.SmartSense.SmartSenseScheduleComponent), GetType(IP2SmartSenseScheduleComponentJsonWriter))
			resolver.RegisterObjectWriter(GetType(Configuration.IP.SmartSense.SmartSenseSchedule), GetType(IP2SmartSenseScheduleJsonWriter))
			resolver.RegisterObjectWriter(GetType(Configuration.IP.SmartSense.SmartSenseLightGroup), GetType(IP2SmartSenseLightGroupJsonWriter))
			resolver.RegisterObjectWriter(GetType(Configuration.IP.SmartSense.SmartSenseSunblindGroup), GetType(IP2SmartSenseSunblindGroupJsonWriter))
			resolver.RegisterObjectWriter(GetType(Configuration.IP.SmartSense.SmartSenseNumericValue), GetType(IP2SmartSenseNumericValueJsonWriter))
			resolver.RegisterObjectWriter(GetType(Configuration.IP.SmartSense.SmartSenseEnumerationValue), GetType(IP2SmartSenseEnumerationValueJsonWriter))

		End Sub

		Public Overrides Sub RegisterConfigurationDefaultReaders(resolver As Braretix.Shared.ObjectRead.ObjectReaderResolver)
			MyBase.RegisterConfigurationDefaultReaders(resolver)

			' Readers cover fewer types than writers. The enumeration reader is keyed to the
			' general Enumeration type, while the enumeration writer is keyed to
			' SmartSenseEnumeration.
			resolver.RegisterObjectReader(GetType(Braretix.Gpl.Model.CustomEnumerations.Enumeration), GetType(IP2SmartSenseEnumerationJsonReader))
			resolver.RegisterObjectReader(GetType(FixedValueEnumerationMember), GetType(IP2SmartSenseFixedValueEnumerationMemberJsonReader))
			resolver.RegisterObjectReader(GetType(RangeEnumerationMember), GetType(IP2SmartSenseRangeEnumerationMemberJsonReader))
			resolver.RegisterObjectReader(GetType(Configuration.IP.SmartSense.SmartSenseNumericValue), GetType(IP2SmartSenseNumericValueJsonReader))
			resolver.RegisterObjectReader(GetType(Configuration.IP.SmartSense.SmartSenseEnumerationValue), GetType(IP2SmartSenseEnumerationValueJsonReader))

		End Sub


#End Region 'WRITERS_READERS

#Region "Representation Mapper"

		Public Overrides Sub InitializeEnumMemberRepresentationMapper(enumMemberRepresentationMapper As Braretix.Shared.Tools.EnumMemberRepresentationMapper)
			' Each model type value is paired with its text form; model types not listed get no
			' entry from this method.
			enumMemberRepresentationMapper.AddToMap(Configuration.IP.SmartSense.SmartSenseModelType.ECSmartSense, "Unitouch")
			enumMemberRepresentationMapper.AddToMap(Configuration.IP.SmartSense.SmartSenseModelType.ECSmartSenseH, "UnitouchH")
			enumMemberRepresentationMapper.AddToMap(Configuration.IP.SmartSense.SmartSenseModelType.ECSmartSenseHC, "UnitouchCH")
			enumMemberRepresentationMapper.AddToMap(Configuration.IP.SmartSense.SmartSenseModelType.ECMultiSensorBLE, "EcMultiSensorBle")
			enumMemberRepresentationMapper.AddToMap(Configuration.IP.SmartSense.SmartSenseModelType.ECIPThermostat, "Stat")

		End Sub

#End Region

		Public Overrides Function GetDeviceTemplateExtension() As String
			' The resource name must match the embedded file's manifest name. If it doesn't, the
			' stream is Nothing and reading its Length throws.
			Using fs = Assembly.GetExecutingAssembly().GetManifestResourceStream("Braretix.Gpl.IP2SmartSenseDeviceTemplate.xml")
				' A VB array declaration gives the upper index, so Length - 1 yields exactly
				' Length bytes; a 100-byte stream gives indices 0 to 99.
				Dim newBuffer(fs.Length - 1) As Byte
				fs.Read(newBuffer, 0, newBuffer.Length)
				' Decoded as UTF-8, and a leading byte-order mark is dropped.
				Return System.Text.Encoding.UTF8.GetString(newBuffer).TrimStart(ChrW(&HFEFF))
			End Using
		End Function

		Public Overrides Sub RegisterTemplateComponents(template As Braretix.Gpl.Model.Platforms.Common.DeviceTemplates.DeviceTemplate)
			MyBase.RegisterTemplateComponents(template)
			' Template elements named "smartsensemodule" are built as
			' IP2SmartSenseModuleDeviceRestComponent. It sets internalOnly only for the exact text
			' "true", and its internalModelType defaults to -1, which makes HasInternalModule
			' false.
			template.RegisterComponentForName("smartsensemodule", GetType(IP2SmartSenseModuleDeviceRestComponent))

		End Sub
	End Class

End Namespace
