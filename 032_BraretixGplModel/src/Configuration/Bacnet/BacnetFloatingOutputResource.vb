' Models a BACnet floating (open/close) output that drives a pair of hardware output resources,
' kept as signed 8-bit indexes where -1 means unassigned, together with pulse timing, drive time,
' dead band, direction and option bits. Edits to the two physical outputs are staged in two lazily
' built, non-serialized BacnetHardwareOutputResource copies. On save, InternalSave reconciles the
' related outputs: the outputs still at the chosen indexes are updated from those copies, missing
' ones are created and related, and the rest are released. Released outputs are kept while the
' device is online so that InternalConfigureDevice can push them before the floating output's own
' configuration. CopyTo and InsertIntoProject carry settings and staged output configuration into
' other resources or projects, and refuse output indexes that are already taken there.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.Bacnet
Imports Braretix.Gpl.Model.CodeLibrary
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Runtime

Namespace Configuration.Bacnet
	''' <summary>
	''' The flags let the resource exist at several indexes, be shared, stay inactive, be created
	''' dynamically and count as always active.
	''' </summary>
	<Serializable, ComponentModel.Description("Floating Output"), IncludeInStatistics(True), DefaultResourceMode(ResourceMode.MultipleIndexes Or ResourceMode.MultipleResources Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed Or ResourceMode.Dynamic Or ResourceMode.AlwaysActive), ResourceConfigurationInfo("HardwareOutputFloating")>
	Public Class BacnetFloatingOutputResource
		Inherits BacnetResource
		Implements ICustomProjectResourceInsertion

		''' <summary>
		''' Not serialized, so after deserialization the staging copy is rebuilt from the related
		''' output on first access to TemporaryOpenOutput.
		''' </summary>
		<NonSerialized()>
		Private m_TemporaryOpenOutput As BacnetHardwareOutputResource
		<NonSerialized()>
		Private m_TemporaryCloseOutput As BacnetHardwareOutputResource
		''' <summary>
		''' Filled by InternalSave with every related output; after the two Update calls it holds
		''' only the outputs no longer used. It is cleared at once when the device is offline,
		''' otherwise InternalConfigureDevice consumes it.
		''' </summary>
		<NonSerialized()>
		Private m_OutputResourcesToDelete As PowerList(Of BacnetHardwareOutputResource)

		''' <summary>
		''' Each accessor looks up Properties by name, so these names must match the ones registered
		''' in InitializeProperties, or the cast fails or returns Nothing.
		''' </summary>
		Public ReadOnly Property OutputSource As ScalarProperty
			Get
				Return DirectCast(Properties("OutputSource"), ScalarProperty)
			End Get
		End Property

		Public ReadOnly Property CloseOutput As ScalarProperty
			Get
				Return DirectCast(Properties("CloseOutput"), ScalarProperty)
			End Get
		End Property

		Public ReadOnly Property OpenOutput As ScalarProperty
			Get
				Return DirectCast(Properties("OpenOutput"), ScalarProperty)
			End Get
		End Property

		Public ReadOnly Property MinPulseOn As ScalarWithUnitsProperty
			Get
				Return DirectCast(Properties("MinPulseOn"), ScalarWithUnitsProperty)
			End Get
		End Property

		Public ReadOnly Property MinPulseOff As ScalarWithUnitsProperty
			Get
				Return DirectCast(Properties("MinPulseOff"), ScalarWithUnitsProperty)
			End Get
		End Property

		Public ReadOnly Property ResyncDeadBand As ScalarWithUnitsProperty
			Get
				Return DirectCast(Properties("ResyncDeadBand"), ScalarWithUnitsProperty)
			End Get
		End Property

		Public ReadOnly Property DriveTime As ScalarWithUnitsProperty
			Get
				Return DirectCast(Properties("DriveTime"), ScalarWithUnitsProperty)
			End Get
		End Property

		Public ReadOnly Property Direction As EnumerationProperty(Of FloatingOutputDirection)
			Get
				Return DirectCast(Properties("Direction"), EnumerationProperty(Of FloatingOutputDirection))
			End Get
		End Property

		Public ReadOnly Property Options As BitFieldProperty
			Get
				Return DirectCast(Properties("Options"), BitFieldProperty)
			End Get
		End Property

#Region "Temporary Outputs"

		''' <summary>
		''' Built once, with index -1 so it is not a real project slot, and then cached. Later
		''' changes to CloseOutput do not rebuild it; only InternalSave copies it onto the real
		''' output at the current index.
		''' </summary>
		Public ReadOnly Property TemporaryCloseOutput() As BacnetHardwareOutputResource
			Get
				If m_TemporaryCloseOutput Is Nothing Then
					m_TemporaryCloseOutput = New BacnetHardwareOutputResource(-1)
					' With no related output matching CloseOutput the copy gets defaults. For
					' example, Index 0 gives the name "Close Output 1".
					Dim existingOutput As BacnetHardwareOutputResource = GetHardwareOutputResource(CInt(Me.CloseOutput.Value))
					If existingOutput Is Nothing Then
						m_TemporaryCloseOutput.ObjectName.Value = "Close Output " & (Me.Index + 1)
						m_TemporaryCloseOutput.Maximum.Value = 10 'Se lo puede configurar con 1 y el output reacciona igual. Agarramos de default el valor mas usado
					Else
						' The name goes into both Name and ObjectName because UpdateCloseOutput
						' takes the real output's name from ObjectName.
						m_TemporaryCloseOutput.CopyFrom(existingOutput)
						m_TemporaryCloseOutput.Name = existingOutput.Name
						m_TemporaryCloseOutput.ObjectName.Value = existingOutput.Name
					End If
				End If
				Return m_TemporaryCloseOutput
			End Get
		End Property

		''' <summary>
		''' Mirrors TemporaryCloseOutput for the open side. With no matching related output, Index 2
		''' gives the default name "Open Output 3".
		''' </summary>
		Public ReadOnly Property TemporaryOpenOutput() As BacnetHardwareOutputResource
			Get
				If m_TemporaryOpenOutput Is Nothing Then
					m_TemporaryOpenOutput = New BacnetHardwareOutputResource(-1)
					Dim existingOutput As BacnetHardwareOutputResource = GetHardwareOutputResource(CInt(Me.OpenOutput.Value))
					If existingOutput Is Nothing Then
						m_TemporaryOpenOutput.ObjectName.Value = "Open Output " & (Me.Index + 1)
						m_TemporaryOpenOutput.Maximum.Value = 10 'Se lo puede configurar con 1 y el output reacciona igual. Agarramos de default el valor mas usado
					Else
						m_TemporaryOpenOutput.CopyFrom(existingOutput)
						m_TemporaryOpenOutput.Name = existingOutput.Name
						m_TemporaryOpenOutput.ObjectName.Value = existingOutput.Name
					End If
				End If
				Return m_TemporaryOpenOutput
			End Get
		End Property
