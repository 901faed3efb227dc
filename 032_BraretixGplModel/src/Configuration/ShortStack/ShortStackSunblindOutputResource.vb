' Models one sunblind actuator output of a ShortStack device as a configurable resource. Its
' settings live in a name-keyed property collection, are filled from a light-and-sunblind module
' description, and are copied into a LON configuration-property tree. InitializeProperties
' registers the properties, and InternalSetupResource then binds five DRF properties to LonMark
' queries built from the output's index and seeds defaults for new resources. Each reverse-action
' boolean is kept in step with bit 0 of its options bitfield: edits flow from boolean to bit
' through OnResourcePropertyChanged, and loading flows from bit to boolean through
' DeserializeProperty. Runtime reads and writes go through a common network variable reached via
' the associated status resource.
Imports System.Drawing
Imports System.Runtime.CompilerServices
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.CodeLibrary
Imports Braretix.Gpl.Model.Networks.Lon
Imports Braretix.Gpl.Model.Persistence.Serialization
Imports Braretix.Gpl.Model.Platforms.ShortStack
Imports Braretix.Gpl.Model.Shapes.Blocks.ShortStack
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Namespaces

Imports Braretix.Shared.Properties
Imports System.Reflection

Namespace Configuration.ShortStack
	<Serializable()>
	<ComponentModel.Description("Sunblind Output")>
	<IncludeInStatistics(True)>
	<DefaultResourceMode(ResourceMode.MultipleIndexes Or ResourceMode.Dynamic Or ResourceMode.InactiveAllowed Or ResourceMode.SharingAllowed Or ResourceMode.MultipleResources)>
	<Braretix.Gpl.Model.Configuration.Common.ResourceConfigurationInfo("SunblindOutput")> _
    <ResourceBlockInfo(GetType(ShortStackSunblindOutput))>
	Public Class ShortStackSunblindOutputResource
		Inherits ShortStackObjectResource
		Implements INetworkVariableModifiableValue
		Implements ISynchronizationManagerResource
		Implements ICustomProjectResourceInsertion
		Implements ICommonResourceAssociation