#End Region

		Public Sub New(index As Integer)
			MyBase.New(index)
		End Sub

		Protected Sub New(info As SerializationInfo, context As StreamingContext)
			MyBase.New(info, context)
		End Sub

		''' <summary>
		''' The output indexes use a signed 8-bit type so that -1 can mark an unassigned output,
		''' which ValidateConfiguration and InternalSave test for.
		''' </summary>
		Protected Overrides Sub InitializeProperties()
			Me.Properties.Add(New ScalarProperty(Me, "CloseOutput", ScalarPropertyType.SignedInteger8Bits))
			Me.Properties.Add(New ScalarProperty(Me, "OpenOutput", ScalarPropertyType.SignedInteger8Bits))
			Me.Properties.Add(New ScalarWithUnitsProperty(Me, "MinPulseOn", ScalarPropertyType.UnsignedInteger16Bits, UnitsManager.GetUnit(Units.EngineeringUnits.Millisecond)))
			Me.Properties.Add(New ScalarWithUnitsProperty(Me, "MinPulseOff", ScalarPropertyType.UnsignedInteger16Bits, UnitsManager.GetUnit(Units.EngineeringUnits.Millisecond)))
			Me.Properties.Add(New ScalarWithUnitsProperty(Me, "ResyncDeadBand", ScalarPropertyType.Real32Bits, UnitsManager.GetUnit(Units.EngineeringUnits.Percent)))
			Me.Properties.Add(New ScalarWithUnitsProperty(Me, "DriveTime", ScalarPropertyType.UnsignedInteger32Bits, UnitsManager.GetUnit(Units.EngineeringUnits.Millisecond)))
			Me.Properties.Add(New EnumerationProperty(Of FloatingOutputDirection)(Me, "Direction", 2))
			Me.Properties.Add(New BitFieldProperty(Me, "Options", 16))
			Me.Properties.Add(New ScalarProperty(Me, "OutputSource", ScalarPropertyType.UnsignedInteger8Bits))

			' Bit 1 is overwritten from Direction whenever Options is written to the stream, so
			' setting it directly does not survive a device write.
			Me.Options.Bits(0).ChangeName("ReverseAction")

			Me.Options.Bits(1).ChangeName("Direction")

			Me.CloseOutput.Value = -1
			Me.OpenOutput.Value = -1

			' These defaults are assigned while the properties still carry millisecond units;
			' DriveTime, MinPulseOn and MinPulseOff are then switched to seconds, and DriveTime
			' gets 95 only after its switch.
			Me.MinPulseOn.Value = 500
			Me.MinPulseOff.Value = 10000
			Me.ResyncDeadBand.Value = 5

			Me.OutputSource.Value = 0
			Me.DriveTime.Units = UnitsManager.GetUnit(Units.EngineeringUnits.Second)
			Me.MinPulseOff.Units = UnitsManager.GetUnit(Units.EngineeringUnits.Second)
			Me.MinPulseOn.Units = UnitsManager.GetUnit(Units.EngineeringUnits.Second)
			Me.DriveTime.Value = 95

			' Direction and OutputSource are not streamed themselves; Direction reaches the device
			' only as bit 1 of Options.
			Me.Direction.IncludeInBinaryStream = False
			Me.OutputSource.IncludeInBinaryStream = False
			Me.MinPulseOff.FreezeUnits = True
			Me.DriveTime.FreezeUnits = True
			Me.MinPulseOn.FreezeUnits = True
			Me.ResyncDeadBand.FreezeUnits = True

			' Save commits the defaults as the starting saved state of the new resource.
			Save()
		End Sub

		''' <summary>
		''' Makes sure an inactive hardware output exists at each assigned index and shows it. An
		''' index of -1 is skipped.
		''' </summary>
		Protected Overrides Sub InternalSetupResource()
			MyBase.InternalSetupResource()

			If Me.OpenOutput.Value >= 0 Then
				Dim output As BacnetHardwareOutputResource = DirectCast(Me.ResourceManager.CreateInactiveResource(GetType(BacnetHardwareOutputResource), OpenOutput.Value), BacnetHardwareOutputResource)
				output.Visible.Value = True
			End If

			If Me.CloseOutput.Value >= 0 Then
				Dim output As BacnetHardwareOutputResource = DirectCast(Me.ResourceManager.CreateInactiveResource(GetType(BacnetHardwareOutputResource), CloseOutput.Value), BacnetHardwareOutputResource)
				output.Visible.Value = True
			End If
		End Sub

		''' <summary>
		''' A rename is re-announced as a Name change on every related hardware output, with the
		''' same value as old and new, so that anything displaying those outputs refreshes. Nothing
		''' happens while this resource or its project is deserializing, or before a resource
		''' manager is attached.
		''' </summary>
		Protected Overrides Sub OnPropertyChanged(e As PropertyChangedEventArgs)
			MyBase.OnPropertyChanged(e)
			If Not Deserializing Then
				If Me.Project Is Nothing OrElse Not Me.Project.InDeserializationProcess Then
					If Me.ResourceManager IsNot Nothing Then
						If e.PropertyName = "Name" Then
							For Each output As ResourceRelationship In GetRelationsAsSource(GetType(BacnetHardwareOutputResource))
								output.ToResource.NotifyPropertyChanged(New PropertyChangedEventArgs(output.ToResource, "Name", output.ToResource.Name, output.ToResource.Name))
							Next
						End If
					End If
				End If
			End If
		End Sub

		''' <summary>
		''' IsConfigurationSupported returns True, so the result is the base class answer.
		''' </summary>
		Public Overrides Function CanCopyTo(resource As ConfigurableResource) As Boolean
			If Not MyBase.CanCopyTo(resource) Then
				Return False
			End If
			Return IsConfigurationSupported(resource)
		End Function

		''' <summary>
		''' Targets of any other type are ignored. Within the same project the target keeps its own
		''' output indexes; across projects each index is copied only when the target project's
		''' output at that index is not active.
		''' </summary>
		Public Overrides Sub CopyTo(resource As ConfigurableResource)
			Dim bacnetFloatingOutput As BacnetFloatingOutputResource = TryCast(resource, BacnetFloatingOutputResource)
			If bacnetFloatingOutput IsNot Nothing Then
				If Me.Project IsNot bacnetFloatingOutput.Project Then
					Dim openOutputResource As BacnetHardwareOutputResource = Nothing
					Dim closeOutputResource As BacnetHardwareOutputResource = Nothing
					Try
						' A failure to create an output in the target project is only logged; the
						' target then keeps its existing index for that side.
						openOutputResource = DirectCast(bacnetFloatingOutput.Project.ResourceManager.CreateInactiveResource(GetType(BacnetHardwareOutputResource), OpenOutput.Value), BacnetHardwareOutputResource)
					Catch ex As Exception
						ErrorManager.LogMessage(ex.Message, "Floating resource", MessageSeverity.Medium)
					End Try
					Try
						closeOutputResource = DirectCast(bacnetFloatingOutput.Project.ResourceManager.CreateInactiveResource(GetType(BacnetHardwareOutputResource), CloseOutput.Value), BacnetHardwareOutputResource)
					Catch ex As Exception
						ErrorManager.LogMessage(ex.Message, "Floating resource", MessageSeverity.Medium)
					End Try

					' For example, with OpenOutput 3 and output 3 inactive in the target project,
					' the target's OpenOutput becomes 3; if output 3 is active, the target keeps
					' its old value.
					If openOutputResource IsNot Nothing AndAlso Not openOutputResource.Active Then
						bacnetFloatingOutput.OpenOutput.Value = OpenOutput.Value
					End If

					If closeOutputResource IsNot Nothing AndAlso Not closeOutputResource.Active Then
						bacnetFloatingOutput.CloseOutput.Value = CloseOutput.Value
					End If

				End If

				bacnetFloatingOutput.MinPulseOn.Value = MinPulseOn.Value
				bacnetFloatingOutput.MinPulseOff.Value = MinPulseOff.Value
				bacnetFloatingOutput.DriveTime.Value = DriveTime.Value
				bacnetFloatingOutput.ResyncDeadBand.Value = ResyncDeadBand.Value
				bacnetFloatingOutput.Direction.Value = Direction.Value
				' Only the two named option bits are copied; any other bits of the 16-bit field
				' stay as they are in the target.
				bacnetFloatingOutput.Options.Bits(0).Value = Options.Bits(0).Value
				bacnetFloatingOutput.Options.Bits(1).Value = Options.Bits(1).Value
				bacnetFloatingOutput.OutputSource.Value = OutputSource.Value

				'Copy hidden resource configuration
				bacnetFloatingOutput.TemporaryCloseOutput.Minimum.Value = Me.TemporaryCloseOutput.Minimum.Value
				bacnetFloatingOutput.TemporaryCloseOutput.Maximum.Value = Me.TemporaryCloseOutput.Maximum.Value
				bacnetFloatingOutput.TemporaryCloseOutput.CovPeriod.Value = Me.TemporaryCloseOutput.CovPeriod.Value
				bacnetFloatingOutput.TemporaryCloseOutput.CovMinSendTime.Value = Me.TemporaryCloseOutput.CovMinSendTime.Value
				bacnetFloatingOutput.TemporaryCloseOutput.CovIncrement.Value = Me.TemporaryCloseOutput.CovIncrement.Value
				bacnetFloatingOutput.TemporaryCloseOutput.ObjectName.Value = Me.TemporaryCloseOutput.ObjectName.Value

				' The staging copies are saved before the target itself, because the target's Save
				' runs InternalSave, which copies them onto its real outputs.
				bacnetFloatingOutput.TemporaryCloseOutput.Save()

				bacnetFloatingOutput.TemporaryOpenOutput.Minimum.Value = Me.TemporaryOpenOutput.Minimum.Value
				bacnetFloatingOutput.TemporaryOpenOutput.Maximum.Value = Me.TemporaryOpenOutput.Maximum.Value
				bacnetFloatingOutput.TemporaryOpenOutput.CovPeriod.Value = Me.TemporaryOpenOutput.CovPeriod.Value
				bacnetFloatingOutput.TemporaryOpenOutput.CovMinSendTime.Value = Me.TemporaryOpenOutput.CovMinSendTime.Value
				bacnetFloatingOutput.TemporaryOpenOutput.CovIncrement.Value = Me.TemporaryOpenOutput.CovIncrement.Value
				bacnetFloatingOutput.TemporaryOpenOutput.ObjectName.Value = Me.TemporaryOpenOutput.ObjectName.Value

				bacnetFloatingOutput.TemporaryOpenOutput.Save()


				bacnetFloatingOutput.Save()
			End If
		End Sub

		''' <summary>
		''' Both outputs must be assigned. The close side is checked first, so when both are -1 only
		''' the close-output error is raised.
		''' </summary>
		Public Overrides Sub ValidateConfiguration(platform As Platform)
			MyBase.ValidateConfiguration(platform)

			If CloseOutput.Value = -1 Then
				Throw New InvalidConfigurationException(My.Resources.Model_Strings.NeuronChipFloatingOutput_ValidateConfiguration_InvalidCloseOutput)
			End If

			If OpenOutput.Value = -1 Then
				Throw New InvalidConfigurationException(My.Resources.Model_Strings.NeuronChipFloatingOutput_ValidateConfiguration_InvalidOpenOutput)
			End If
		End Sub

		Private Function IsConfigurationSupported(resource As ConfigurableResource) As Boolean

			Return True
		End Function

		''' <summary>
		''' The Direction value is folded into bit 1 of Options just before Options is written: for
		''' example, a nonzero Direction sets the bit and 0 clears it. The base write runs only if
		''' the stream length is unchanged since entry.
		''' </summary>
		Protected Overrides Sub WriteDataPropertyToStream(stream As IO.MemoryStream, prop As ResourceProperty)
			Dim length As Integer = CInt(stream.Length)
			If prop Is Me.Options Then
				prop.Value(1).Value = CUInt(Direction.Value) <> 0
			End If

			If length = stream.Length Then
				Call MyBase.WriteDataPropertyToStream(stream, prop)
			End If
		End Sub

		''' <summary>
		''' The output set may have changed during save, so the device object list is refreshed
		''' after each successful write.
		''' </summary>
		Protected Overrides Sub OnSuccessfulConfigurationWrite(platform As Platform)
			Call RefreshDeviceObjectListUponConfigurationWrite(platform)
		End Sub

		''' <summary>
		''' Each related output is reset (unassigned, object type 255, hidden, unnamed), saved, and
		''' sent to the device asynchronously. This runs before MyBase.Delete, while the relations
		''' can still be enumerated from this resource.
		''' </summary>
		Public Overrides Sub Delete()
			For Each relation As ResourceRelationship In Me.GetRelationsAsSource(GetType(BacnetHardwareOutputResource))
				Dim output As BacnetHardwareOutputResource = DirectCast(relation.ToResource, BacnetHardwareOutputResource)
				'Desassign outputs used
				output.SignalType.Value = OutputSignalType.Unassigned
				output.ObjectType.Value = 255
				output.Visible.Value = False
				output.Name = Nothing
				output.Save()

				output.ConfigureDeviceAsync(Me.DevicePlatform)
			Next

			MyBase.Delete()
		End Sub

		''' <summary>
		''' Searches only the outputs related to this resource, not the whole project, and returns
		''' the first whose Index matches, or Nothing.
		''' </summary>
		Public Function GetHardwareOutputResource(ByVal index As Integer) As BacnetHardwareOutputResource
			For Each rr As ResourceRelationship In Me.GetRelationsAsSource(GetType(BacnetHardwareOutputResource))
				If rr.ToResource.Index = index Then
					Return DirectCast(rr.ToResource, BacnetHardwareOutputResource)
				End If
			Next
			Return Nothing
		End Function

		''' <summary>
		''' Resolves in order: reuse the project's floating output at this Index, then reuse one at
		''' preferredIndex, otherwise create the next free one and try to claim this resource's open
		''' and close indexes in the target project. The result's flag is False for a reused
		''' resource and True for a created one.
		''' </summary>
		Private Function ICustomProjectResourceInsertion_InsertIntoProject(placeHolderInsertHelper As CodeSnippetPlaceHolderInsertHelper, prj As Project, preferredIndex As Integer, overrideConfiguration As Boolean) As CustomProjectResourceInsertionResult Implements ICustomProjectResourceInsertion.InsertIntoProject
			Dim existingFloatingOutputResource = CType(prj.ResourceManager.GetResourceInfo(GetType(BacnetFloatingOutputResource), Index, True), BacnetFloatingOutputResource)
			If existingFloatingOutputResource IsNot Nothing Then
				' For example, with Index 2 and preferredIndex 2, the existing resource at 2 is
				' reused even if it has users; with preferredIndex 5, it is reused only when
				' nothing uses it, otherwise lookup moves on to index 5.
				If Index = preferredIndex OrElse existingFloatingOutputResource.ResourceUsers.Count = 0 Then
					Return New CustomProjectResourceInsertionResult(existingFloatingOutputResource, False)
				End If
			End If

			Dim floatingOutputResource = CType(prj.ResourceManager.GetResourceInfo(Me.GetType(), preferredIndex), BacnetFloatingOutputResource)
			If floatingOutputResource IsNot Nothing Then
				Return New CustomProjectResourceInsertionResult(floatingOutputResource, False)
			Else
				floatingOutputResource = CType(prj.ResourceManager.CreateNextResource(Me.GetType(), Nothing), BacnetFloatingOutputResource)

				Dim openOutputResource As BacnetHardwareOutputResource = Nothing
				Dim closeOutputResource As BacnetHardwareOutputResource = Nothing
				Dim canBeCreated As Boolean = True

				' If creating the open output throws, the close output is never attempted and
				' stays Nothing; the checks below skip Nothing values.
				Try
					openOutputResource = DirectCast(prj.ResourceManager.CreateInactiveResource(GetType(BacnetHardwareOutputResource), OpenOutput.Value), BacnetHardwareOutputResource)
					closeOutputResource = DirectCast(prj.ResourceManager.CreateInactiveResource(GetType(BacnetHardwareOutputResource), CloseOutput.Value), BacnetHardwareOutputResource)
				Catch ex As Exception
					canBeCreated = False
				End Try

				If openOutputResource IsNot Nothing Then
					' An output that is already active, or already serving another floating
					' output, cannot be claimed.
					If openOutputResource.Active OrElse openOutputResource.SignalType.Value = OutputSignalType.Floating Then
						canBeCreated = False
					End If
				End If

				If closeOutputResource IsNot Nothing Then
					If closeOutputResource.Active OrElse closeOutputResource.SignalType.Value = OutputSignalType.Floating Then
						canBeCreated = False
					End If
				End If

				Braretix.Shared.Properties.ObjectPropertyBindingHelper.DisposeContainerIncommingBindings(floatingOutputResource, True)
				Me.CopyTo(floatingOutputResource)
				floatingOutputResource.Name = Me.Name
				floatingOutputResource.Description = Me.Description

				' CopyTo has already saved the new resource, and its InternalSave may have related
				' outputs to it, so every relation it holds as source is dropped. With both
				' indexes at -1, the later Save skips InternalSave's reconciliation.
				If Not canBeCreated Then
					floatingOutputResource.OpenOutput.Value = -1
					floatingOutputResource.CloseOutput.Value = -1

					floatingOutputResource.OpenOutput.Save()
					floatingOutputResource.CloseOutput.Save()

					For Each prevTargetResRelation As ResourceRelationship In floatingOutputResource.GetRelationsAsSource
						prj.ResourceManager.RemoveRelation(prevTargetResRelation.FromResource, prevTargetResRelation.ToResource)
					Next
					ErrorManager.LogMessage("Unable to insert the resource """ & Me.Name & """ because the Open or the Close Output is already used in the project.", "Floating resource", MessageSeverity.Medium)
				Else
					' Each real output is given the configuration of this project's output at the
					' same index.
					prj.ResourceManager.AddRelation(floatingOutputResource, openOutputResource, ResourceRelationshipType.SingleOwnership)
					prj.ResourceManager.AddRelation(floatingOutputResource, closeOutputResource, ResourceRelationshipType.SingleOwnership)
					Dim temporaryCloseOutput = CType(Me.ResourceManager.CreateInactiveResource(GetType(BacnetHardwareOutputResource), Me.CloseOutput.Value), BacnetHardwareOutputResource)
					Dim temporaryOpenOutput = CType(Me.ResourceManager.CreateInactiveResource(GetType(BacnetHardwareOutputResource), Me.OpenOutput.Value), BacnetHardwareOutputResource)

					CType(temporaryCloseOutput, BacnetObjectResource).CopyTo(closeOutputResource)
					CType(temporaryOpenOutput, BacnetObjectResource).CopyTo(openOutputResource)
				End If

				' AutomaticRename is turned off only for the two copies, then set back to True
				' rather than to its previous value.
				Me.TemporaryCloseOutput.AutomaticRename = False
				Me.TemporaryOpenOutput.AutomaticRename = False

				CType(Me.TemporaryCloseOutput, BacnetObjectResource).CopyTo(floatingOutputResource.TemporaryCloseOutput)
				CType(Me.TemporaryOpenOutput, BacnetObjectResource).CopyTo(floatingOutputResource.TemporaryOpenOutput)

				Me.TemporaryCloseOutput.AutomaticRename = True
				Me.TemporaryOpenOutput.AutomaticRename = True

				floatingOutputResource.Save()

				Return New CustomProjectResourceInsertionResult(floatingOutputResource, True)
			End If
		End Function

		''' <summary>
		''' Outputs released by the last save are sent to the device before the floating output's
		''' own configuration, and the list is cleared so each one is sent once. When the device was
		''' offline during the save, InternalSave already emptied the list.
		''' </summary>
		Protected Overrides Sub InternalConfigureDevice(platform As Platform)
			If m_OutputResourcesToDelete IsNot Nothing Then
				For Each hardwareOutput In m_OutputResourcesToDelete
					hardwareOutput.ConfigureDeviceAsync(Me.DevicePlatform)
				Next
				m_OutputResourcesToDelete.Clear()
			End If

			MyBase.InternalConfigureDevice(platform)
		End Sub

		''' <summary>
		''' Finds the kept output by a query string; for example, CloseOutput 4 gives Index="4". A
		''' found output is removed from the list so it is not released, and is updated in place.
		''' Otherwise a new output is created, related, set up and configured.
		''' </summary>
		Private Sub UpdateCloseOutput(outputResourcestoDelete As PowerList(Of BacnetHardwareOutputResource))
			Dim closeOutputResource As BacnetHardwareOutputResource = outputResourcestoDelete.Find("Index=""" & CloseOutput.Value & """")

			If closeOutputResource IsNot Nothing Then
				outputResourcestoDelete.Remove(closeOutputResource)
				' The EnumID is saved before the copy and restored afterwards, because copying the
				' staging resource would overwrite it.
				Dim oldClosedOutputEnum As Integer = CType(closeOutputResource.EnumID.Value, Integer)

				CType(TemporaryCloseOutput, BacnetObjectResource).CopyTo(closeOutputResource)

				closeOutputResource.EnumID.Value = oldClosedOutputEnum
				closeOutputResource.EnumID.Save()

				closeOutputResource.ObjectName.Value = TemporaryCloseOutput.ObjectName.Value
				closeOutputResource.Name = TemporaryCloseOutput.ObjectName.Value
				closeOutputResource.SignalType.Value = OutputSignalType.Floating
				closeOutputResource.Visible.Value = True
				closeOutputResource.Save()
			Else
				Dim newCloseOutputResource As BacnetHardwareOutputResource = CType(ResourceManager.CreateInactiveResource(GetType(BacnetHardwareOutputResource), CloseOutput.Value), BacnetHardwareOutputResource)

				'AddRelation will copy the CloseOutput resource into the project. If the existing resource already uses the right index, it will apply 
				'the configuration (enumID) of the existing resource into the new copied resource. One known case is a Io1Output resource transformed 
				'into a standalone Hardware Output. We don't want to copy this enum.
				Me.ResourceManager.AddRelation(Me, newCloseOutputResource, ResourceRelationshipType.SingleOwnership)
				' Setup runs after the relation exists and before the staged configuration is
				' applied, so the copied values are not replaced by setup.
				newCloseOutputResource.SetupResource()

				CType(Me.TemporaryCloseOutput, BacnetObjectResource).CopyTo(newCloseOutputResource)
				newCloseOutputResource.ObjectName.Value = TemporaryCloseOutput.ObjectName.Value
				newCloseOutputResource.Name = TemporaryCloseOutput.ObjectName.Value
				newCloseOutputResource.SignalType.Value = OutputSignalType.Floating
				newCloseOutputResource.Visible.Value = True
				newCloseOutputResource.Save()
				' The output is marked active only after it is fully configured and saved.
				newCloseOutputResource.Active = True
			End If
		End Sub

		''' <summary>
		''' Same reconciliation as UpdateCloseOutput, for the open side, driven by OpenOutput and
		''' TemporaryOpenOutput.
		''' </summary>
		Private Sub UpdateOpenOutput(outputResourcestoDelete As PowerList(Of BacnetHardwareOutputResource))
			Dim openOutputResource As BacnetHardwareOutputResource = outputResourcestoDelete.Find("Index=""" & OpenOutput.Value & """")

			If openOutputResource IsNot Nothing Then
				outputResourcestoDelete.Remove(openOutputResource)
				Dim oldOpenOutputEnum As Integer = CInt(openOutputResource.EnumID.Value)
				CType(Me.TemporaryOpenOutput, BacnetObjectResource).CopyTo(openOutputResource)
				openOutputResource.EnumID.Value = oldOpenOutputEnum
				openOutputResource.EnumID.Save()

				openOutputResource.ObjectName.Value = TemporaryOpenOutput.ObjectName.Value
				openOutputResource.Name = TemporaryOpenOutput.ObjectName.Value
				openOutputResource.SignalType.Value = OutputSignalType.Floating
				openOutputResource.Visible.Value = True
				openOutputResource.Save()
			Else
				Dim newOpenOutputResource As BacnetHardwareOutputResource = CType(ResourceManager.CreateInactiveResource(GetType(BacnetHardwareOutputResource), OpenOutput.Value), BacnetHardwareOutputResource)

				'Again, the AddRelation method will pick the "offeset" of the resource it replace in order to set to configuration of the new resource.
				'This cause AO enum to be transfered to resource enum... that we don't want here.
				ResourceManager.AddRelation(Me, newOpenOutputResource, ResourceRelationshipType.SingleOwnership)
				newOpenOutputResource.SetupResource()
				CType(Me.TemporaryOpenOutput, BacnetObjectResource).CopyTo(newOpenOutputResource)
				newOpenOutputResource.ObjectName.Value = TemporaryOpenOutput.ObjectName.Value
				newOpenOutputResource.Name = TemporaryOpenOutput.ObjectName.Value
				newOpenOutputResource.SignalType.Value = OutputSignalType.Floating
				newOpenOutputResource.Visible.Value = True
				newOpenOutputResource.Save()
				newOpenOutputResource.Active = True
			End If
		End Sub

		''' <summary>
		''' Runs only with a resource manager and both indexes assigned. For example, with related
		''' outputs 1 and 2, CloseOutput 2 and OpenOutput 5: output 2 is updated, output 5 is
		''' created and related, and output 1 is released and unrelated.
		''' </summary>
		Protected Overrides Sub InternalSave()
			MyBase.InternalSave()
			If Me.ResourceManager IsNot Nothing AndAlso CloseOutput.Value <> -1 AndAlso OpenOutput.Value <> -1 Then
				m_OutputResourcesToDelete = New PowerList(Of BacnetHardwareOutputResource)
				For Each output As ResourceRelationship In GetRelationsAsSource(GetType(BacnetHardwareOutputResource))
					m_OutputResourcesToDelete.Add(CType(output.ToResource, BacnetHardwareOutputResource))
				Next

				Call UpdateCloseOutput(m_OutputResourcesToDelete)
				Call UpdateOpenOutput(m_OutputResourcesToDelete)

				For Each hardwareOutputResource As BacnetHardwareOutputResource In m_OutputResourcesToDelete
					'Desassign output used
					hardwareOutputResource.SignalType.Value = OutputSignalType.Unassigned
					hardwareOutputResource.Visible.Value = False
					hardwareOutputResource.Name = Nothing
					Me.ResourceManager.RemoveRelation(Me, hardwareOutputResource)
					hardwareOutputResource.Save()
				Next

				' While the device is offline, the released outputs are not pushed later; online,
				' the list is kept for InternalConfigureDevice.
				If (DevicePlatform Is Nothing OrElse Not DevicePlatform.DeviceIsOnline) Then
					m_OutputResourcesToDelete.Clear()
				End If

				' Both fields are set by this point, because UpdateCloseOutput and
				' UpdateOpenOutput each read their staging property in every branch.
				m_TemporaryCloseOutput.Save()
				m_TemporaryOpenOutput.Save()
			End If
		End Sub

		''' <summary>
		''' Also discards unsaved edits in the staging outputs; if they were not built yet, reading
		''' the properties builds them first.
		''' </summary>
		Public Overrides Sub Cancel()
			MyBase.Cancel()
			TemporaryCloseOutput.Cancel()
			TemporaryOpenOutput.Cancel()
		End Sub

		''' <summary>
		''' Casts DevicePlatform to BacnetPlatform, so it requires the resource to be on a BACnet
		''' platform.
		''' </summary>
		Public Function GetIOModuleNumber(index As Integer) As Integer
			Return BacnetHardwareOutputResource.GetModuleNumber(CType(DevicePlatform, BacnetPlatform), index)
		End Function

		''' <summary>
		''' Checks run only when both indexes are 0 or more. The error message is 1-based: for
		''' example, with a maximum of 8, index 8 is reported as number 9 outside [min: 1, max: 8].
		''' On platforms with extended I/O, both outputs must also map to the same module.
		''' </summary>
		Public Sub ValidateOutputIndexPair(index1 As Integer, index2 As Integer)
			If Math.Min(index1, index2) >= 0 Then
				Dim maxNumberOfResources As Integer = Me.DevicePlatform.GetMaximumNumberOfResource(GetType(BacnetHardwareOutputResource))
				If Math.Max(index1, index2) >= maxNumberOfResources Then
					Throw New Exception(String.Format("Resource '{0}': The new number '{1}' is out of range [min: {2}, max: {3}].", Configuration.ResourceManager.GetResourceDisplayName(MyBase.GetType()), Math.Max(index1, index2) + 1, 1, maxNumberOfResources))
				End If
				If CType(DevicePlatform, BacnetPlatform).SupportsExtendedIO AndAlso BacnetHardwareOutputResource.GetModuleNumber(CType(DevicePlatform, BacnetPlatform), index1) <> BacnetHardwareOutputResource.GetModuleNumber(CType(DevicePlatform, BacnetPlatform), index2) Then
					Throw New Exception("For a Floating Output, both outputs must be assigned to the same I/O module.")
				End If
			End If
		End Sub

		''' <summary>
		''' Floating outputs can always be swapped with one another.
		''' </summary>
		Public Overrides Function CanBeSwapped() As Boolean
			Return True
		End Function
	End Class
End Namespace