#Region "Members"

		''' <summary>
		''' Cached module description for this output, filled lazily by the SunblindOutputInfo
		''' getter; it is not serialized, so it is looked up again after loading.
		''' </summary>
		<NonSerialized>
		Dim m_SunblindOutputInfo As SunblindOutputInfo
		''' <summary>
		''' Set only by SetupSynchronizationManagerResource; when True, InternalSetupResource skips
		''' the association with the common status resource. Being non-serialized, it is False again
		''' after deserialization.
		''' </summary>
		<NonSerialized>
		Dim m_IsStub As Boolean
		''' <summary>
		''' Selects which child field of this output's node Read returns; it is not serialized, so
		''' it holds its default after loading until set again.
		''' </summary>
		<NonSerialized>
		Dim m_NetworkValueType As SunblindOutputNetworkValueType
		''' <summary>
		''' Re-entrancy guard: True while OnResourcePropertyChanged writes into an options bitfield,
		''' so ShouldHandleChange ignores any change raised by that write.
		''' </summary>
		<NonSerialized>
		Private m_ManualChange As Boolean

#End Region

#Region "Properties Primitives"

		''' <summary>
		''' Every accessor in these regions fetches by string key from Properties and casts, so each
		''' key and target type must match the registration in InitializeProperties.
		''' </summary>
		Public ReadOnly Property ModuleNumber As ScalarProperty
			Get
				Return CType(Properties("ModuleNumber"), ScalarProperty)
			End Get
		End Property

		Public ReadOnly Property OutputNumber As ScalarProperty
			Get
				Return CType(Properties("OutputNumber"), ScalarProperty)
			End Get
		End Property

		Public ReadOnly Property OutputType As EnumerationProperty(Of LightAndSunblindOutputType)
			Get
				Return CType(Properties("OutputType"), EnumerationProperty(Of LightAndSunblindOutputType))
			End Get
		End Property

		Public ReadOnly Property TranslationTime As ScalarWithUnitsProperty
			Get
				Return CType(Properties("TranslationTime"), ScalarWithUnitsProperty)
			End Get
		End Property

		Public ReadOnly Property TranslationDefaultAction As ScalarWithUnitsProperty
			Get
				Return CType(Properties("TranslationDefaultAction"), ScalarWithUnitsProperty)
			End Get
		End Property

		Public ReadOnly Property RotationDefaultAction As ScalarWithUnitsProperty
			Get
				Return CType(Properties("RotationDefaultAction"), ScalarWithUnitsProperty)
			End Get
		End Property

		Public ReadOnly Property TranslationMinPosition As ScalarWithUnitsProperty
			Get
				Return CType(Properties("TranslationMinPosition"), ScalarWithUnitsProperty)
			End Get
		End Property

		Public ReadOnly Property TranslationMaxPosition As ScalarWithUnitsProperty
			Get
				Return CType(Properties("TranslationMaxPosition"), ScalarWithUnitsProperty)
			End Get
		End Property

		Public ReadOnly Property RotationTime As ScalarWithUnitsProperty
			Get
				Return CType(Properties("RotationTime"), ScalarWithUnitsProperty)
			End Get
		End Property

		Public ReadOnly Property RotationMinPosition As ScalarWithUnitsProperty
			Get
				Return CType(Properties("RotationMinPosition"), ScalarWithUnitsProperty)
			End Get
		End Property

		Public ReadOnly Property RotationMaxPosition As ScalarWithUnitsProperty
			Get
				Return CType(Properties("RotationMaxPosition"), ScalarWithUnitsProperty)
			End Get
		End Property

		Public ReadOnly Property RotationRealMinPosition As ScalarWithUnitsProperty
			Get
				Return CType(Properties("RotationRealMinPosition"), ScalarWithUnitsProperty)
			End Get
		End Property

		Public ReadOnly Property RotationRealMaxPosition As ScalarWithUnitsProperty
			Get
				Return CType(Properties("RotationRealMaxPosition"), ScalarWithUnitsProperty)
			End Get
		End Property

		Public ReadOnly Property TranslationOptions As BitFieldProperty
			Get
				Return CType(Properties("TranslationOptions"), BitFieldProperty)
			End Get
		End Property

		Public ReadOnly Property RotationOptions As BitFieldProperty
			Get
				Return CType(Properties("RotationOptions"), BitFieldProperty)
			End Get
		End Property

		Public ReadOnly Property RotationSteps As ScalarWithUnitsProperty
			Get
				Return CType(Properties("RotationSteps"), ScalarWithUnitsProperty)
			End Get
		End Property

		Public ReadOnly Property RotationStepDelay As ScalarWithUnitsProperty
			Get
				Return CType(Properties("RotationStepDelay"), ScalarWithUnitsProperty)
			End Get
		End Property

		Public ReadOnly Property BootDelay As ScalarWithUnitsProperty
			Get
				Return CType(Properties("BootDelay"), ScalarWithUnitsProperty)
			End Get
		End Property

		Public ReadOnly Property TypeId As ScalarProperty
			Get
				Return CType(Properties("TypeId"), ScalarProperty)
			End Get
		End Property

		Public ReadOnly Property IsNewSunblindOutput As BooleanProperty
			Get
				Return CType(Properties("IsNewSunblindOutput"), BooleanProperty)
			End Get
		End Property

#End Region

#Region "Properties"

		Public Property SunblindOutputInfo As SunblindOutputInfo
			Get
				' Lazy load: with nothing cached, the getter tries to find this output in its
				' module's description. If there is no related module or no name match, Nothing is
				' returned and the lookup is retried on the next read.
				If m_SunblindOutputInfo Is Nothing Then
					ReadSunblindOutputConfigurationFromFile()
				End If
				Return m_SunblindOutputInfo
			End Get
			Set(value As SunblindOutputInfo)
				' ConfigureProperties also assigns through this setter, which is how the lazy load
				' fills the cache.
				m_SunblindOutputInfo = value
			End Set
		End Property

		Public ReadOnly Property ObjectType As ScalarProperty
			Get
				Return CType(Properties("ObjectType"), ScalarProperty)
			End Get
		End Property

		Public ReadOnly Property InputSunblindSettingCovPeriod As DrfConfigurationProperty
			Get
				Return CType(Properties("InputSunblindSettingCovPeriod"), DrfConfigurationProperty)
			End Get
		End Property


		Public ReadOnly Property OutputSunblindSettingFwdCovMinSendTime As DrfConfigurationProperty
			Get
				Return CType(Properties("OutputSunblindSettingFwdCovMinSendTime"), DrfConfigurationProperty)
			End Get
		End Property

		Public ReadOnly Property OutputSunblindSettingFwdCovPeriod As DrfConfigurationProperty
			Get
				Return CType(Properties("OutputSunblindSettingFwdCovPeriod"), DrfConfigurationProperty)
			End Get
		End Property

		Public ReadOnly Property OutputSunblindStatusCovMinSendTime As DrfConfigurationProperty
			Get
				Return CType(Properties("OutputSunblindStatusCovMinSendTime"), DrfConfigurationProperty)
			End Get
		End Property

		Public ReadOnly Property OutputSunblindStatusCovPeriod As DrfConfigurationProperty
			Get
				Return CType(Properties("OutputSunblindStatusCovPeriod"), DrfConfigurationProperty)
			End Get
		End Property

		Public ReadOnly Property LmoName As String
			Get
				' Index is zero-based while the name is one-based and padded to two digits: Index
				' 0 gives "SblndAct01" and Index 11 gives "SblndAct12". This is the LonMark object
				' every query in InternalSetupResource starts from.
				Return String.Format("SblndAct{0:00}", Me.Index + 1)
			End Get
		End Property

		Public ReadOnly Property InputSunblindSettingName As String
			Get
				' Same one-based numbering without padding, so Index 0 gives "nviSblndSet_1"; the
				' two names below follow the same rule and feed the per-variable
				' configuration-property queries.
				Return String.Format("nviSblndSet_{0}", Me.Index + 1)
			End Get
		End Property

		Public ReadOnly Property OutputSunblindSettingFwdName As String
			Get
				Return String.Format("nvoSblndSetFwd_{0}", Me.Index + 1)
			End Get
		End Property

		Public ReadOnly Property OutputSunblindStatusName As String
			Get
				Return String.Format("nvoSblndStatus_{0}", Me.Index + 1)
			End Get
		End Property

		Public ReadOnly Property CovPeriod As DrfConfigurationProperty
			Get
				' These two values come from the common status resource, looked up afresh on each
				' access, not from this resource's own properties.
				Return Me.GetCommonResource.CovPeriod
			End Get
		End Property


		Public ReadOnly Property CovMinSendTime As DrfConfigurationProperty
			Get
				Return Me.GetCommonResource.CovMinSendTime
			End Get
		End Property

		Public ReadOnly Property ProgrammerName As StringProperty
			Get
				Return CType(Properties("ProgrammerName"), StringProperty)
			End Get
		End Property

		Public Property NetworkValueType As SunblindOutputNetworkValueType
			Get
				Return m_NetworkValueType
			End Get
			Set(value As SunblindOutputNetworkValueType)
				m_NetworkValueType = value
			End Set
		End Property

		Public ReadOnly Property SunblindActuatorConfiguration As DrfConfigurationProperty
			Get
				Return CType(Properties("SunblindActuatorConfiguration"), DrfConfigurationProperty)
			End Get
		End Property

#Region "ModuleIdentifier"

		Public ReadOnly Property ModuleIdentifier As ScalarProperty
			Get
				Return CType(Properties("ModuleIdentifier"), ScalarProperty)
			End Get
		End Property

#End Region

#Region "TranslationReverseAction (Composed of TranslationOptions)"

		' This property is composed of 1 single bit, composed into TranslationOptions
		Public ReadOnly Property TranslationReverseAction As BooleanProperty
			Get
				Return CType(Properties("TranslationReverseAction"), BooleanProperty)
			End Get
		End Property

#End Region

#Region "RotationReverseAction (Composed of RotationOptions)"

		' This property is composed of 1 single bit, composed into RotationOptions
		Public ReadOnly Property RotationReverseAction As BooleanProperty
			Get
				Return CType(Properties("RotationReverseAction"), BooleanProperty)
			End Get
		End Property

#End Region

#End Region

#Region "Constructors"

		Public Sub New(index As Integer)
			MyBase.New(index)
		End Sub

		''' <summary>
		''' Deserialization constructor; restoring state is left to the base class, and the composed
		''' booleans are rebuilt afterwards in DeserializeProperty.
		''' </summary>
		Protected Sub New( _
					info As System.Runtime.Serialization.SerializationInfo, _
					context As System.Runtime.Serialization.StreamingContext)
			MyBase.New(info, context)
		End Sub

#End Region

#Region "Initialize"

		Protected Overrides Sub InitializeProperties()
			MyBase.InitializeProperties()
			' The names registered here are the keys the accessors above use, so renaming one
			' requires changing both places.
			Properties.Add(New ScalarProperty(Me, "ModuleNumber", ScalarPropertyType.UnsignedInteger8Bits))
			Properties.Add(New ScalarProperty(Me, "OutputNumber", ScalarPropertyType.UnsignedInteger8Bits))
			Properties.Add(New EnumerationProperty(Of LightAndSunblindOutputType)(Me, "OutputType", 1))
			Properties.Add(New Braretix.Gpl.Model.Configuration.Common.ScalarWithUnitsProperty(Me, "TranslationTime", ScalarPropertyType.UnsignedInteger32Bits))
			Properties.Add(New Braretix.Gpl.Model.Configuration.Common.ScalarWithUnitsProperty(Me, "TranslationMinPosition", ScalarPropertyType.Real32Bits))
			Properties.Add(New Braretix.Gpl.Model.Configuration.Common.ScalarWithUnitsProperty(Me, "TranslationMaxPosition", ScalarPropertyType.Real32Bits))
			Properties.Add(New Braretix.Gpl.Model.Configuration.Common.ScalarWithUnitsProperty(Me, "TranslationDefaultAction", ScalarPropertyType.Real32Bits))
			' Both options fields are 8-bit bitfields; this class ties only bit 0 of each to the
			' matching reverse-action boolean.
			Properties.Add(New BitFieldProperty(Me, "TranslationOptions", 8))
			Properties.Add(New Braretix.Gpl.Model.Configuration.Common.ScalarWithUnitsProperty(Me, "RotationTime", ScalarPropertyType.UnsignedInteger32Bits))
			Properties.Add(New Braretix.Gpl.Model.Configuration.Common.ScalarWithUnitsProperty(Me, "RotationRealMinPosition", ScalarPropertyType.Real32Bits))
			Properties.Add(New Braretix.Gpl.Model.Configuration.Common.ScalarWithUnitsProperty(Me, "RotationRealMaxPosition", ScalarPropertyType.Real32Bits))
			Properties.Add(New Braretix.Gpl.Model.Configuration.Common.ScalarWithUnitsProperty(Me, "RotationMinPosition", ScalarPropertyType.Real32Bits))
			Properties.Add(New Braretix.Gpl.Model.Configuration.Common.ScalarWithUnitsProperty(Me, "RotationMaxPosition", ScalarPropertyType.Real32Bits))
			Properties.Add(New Braretix.Gpl.Model.Configuration.Common.ScalarWithUnitsProperty(Me, "RotationDefaultAction", ScalarPropertyType.Real32Bits))
			Properties.Add(New BitFieldProperty(Me, "RotationOptions", 8))
			Properties.Add(New Braretix.Gpl.Model.Configuration.Common.ScalarWithUnitsProperty(Me, "RotationSteps", ScalarPropertyType.Real32Bits))
			Properties.Add(New Braretix.Gpl.Model.Configuration.Common.ScalarWithUnitsProperty(Me, "RotationStepDelay", ScalarPropertyType.UnsignedInteger32Bits))
			Properties.Add(New Braretix.Gpl.Model.Configuration.Common.ScalarWithUnitsProperty(Me, "BootDelay", ScalarPropertyType.UnsignedInteger32Bits))
			Properties.Add(New DrfConfigurationProperty(Me, "SunblindActuatorConfiguration"))
			Properties.Add(New DrfConfigurationProperty(Me, "InputSunblindSettingCovPeriod"))
			Properties.Add(New DrfConfigurationProperty(Me, "OutputSunblindSettingFwdCovMinSendTime"))
			Properties.Add(New DrfConfigurationProperty(Me, "OutputSunblindSettingFwdCovPeriod"))
			Properties.Add(New DrfConfigurationProperty(Me, "OutputSunblindStatusCovMinSendTime"))
			Properties.Add(New DrfConfigurationProperty(Me, "OutputSunblindStatusCovPeriod"))
			Properties.Add(New ScalarProperty(Me, "ObjectType", ScalarPropertyType.UnsignedInteger8Bits))
			Properties.Add(New StringProperty(Me, "ProgrammerName"))
			Properties.Add(New ScalarProperty(Me, "TypeId", ScalarPropertyType.UnsignedInteger8Bits))
			Properties.Add(New BooleanProperty(Me, "IsNewSunblindOutput"))
			Properties.Add(New ScalarProperty(Me, "ModuleIdentifier", ScalarPropertyType.SignedInteger8Bits))
			Properties.Add(New BooleanProperty(Me, "TranslationReverseAction"))
			Properties.Add(New BooleanProperty(Me, "RotationReverseAction"))
			' The new-output flag starts as the resource's IsNew state. ConfigureProperties passes
			' it to the module manager and then clears it, so only the first call sees True.
			Me.IsNewSunblindOutput.Value = Me.IsNew
			' The properties below are kept out of the binary stream; GetConfigurationData copies
			' the actuator values into the SunblindActuatorConfiguration tree instead.
			Me.ObjectType.IncludeInBinaryStream = False
			Me.TypeId.IncludeInBinaryStream = False
			Me.IsNewSunblindOutput.IncludeInBinaryStream = False
			' Not serialized either, so a loaded resource gets this flag only from the assignment
			' above.
			Me.IsNewSunblindOutput.CanBeSerialized = False
			Me.ProgrammerName.IncludeInBinaryStream = False
			Me.TranslationTime.IncludeInBinaryStream = False
			Me.TranslationMinPosition.IncludeInBinaryStream = False
			Me.TranslationMaxPosition.IncludeInBinaryStream = False
			Me.TranslationDefaultAction.IncludeInBinaryStream = False
			Me.TranslationOptions.IncludeInBinaryStream = False
			Me.RotationTime.IncludeInBinaryStream = False
			Me.RotationRealMinPosition.IncludeInBinaryStream = False
			Me.RotationRealMaxPosition.IncludeInBinaryStream = False
			Me.RotationMinPosition.IncludeInBinaryStream = False
			Me.RotationMaxPosition.IncludeInBinaryStream = False
			Me.RotationDefaultAction.IncludeInBinaryStream = False
			Me.RotationOptions.IncludeInBinaryStream = False
			Me.RotationSteps.IncludeInBinaryStream = False
			Me.RotationStepDelay.IncludeInBinaryStream = False
			Me.BootDelay.IncludeInBinaryStream = False
			' The configuration tree is not serialized with the resource; InternalSetupResource
			' binds it to a LON configuration property.
			Me.SunblindActuatorConfiguration.CanBeSerialized = False
			' Starts at -1, which the signed 8-bit type allows; InsertIntoProject and the
			' post-load lookup both match modules on this identifier.
			Me.ModuleIdentifier.Value = -1
			Me.ModuleIdentifier.IncludeInBinaryStream = False
			Me.ModuleNumber.KeepDefaultOnClone = True
			' The reverse-action booleans are neither serialized nor streamed; DeserializeProperty
			' rebuilds them from bit 0 of the options fields.
			Me.TranslationReverseAction.CanBeSerialized = False
			Me.TranslationReverseAction.IncludeInBinaryStream = False
			Me.RotationReverseAction.CanBeSerialized = False
			Me.RotationReverseAction.IncludeInBinaryStream = False
			Me.Save()
		End Sub

#End Region

		Protected Overrides Sub InternalSetupResource()
			MyBase.InternalSetupResource()
			' Stubs marked by SetupSynchronizationManagerResource and resources with a negative
			' index get no association with the common status resource.
			If Not m_IsStub AndAlso Index >= 0 Then
				ResourceManager.AddRelation(Me, Me.GetCommonResource(), ResourceRelationshipType.Association)
			End If
			Dim lonService As Network.Data.Lon.ILonService = Me.DevicePlatform.Device.GetService(Of Network.Data.Lon.ILonService)()

			' Each query path runs from the LonMark object named by LmoName down to a
			' configuration property. The actuator tree sits directly on the object, while the COV
			' settings below sit on individual network variables.
			Dim query = String.Format("LonMarkObjects:ProgrammaticName=""{0}""" & _
			"/ConfigurationProperties:ProgrammaticName=UCPTsunblindActuatorConfiguration", Me.LmoName)
			Me.ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(Me.SunblindActuatorConfiguration, query))
			' Only the actuator configuration format carries the program ID; the standard SCPT
			' formats below are created without it.
			Me.SunblindActuatorConfiguration.Format = New Network.Data.Lon.TypeFormatInfo("UCPTsunblindActuatorConfiguration", lonService.ProgramId)

			' 'nviSblndSet_x' 
			query = String.Format("LonMarkObjects:ProgrammaticName=""{0}""" & _
				"/NetworkVariables:ProgrammaticName={1}" & _
				"/ConfigurationProperties:ProgrammaticName=SCPTmaxRcvTime", Me.LmoName, Me.InputSunblindSettingName)
			Me.ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(Me.InputSunblindSettingCovPeriod, query))
			Me.InputSunblindSettingCovPeriod.Format = New Network.Data.Lon.TypeFormatInfo("SCPTmaxRcvTime")

			' 'nvoSblndSetFwd_x' 
			query = String.Format("LonMarkObjects:ProgrammaticName=""{0}""" & _
				"/NetworkVariables:ProgrammaticName={1}" & _
				"/ConfigurationProperties:ProgrammaticName=SCPTminSendTime", Me.LmoName, Me.OutputSunblindSettingFwdName)
			Me.ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(Me.OutputSunblindSettingFwdCovMinSendTime, query))
			Me.OutputSunblindSettingFwdCovMinSendTime.Format = New Network.Data.Lon.TypeFormatInfo("SCPTminSendTime")

			query = String.Format("LonMarkObjects:ProgrammaticName=""{0}""" & _
				"/NetworkVariables:ProgrammaticName={1}" & _
				"/ConfigurationProperties:ProgrammaticName=SCPTmaxSendTime", Me.LmoName, Me.OutputSunblindSettingFwdName)
			Me.ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(Me.OutputSunblindSettingFwdCovPeriod, query))
			Me.OutputSunblindSettingFwdCovPeriod.Format = New Network.Data.Lon.TypeFormatInfo("SCPTmaxSendTime")

			' 'nvoSblndStatus_x' 
			query = String.Format("LonMarkObjects:ProgrammaticName=""{0}""" & _
				"/NetworkVariables:ProgrammaticName={1}" & _
				"/ConfigurationProperties:ProgrammaticName=SCPTminSendTime", Me.LmoName, Me.OutputSunblindStatusName)
			Me.ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(Me.OutputSunblindStatusCovMinSendTime, query))
			Me.OutputSunblindStatusCovMinSendTime.Format = New Network.Data.Lon.TypeFormatInfo("SCPTminSendTime")

			query = String.Format("LonMarkObjects:ProgrammaticName=""{0}""" & _
				"/NetworkVariables:ProgrammaticName={1}" & _
				"/ConfigurationProperties:ProgrammaticName=SCPTmaxSendTime", Me.LmoName, Me.OutputSunblindStatusName)
			Me.ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(Me.OutputSunblindStatusCovPeriod, query))
			Me.OutputSunblindStatusCovPeriod.Format = New Network.Data.Lon.TypeFormatInfo("SCPTmaxSendTime")

			' Let's init the resource in case it's IsNew
			If Me.IsNew Then
				' Defaults apply only to new resources, so existing or loaded values are not
				' overwritten: 600 for the receive and send periods and 10 for both minimum send
				' times, then saved.
				Me.InputSunblindSettingCovPeriod.Value = 600
				Me.OutputSunblindSettingFwdCovMinSendTime.Value = 10
				Me.OutputSunblindStatusCovMinSendTime.Value = 10

				Me.OutputSunblindSettingFwdCovPeriod.Value = 600
				Me.OutputSunblindStatusCovPeriod.Value = 600

				Me.Save()
			End If
		End Sub

#Region "OnPropertyValueChanged"

		''' <summary>
		''' Gate for OnResourcePropertyChanged: a change is processed only when no manual sync is
		''' running, no deserialization is in progress, and the root event's old and new values
		''' differ by Object.Equals.
		''' </summary>
		Protected Function ShouldHandleChange(e As Configuration.ResourcePropertyChangedEventArgs) As Boolean
			' If we're already updating properties manually, we leave the function
			If m_ManualChange Then
				Return False
			End If

			' If the resource is being deserialized, should not handle the property changed event.
			If InDeserializationProcess Then
				Return False
			End If

			' If the new value is same as old value, no need to continue.
			If Object.Equals(e.RootEvent.OldValue, _
				e.RootEvent.NewValue) Then
				Return False
			End If

			Return True
		End Function

		Protected Overrides Sub OnResourcePropertyChanged(e As Configuration.ResourcePropertyChangedEventArgs)
			' Handle the non-XOR case 
			If ShouldHandleChange(e) Then
				Try
					' Set the flag prior to Setting the property that will trigger a change on another property so we don't
					' trigger an infinite loop
					m_ManualChange = True

					' The flag is a constant True, so each branch simply tests whether the root
					' event's property is that reverse-action boolean.
					Dim isXORBetweenReverseActionAndOptions As Boolean = True
					If (isXORBetweenReverseActionAndOptions = ((e.RootEvent.Property Is TranslationReverseAction))) Then
						' The directly raised event must also be for the boolean itself. Otherwise
						' Exit Try leaves the block, the Finally still clears the guard, and the
						' base handler still runs.
						If e.Property IsNot TranslationReverseAction Then
							Exit Try
						End If
						' Bit 0 of the options bitfield takes the boolean's value; any change this
						' raises is filtered out because the guard is still set.
						TranslationOptions.Value.Item(0).Value = TranslationReverseAction.Value
						TranslationOptions.Save()
					ElseIf (isXORBetweenReverseActionAndOptions = (e.RootEvent.Property Is RotationReverseAction)) Then
						If e.Property IsNot RotationReverseAction Then
							Exit Try
						End If
						RotationOptions.Value.Item(0).Value = RotationReverseAction.Value
						RotationOptions.Save()
					End If
				Finally
					m_ManualChange = False
				End Try
			End If
			' The base handler runs for every change, handled or not, and only after the guard has
			' been cleared.
			MyBase.OnResourcePropertyChanged(e)
		End Sub

#End Region

#Region "GetCommonNetworkVariable (OutputVariable)"

		''' <summary>
		''' Finds the common network variable by programmatic name under the Program LonMark object.
		''' It then switches the variable to the format reported by the common status resource,
		''' using the first file scope and this device's program ID, before IsManual and Read index
		''' into it.
		''' </summary>
		Function GetCommonNetworkVariable() As Network.Data.Lon.INetworkVariable
			Dim lonService As Network.Data.Lon.ILonService = Me.DevicePlatform.Device.GetService(Of Network.Data.Lon.ILonService)()
			Dim commonNetworkVariable As Network.Data.Lon.INetworkVariable = _
				CType(CType(lonService.LonMarkObjects!Program, Network.Data.Lon.ILonObject).GetObjectFromQuery("NetworkVariables:ProgrammaticName=" &
				Me.CommonOutputVariableName, False), Network.Data.Lon.INetworkVariable)
			commonNetworkVariable.ChangeFormat( _
				New Network.Data.Lon.TypeFormatInfo( _
					Me.GetCommonResource.GetCommonVariableFormat, Network.Data.Lon.Drf.FileScope.First, lonService.ProgramId))
			Return commonNetworkVariable
		End Function

#End Region

#Region "ConfigureProperties"

		Public Sub ConfigureProperties(sunblindOutputInfo As SunblindOutputInfo)
			' Assigning through the property setter caches the info, so the SunblindOutputInfo
			' getter stops reloading.
			Me.SunblindOutputInfo = sunblindOutputInfo
			' The current new-output flag is passed along. It is cleared below, so later calls
			' pass False.
			LightAndSunblindModuleManager.ConfigureResourceProperties(Me, sunblindOutputInfo.SunblindOutputProperties, Me.IsNewSunblindOutput.Value)
			' Runs after the module values are set, so the project's measurement system applies to
			' them.
			Me.ChangeMeasurementSystem(Me.ResourceManager.Project.MeasurementSystem)
			Me.IsNewSunblindOutput.Value = False
		End Sub

#End Region

#Region "GetConfigurationData"

		Public Overrides Function GetConfigurationData() As Configuration.IResourceConfigurationData
			' Refreshes the properties from the module description first, so the tree below
			' receives current module values.
			ReadSunblindOutputConfigurationFromFile()
			' Update the active configuration data if applicable 
			' NOTE: 1- This is important for making resource creations / modifications part of the same transaction (the same backup)
			' NOTE: 2- Do NOT update properties that are directly bound to LonTalk network configuration properties because the values will be
			' forced to the LON values by the linked property mechanism (Resource.ProcessLinkedProperties) when the project is opened,
			' which will have another undesired consequence: when saving the project, instead of not detecting any modification 
			' and simply copying the app DB file, it will now need to save the BAC file as well
			If Me.SunblindActuatorConfiguration.Value IsNot Nothing Then
				Dim sunblindActuatorConfigurationNode As Network.Data.Lon.Drf.TreeNodeBase
				' The tree is updated only when a tree value exists and this resource is the
				' target of a relation. Such relations come from a module, as
				' ReadSunblindOutputConfigurationFromFile relies on; without one, only the base
				' data is returned.
				If Me.GetRelationsAsTarget.Count > 0 Then
					' Node 0 holds the five translation fields in this order: time, minimum,
					' maximum, default action and reverse action.
					sunblindActuatorConfigurationNode = Me.SunblindActuatorConfiguration.ValueNode.Nodes(0)
					sunblindActuatorConfigurationNode.Nodes(0).Value = Me.TranslationTime.Value
					sunblindActuatorConfigurationNode.Nodes(1).Value = Me.TranslationMinPosition.Value
					sunblindActuatorConfigurationNode.Nodes(2).Value = Me.TranslationMaxPosition.Value
					sunblindActuatorConfigurationNode.Nodes(3).Value = Me.TranslationDefaultAction.Value
					sunblindActuatorConfigurationNode.Nodes(4).Value = Me.TranslationReverseAction.Value

					' Node 1 holds the rotation fields. Indices 0 to 6 and 8 to 9 are written
					' here, and index 7 keeps whatever value the bound tree already has.
					sunblindActuatorConfigurationNode = Me.SunblindActuatorConfiguration.ValueNode.Nodes(1)
					sunblindActuatorConfigurationNode.Nodes(0).Value = Me.RotationTime.Value
					sunblindActuatorConfigurationNode.Nodes(1).Value = Me.RotationRealMinPosition.Value
					sunblindActuatorConfigurationNode.Nodes(2).Value = Me.RotationRealMaxPosition.Value
					sunblindActuatorConfigurationNode.Nodes(3).Value = Me.RotationMinPosition.Value
					sunblindActuatorConfigurationNode.Nodes(4).Value = Me.RotationMaxPosition.Value
					sunblindActuatorConfigurationNode.Nodes(5).Value = Me.RotationDefaultAction.Value
					sunblindActuatorConfigurationNode.Nodes(6).Value = Me.RotationReverseAction.Value
					sunblindActuatorConfigurationNode.Nodes(8).Value = Me.RotationSteps.Value
					sunblindActuatorConfigurationNode.Nodes(9).Value = Me.RotationStepDelay.Value

					' Node 2 is a single scalar rather than a group, so it is cast and set
					' directly to the boot delay.
					DirectCast(Me.SunblindActuatorConfiguration.ValueNode.Nodes(2), Network.Data.Lon.Drf.ScalarTreeNode).Value = Me.BootDelay.Value
				End If
			End If
			Return MyBase.GetConfigurationData()
		End Function

#End Region

		Private Sub ReadSunblindOutputConfigurationFromFile()
			' Count is an Integer used as a condition, so any nonzero count passes. Only the first
			' target relation is used, and its source must be a light-and-sunblind module resource
			' for the cast to succeed.
			If Me.GetRelationsAsTarget.Count Then
				' The module identifier is taken from the related module resource, not from this
				' resource's own ModuleIdentifier property.
				Dim lightAndSunblindModule = LightAndSunblindModuleManager.GetLightAndSunblindModule(CInt(CType(Me.GetRelationsAsTarget.Item(0).FromResource(), ShortStackLightAndSunblindModuleResource).ModuleIdentifier.Value))
				If lightAndSunblindModule IsNot Nothing Then
					Dim sunblindOutputs As List(Of SunblindOutputInfo) = lightAndSunblindModule.SunblindOutputs
					' The first output whose name equals ProgrammerName, ignoring case under the
					' invariant culture, is applied and the search stops. With no match, nothing
					' changes.
					For Each sunblindOutputInfo As SunblindOutputInfo In sunblindOutputs
						If sunblindOutputInfo.Name.Equals(ProgrammerName.Value, StringComparison.InvariantCultureIgnoreCase) Then
							ConfigureProperties(sunblindOutputInfo)
							Return
						End If
					Next
				End If
			End If
		End Sub

		Public Function GetModuleNameToDisplay() As String
			' Returns the name of the first module that links to this output, or an empty string
			' when none does.
			If GetRelationsAsTarget.Count > 0 Then
				Return GetRelationsAsTarget.Item(0).FromResource.Name
			Else
				Return String.Empty
			End If
		End Function

#Region "ICommonResourceAssociation"

		Friend Function GetCommonResource() As INetworkVariableStatusResource
			' A new helper is built on each call, so the status resource is looked up every time
			' rather than cached.
			Return (New ShortStackNetworkVariableStatusHelper).GetNetworkVariableStatusResource(Me)
		End Function

		Private Function GetCommonResourceName() As String Implements ICommonResourceAssociation.GetCommonResourceName
			Dim common As INetworkVariableStatusResource = Me.GetCommonResource
			' A ShortStack status resource reports its NetworkName property; any other kind
			' reports its common variable name.
			If TypeOf common Is ShortStackNetworkVariableStatusResource Then
				Return DirectCast(common, ShortStackNetworkVariableStatusResource).NetworkName.Value
			Else
				Return common.GetCommonVariableName
			End If
		End Function

#End Region

#Region "INetworkVariableModifiableValue"

		Public ReadOnly Property CommonOutputVariableName As String
			Get
				Return Me.GetCommonResource.GetCommonVariableName
			End Get
		End Property

		' Determine if the common network variable has the bit corresponding to this channel set (true) or reset (false) 
		Public Function IsManual(forceRefresh As Boolean) As Boolean Implements INetworkVariableModifiableValue.IsManual
			' Look if the common network variable has the bit corresponding to this channel set (true) or reset (false) 
			Dim networkVariable As Network.Data.Lon.INetworkVariable = Me.GetCommonNetworkVariable()
			If forceRefresh Then
				networkVariable.Refresh()
			End If
			' The slot count is the smaller of the platform's limit for this resource type and the
			' values per common variable, so indexes wrap within one variable. A count of zero
			' would make Mod throw.
			Dim maximumNumberOfResource As Integer = Math.Min(Me.DevicePlatform.GetMaximumNumberOfResource(Me.GetType), Me.GetCommonResource.NumberOfValuesPerNV)
			' Mod binds tighter than +, so manual flags sit in the block after the value nodes.
			' With 8 slots, Index 10 gives 10 Mod 8 + 8 = 10.
			Dim index As Integer = Me.Index Mod maximumNumberOfResource + maximumNumberOfResource
			Return networkVariable.RootFieldNode.Nodes(index).Value
		End Function

		Public Function Read(forceRefresh As Boolean) As Object Implements INetworkVariableModifiableValue.Read
			' Look if the common network variable has the bit corresponding to this channel set (true) or reset (false) 
			Dim networkVariable As Network.Data.Lon.INetworkVariable = Me.GetCommonNetworkVariable()
			If forceRefresh Then
				networkVariable.Refresh()
			End If
			Dim maximumNumberOfResource As Integer = Math.Min(Me.DevicePlatform.GetMaximumNumberOfResource(Me.GetType), Me.GetCommonResource.NumberOfValuesPerNV)
			' Same wrapping without the offset: with 8 slots, Index 10 reads value node 2, then
			' the child selected by NetworkValueType.
			Dim index As Integer = Me.Index Mod maximumNumberOfResource
			Return networkVariable.RootFieldNode.Nodes(index).Nodes(NetworkValueType).Value
		End Function

		ReadOnly Property ValueType() As ModifiableValueType Implements INetworkVariableModifiableValue.ValueType
			Get
				Return ModifiableValueType.Numeric
			End Get
		End Property

		Public Sub Write(value As Double, modeIsManual As Boolean) Implements INetworkVariableModifiableValue.Write
			' Writing is delegated entirely to the shared helper, together with this device's
			' platform.
			ShortStackObjectResourceModifyHelper.Write(Me.DevicePlatform, Me, value, modeIsManual)
		End Sub

		Public Overrides Sub Delete()
			Dim networkVariableStatusHelper As ShortStackNetworkVariableStatusHelper = New ShortStackNetworkVariableStatusHelper
			' The status resource is deactivated before the base delete runs.
			networkVariableStatusHelper.DeactivateNetworkVariableStatusResource(Me)
			MyBase.Delete()
		End Sub

#End Region

#Region "ISynchronizationManagerResource - Fields"

		Public Sub SetupSynchronizationManagerResource() Implements ISynchronizationManagerResource.SetupSynchronizationManagerResource
			' Must run before InternalSetupResource to keep the association out; nothing in this
			' class sets the flag back to False.
			m_IsStub = True
		End Sub

#End Region

#Region "ICustomProjectResourceInsertion"

		Public Function InsertIntoProject(placeHolderInsertHelper As CodeSnippetPlaceHolderInsertHelper, prj As Project,
			preferredIndex As Integer, overrideConfiguration As Boolean) As CustomProjectResourceInsertionResult Implements ICustomProjectResourceInsertion.InsertIntoProject
			Dim lightAndSunblindModule As ShortStackLightAndSunblindModuleResource = Nothing
			Dim lightAndSunblindModules = prj.ResourceManager.GetResources(GetType(ShortStackLightAndSunblindModuleResource), True)
			For Each resmgr As ShortStackLightAndSunblindModuleResource In lightAndSunblindModules
				' A module matches only when its identifier equals this output's ModuleIdentifier
				' and its Number equals ModuleNumber; the first match wins.
				If resmgr.ModuleIdentifier.Value = Me.ModuleIdentifier.Value AndAlso resmgr.Number.Value = Me.ModuleNumber.Value Then
					lightAndSunblindModule = resmgr
					Exit For
				End If
			Next
			Dim sunblindOutputDestination As ShortStackSunblindOutputResource = Nothing
			Dim lightAndSunblindModuleDestination As ShortStackLightAndSunblindModuleResource = Nothing
			' Si le module intelligent SYDM n'existe dans le projet : on crée un module intelligent
			If lightAndSunblindModule Is Nothing Then
				' With no matching module, a new module resource is created, registered, given
				' this output's identifier and number, and saved before its outputs are searched.
				lightAndSunblindModuleDestination = prj.ResourceManager.CreateNextResource(GetType(ShortStackLightAndSunblindModuleResource), Nothing, String.Empty, True)
				prj.ResourceManager.AddResourceInfo(lightAndSunblindModuleDestination)

				lightAndSunblindModuleDestination.ModuleIdentifier.Value = Me.ModuleIdentifier.Value
				lightAndSunblindModuleDestination.Number.Value = Me.ModuleNumber.Value
				lightAndSunblindModuleDestination.Save()

				' The new module may have no related output with this programmer name. The
				' destination is then Nothing, and the result reports no match.
				sunblindOutputDestination = FindSunblindOutputFromModule(lightAndSunblindModuleDestination)
			Else
				' Sinon, on va chercher la sortie et on importe la sortie sur cette entrée
				sunblindOutputDestination = FindSunblindOutputFromModule(lightAndSunblindModule)
			End If
			' On a maintenant le module intelligent et la sortie associée dans le projet de destination
			' On peut comparer les sorties et décider de les copier ou non (dans le else)
			Dim sunblindOutputDestinationMatchesTemplate As Boolean = False
			If sunblindOutputDestination IsNot Nothing Then
				' Configuration is copied only when overriding is requested or the destination
				' itself came from the snippet insertion. Otherwise the existing destination is
				' returned as is and reported as not matching the template.
				If overrideConfiguration OrElse placeHolderInsertHelper.IsSnippetCreatedResource(sunblindOutputDestination) Then
					ObjectPropertyBindingHelper.DisposeContainerIncommingBindings(sunblindOutputDestination, True)
					MyBase.CopyTo(sunblindOutputDestination)
					sunblindOutputDestinationMatchesTemplate = True
				End If
			End If

			Return New CustomProjectResourceInsertionResult(sunblindOutputDestination, sunblindOutputDestinationMatchesTemplate)
		End Function


		Private Function FindSunblindOutputFromModule(lightSunblindModule As ShortStackLightAndSunblindModuleResource) As ShortStackSunblindOutputResource
			' Only relations where the module is the source and a sunblind output the target are
			' searched. The first output whose programmer name matches this one case-insensitively
			' is returned, or Nothing.
			For Each relation As ResourceRelationship In lightSunblindModule.GetRelationsAsSource(GetType(ShortStackSunblindOutputResource))
				' Compare the programmer name in a case-insensitive fashion
				If String.Equals(CType(relation.ToResource, ShortStackSunblindOutputResource).ProgrammerName.Value, ProgrammerName.Value, StringComparison.InvariantCultureIgnoreCase) Then
					Return CType(relation.ToResource, ShortStackSunblindOutputResource)
				End If
			Next
			Return Nothing
		End Function

#End Region

#Region "De/Serialization"

		Protected Overrides Sub DeserializeProperty(prop As Braretix.Shared.Properties.ObjectProperty, info As System.Runtime.Serialization.SerializationInfo)
			' The base reads the stored value first, so the bitfield already holds its loaded bits
			' when they are mirrored below.
			MyBase.DeserializeProperty(prop, info)
			' Deserialize the composed-properties
			If prop Is TranslationOptions Then
				' The reverse-action booleans are not serialized, so they are rebuilt here from
				' bit 0. ShouldHandleChange ignores changes during deserialization, so nothing is
				' written back into the bitfield.
				TranslationReverseAction.Value = TranslationOptions.Value.Item(0).Value
				TranslationReverseAction.Save()
			End If
			If prop Is RotationOptions Then
				RotationReverseAction.Value = RotationOptions.Value.Item(0).Value
				RotationReverseAction.Save()
			End If
		End Sub

		Protected Overrides Sub OnDeserializationProcessCompleted(context As Braretix.Shared.Serialization.DeserializationStreamingContext)
			' NOTE: we need to make sure this method is normally called only when deserializing the full project
			If Me.ResourceManager IsNot Nothing Then
				' Without a resource manager nothing runs here, not even the base handler. With
				' one, the Finally makes the base handler run after the early returns and after
				' any exception.
				Try
					' Unlike ReadSunblindOutputConfigurationFromFile, this lookup uses this
					' resource's own ModuleIdentifier rather than a related module.
					Dim lightAndSunblindModule = LightAndSunblindModuleManager.GetLightAndSunblindModule(CInt(Me.ModuleIdentifier.Value))
					If lightAndSunblindModule Is Nothing Then
						Return
					Else
						' SingleOrDefault yields Nothing when no name matches and throws when more
						' than one does; either way the base handler still runs through Finally.
						Dim sunblindOutputInfo = lightAndSunblindModule.SunblindOutputs.SingleOrDefault(Function(info) info.Name.Equals(Me.ProgrammerName.Value, StringComparison.InvariantCultureIgnoreCase))
						If sunblindOutputInfo Is Nothing Then
							Return
						Else
							' Applies the module values and saves, so a loaded project reflects
							' the current module description.
							Me.ConfigureProperties(sunblindOutputInfo)
							Me.Save()
						End If
					End If
				Finally
					MyBase.OnDeserializationProcessCompleted(context)
				End Try
			End If
		End Sub

#End Region

	End Class

End Namespace
