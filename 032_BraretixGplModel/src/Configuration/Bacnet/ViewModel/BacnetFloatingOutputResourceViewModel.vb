' Edits a BACnet floating output resource: its object name, the pair of hardware outputs that
' drive it open and closed, the output source they are picked from, and its timing parameters.
' InitializeViewProperties binds each view property to the matching model property. When the
' model's open or close output changes, the old hardware output is set back to Unassigned, the new
' one is marked Floating, and both pickers are refreshed. OnQueryOutputSourceMembers builds and
' caches the source list and a hardware index range for each source. IsOutputIndexValidForSource
' depends on those ranges, so it returns False for every index until the source list has been
' queried once.
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Platforms.Bacnet
Imports Braretix.Gpl.Model.Platforms.Common.Configuration
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Gpl.Model.Shapes.Blocks.Bacnet
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Properties

Namespace Configuration.Bacnet.ViewModel
	<ResourceBlockInfo(GetType(BacnetFloatingOutput))>
	Public Class BacnetFloatingOutputResourceViewModel
		Inherits BacnetResourceViewModel
		Dim m_ManualChange As Boolean
		''' <summary>
		''' Inclusive lowest hardware output index for each output source key; filled together with
		''' m_RangeMaxs by OnQueryOutputSourceMembers.
		''' </summary>
		Dim m_RangeMins As New Dictionary(Of Integer, Integer)
		Dim m_RangeMaxs As New Dictionary(Of Integer, Integer)
		''' <summary>
		''' Stays Nothing until the first query, and is then reused, so the source list and its
		''' ranges are built only once per view model.
		''' </summary>
		Dim m_OutputSourceMembers As List(Of PropertyEnumMember)

		<MergableProperty(False)>
		<DisplayName("Output source")>
		<Category("Outputs Selection")>
		<DefaultValue(-1)>
		<CustomEnumProvider("OnQueryOutputSourceMembers", False, True)>
		Public ReadOnly Property OutputSource As GenericProperty(Of Integer)
			Get
				Return Properties("OutputSource")
			End Get
		End Property

		''' <summary>
		''' A value of -1 means no output is selected, and it matches the "None" entry that
		''' GetAvailableHardwareOutputs puts first.
		''' </summary>
		<MergableProperty(False)>
		<DisplayName("Close output")>
		<Category("Outputs Selection")>
		<DefaultValue(-1)>
		<CustomEnumProvider("OnQueryAvailableCloseOutputs", False, True)>
		Public ReadOnly Property CloseOutput As GenericProperty(Of Integer)
			Get
				Return Properties("CloseOutput")
			End Get
		End Property

		<MergableProperty(False)>
		<DisplayName("Open output")>
		<Category("Outputs Selection")>
		<DefaultValue(-1)>
		<CustomEnumProvider("OnQueryAvailableOpenOutputs", False, True)>
		Public ReadOnly Property OpenOutput As GenericProperty(Of Integer)
			Get
				Return Properties("OpenOutput")
			End Get
		End Property

		<DefaultValue(0.5)>
		<DisplayName("Min pulse on")>
		<Category("Parameters")>
		Public ReadOnly Property MinPulseOn As PropertyWithUnits(Of Single)
			Get
				Return Properties("MinPulseOn")
			End Get
		End Property

		<DefaultValue(10)>
		<DisplayName("Min pulse off")>
		<Category("Parameters")>
		Public ReadOnly Property MinPulseOff As PropertyWithUnits(Of Single)
			Get
				Return Properties("MinPulseOff")
			End Get
		End Property

		<DefaultValue(5)>
		<DisplayName("Resync deadband")>
		<Category("Parameters")>
		Public ReadOnly Property ResyncDeadBand As PropertyWithUnits(Of Single)
			Get
				Return Properties("ResyncDeadBand")
			End Get
		End Property

		<DefaultValue(95)>
		<DisplayName("Drive time")>
		<Category("Parameters")>
		Public ReadOnly Property DriveTime As PropertyWithUnits(Of Single)
			Get
				Return Properties("DriveTime")
			End Get
		End Property

		''' <summary>
		''' Bound to the model's Direction property in InitializeViewProperties, despite the
		''' different name.
		''' </summary>
		<DisplayName("On init resync")>
		<Category("Parameters")>
		Public ReadOnly Property InitSyncMode As GenericProperty(Of FloatingOutputDirection)
			Get
				Return Properties("InitSyncMode")
			End Get
		End Property

		<DisplayName("Object name")>
		<Category("General")>
		<MaxLength(32)>
		Public ReadOnly Property ObjectName As GenericProperty(Of String)
			Get
				Return Properties("ObjectName")
			End Get
		End Property

		Public Sub New(ByVal owner As AdvancedConfigurableResource)
			MyBase.New(owner)
		End Sub

		Protected Overrides Sub InitializeViewProperties()
			' The base class runs first, so Properties is already set up before this class adds
			' its own entries.
			MyBase.InitializeViewProperties()

			Dim bacnetFloatingOutputResource = CType(ModelResource, BacnetFloatingOutputResource)
			' The model reference is Nothing, so this property has no model property behind it and
			' starts from the resource's current Name.
			AddViewModelPropertyWithReference(Nothing, New GenericProperty(Of String)(Me, "ObjectName", bacnetFloatingOutputResource.Name),
											  New CategoryAttribute("General"),
											  New DisplayNameAttribute("Object name"),
											  New MaxLengthAttribute(32))
			AddViewModelPropertyWithReference(bacnetFloatingOutputResource.OutputSource, New GenericProperty(Of Integer)(Me, "OutputSource"))
			AddViewModelPropertyWithReference(bacnetFloatingOutputResource.CloseOutput, New GenericProperty(Of Integer)(Me, "CloseOutput"))
			AddViewModelPropertyWithReference(bacnetFloatingOutputResource.OpenOutput, New GenericProperty(Of Integer)(Me, "OpenOutput"))
			AddViewModelPropertyWithReference(bacnetFloatingOutputResource.MinPulseOn, New PropertyWithUnits(Of Single)(Me, "MinPulseOn", EngineeringUnits.Seconds))
			AddViewModelPropertyWithReference(bacnetFloatingOutputResource.MinPulseOff, New PropertyWithUnits(Of Single)(Me, "MinPulseOff", EngineeringUnits.Seconds))
			AddViewModelPropertyWithReference(bacnetFloatingOutputResource.ResyncDeadBand, New PropertyWithUnits(Of Single)(Me, "ResyncDeadBand", EngineeringUnits.Percent))
			AddViewModelPropertyWithReference(bacnetFloatingOutputResource.DriveTime, New PropertyWithUnits(Of Single)(Me, "DriveTime", EngineeringUnits.Seconds))
			AddViewModelPropertyWithReference(bacnetFloatingOutputResource.Direction, New GenericProperty(Of FloatingOutputDirection)(Me, "InitSyncMode"))

			' The bound units, seconds or percent, cannot be switched by the user.
			MinPulseOff.FreezeUnits = True
			DriveTime.FreezeUnits = True
			MinPulseOn.FreezeUnits = True
			ResyncDeadBand.FreezeUnits = True

			' The -1 default is kept on clone, so a copy starts with neither output selected
			' rather than the same pair.
			CloseOutput.KeepDefaultOnClone = True
			OpenOutput.KeepDefaultOnClone = True
		End Sub

		Protected Overrides Sub OnModelResourceResourcePropertyChanged(ByVal sender As Object, ByVal e As ResourcePropertyChangedEventArgs)
			MyBase.OnModelResourceResourcePropertyChanged(sender, e)
			' Intermediate renumbering steps are skipped, so outputs are not unassigned and
			' reassigned while indexes are still changing.
			If ModelResource.ResourceRenumberStatus = ResourceRenumberStatus.IntermediateStep Then Return

			Select Case True
				Case e.Property.Name.Equals("CloseOutput"), e.Property.Name.Equals("OpenOutput")
					' The previous output is released back to Unassigned so it shows in the
					' candidate lists again. For example, if Close goes from 3 to 5, output 3
					' becomes Unassigned and output 5 becomes Floating. A value of -1 means None
					' and is skipped.
					If e.OldValue >= 0 Then
						DirectCast(ModelResource.ResourceManager.GetResourceInfo(GetType(BacnetHardwareOutputResource), CInt(e.OldValue)), BacnetHardwareOutputResource).SignalType.Value = OutputSignalType.Unassigned
					End If
					If e.NewValue >= 0 Then
						DirectCast(ModelResource.ResourceManager.GetResourceInfo(GetType(BacnetHardwareOutputResource), CInt(e.NewValue)), BacnetHardwareOutputResource).SignalType.Value = OutputSignalType.Floating
					End If
					' Both pickers are refreshed because each list leaves out outputs already
					' marked Floating, which includes the one the other picker holds.
					UpdateViewModels()
					Return
				' The source decides which index range counts as valid, so both output pickers
				' must rebuild their choices.
				Case e.Property.Name.Equals("OutputSource")
					CloseOutput.NotifyValueChanged(CloseOutput, Nothing)
					OpenOutput.NotifyValueChanged(OpenOutput, Nothing)
			End Select
		End Sub

		Protected Overrides Sub OnModelResourcePropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)
			MyBase.OnModelResourcePropertyChanged(sender, e)

			' When the resource has no source relation to a hardware output, a Name change is
			' raised on each selected hardware output, with the same old and new value, so their
			' listeners re-read the name.
			If e.PropertyName = "Name" Then
				If (CType(ModelResource, BacnetFloatingOutputResource).GetRelationsAsSource(GetType(BacnetHardwareOutputResource)).Count = 0) Then
					NotifyHardwareOutputResourceNameChanged(CloseOutput.Value)
					NotifyHardwareOutputResourceNameChanged(OpenOutput.Value)
				End If
			End If
		End Sub

		Private Sub NotifyHardwareOutputResourceNameChanged(ByVal index As Integer)
			' Negative indexes mean None, and no event is raised. A missing resource manager gives
			' Nothing, which is also ignored.
			If (index >= 0) Then
				Dim outputResource As BacnetHardwareOutputResource = If(ModelResource.ResourceManager Is Nothing, Nothing, CType(ModelResource.ResourceManager.GetResourceInfo(GetType(BacnetHardwareOutputResource), index), BacnetHardwareOutputResource))
				If (outputResource IsNot Nothing) Then outputResource.NotifyPropertyChanged(New PropertyChangedEventArgs(outputResource, "Name", outputResource.Name, outputResource.Name))
			End If
		End Sub

		Public Function IsOutputIndexValidForSource(ByVal outputIndex As Integer) As Boolean
			Dim source As Integer = CInt(CType(ModelResource, BacnetFloatingOutputResource).OutputSource.Value)
			' Returns False when the ranges are not built yet or the current source has no entry,
			' such as the -1 default.
			If Not m_RangeMins.ContainsKey(CInt(CType(ModelResource, BacnetFloatingOutputResource).OutputSource.Value)) Then Return False
			' Both ends are inclusive, so with a range of 8 to 11, both 8 and 11 pass.
			Return (outputIndex >= m_RangeMins(source) AndAlso outputIndex <= m_RangeMaxs(source))
		End Function

		Private Function OnQueryOutputSourceMembers() As List(Of PropertyEnumMember)
			' Clearing the dictionaries below only happens on the first build, because later calls
			' return the cached list here.
			If m_OutputSourceMembers IsNot Nothing Then Return m_OutputSourceMembers
			m_OutputSourceMembers = New List(Of PropertyEnumMember)
			m_RangeMins.Clear()
			m_RangeMaxs.Clear()

			Dim enumMembers = m_OutputSourceMembers

			' Hardware outputs are numbered with the main device first and each extension module's
			' outputs at the end.
			Dim numberOfHardwareOutputs = ModelResource.DevicePlatform.GetMaximumNumberOfResource(GetType(BacnetHardwareOutputResource))

			If DirectCast(ModelResource.DevicePlatform, BacnetPlatform).SupportsExtendedIO() Then
				Dim extendedIOComponent = DirectCast(DirectCast(ModelResource.DevicePlatform, BacnetPlatform).DeviceTemplate.GetComponent(GetType(ExtendedIOComponent)), ExtendedIOComponent)

				Dim floatingOutputResource As BacnetFloatingOutputResource = CType(ModelResource, BacnetFloatingOutputResource)

				enumMembers.Add(New PropertyEnumMember(0, extendedIOComponent.MainDeviceName))

				m_RangeMins.Add(0, 0)
				' The main device gets every index below the modules' block. With 16 outputs, 2
				' modules and 4 outputs each, it covers 0 to 7.
				m_RangeMaxs.Add(0, numberOfHardwareOutputs - extendedIOComponent.MaximumQuantity * extendedIOComponent.NumberOfOutputs - 1)

				For moduleIndex As Integer = 1 To extendedIOComponent.MaximumQuantity

					enumMembers.Add(New PropertyEnumMember(moduleIndex, extendedIOComponent.GetExtendedIOModule(moduleIndex - 1).Name))

					' Module blocks count back from the end. With 16 outputs, 2 modules and 4
					' each, module 1 starts at 16 - 2*4 = 8 and covers 8 to 11, and module 2
					' starts at 16 - 1*4 = 12 and covers 12 to 15.
					Dim range As Integer = numberOfHardwareOutputs - (extendedIOComponent.MaximumQuantity - moduleIndex + 1) * extendedIOComponent.NumberOfOutputs
					m_RangeMins.Add(moduleIndex, range)
					m_RangeMaxs.Add(moduleIndex, range + extendedIOComponent.NumberOfOutputs - 1)

				Next
			Else
				' Without extended IO there is one source, 0, covering every hardware output, and
				' OutputSource gets an OperationalAttribute(False).
				m_RangeMins.Add(0, 0)
				m_RangeMaxs.Add(0, numberOfHardwareOutputs - 1)

				OutputSource.AddAttribute(New OperationalAttribute(False))
			End If

			Return m_OutputSourceMembers
		End Function

		Private Function IsOutputAvailableForFlaotingPair(ByVal outputResource As BacnetHardwareOutputResource) As Boolean
			If Not outputResource.SupportsSignalType(OutputSignalType.Floating) Then Return False
			' An output already marked Floating belongs to some floating pair, including this
			' block's own other side.
			If outputResource.SignalType.Value = OutputSignalType.Floating Then Return False
			If Not IsOutputIndexValidForSource(outputResource.Index) Then Return False
			' Outputs that already have any resource user are left out.
			If outputResource.ResourceUsers.Count > 0 Then Return False
			Return True
		End Function

		Private Function OnQueryAvailableOpenOutputs() As List(Of PropertyEnumMember)
			Return GetAvailableHardwareOutputs(GetOpenOutputResource())
		End Function

		Private Function OnQueryAvailableCloseOutputs() As List(Of PropertyEnumMember)
			Return GetAvailableHardwareOutputs(GetCloseOutputResource())
		End Function

		Private Function GetAvailableHardwareOutputs(ByVal currentOutputResource As BacnetHardwareOutputResource) As List(Of PropertyEnumMember)
			Dim enumMembers = New List(Of PropertyEnumMember)()
			enumMembers.Add(New PropertyEnumMember(-1, "None"))

			For Each rUsageInfo As ResourceUsageInfo In ModelResource.ResourceManager.GetResources(GetType(BacnetHardwareOutputResource), True)
				Dim outputResource = CType(rUsageInfo, BacnetHardwareOutputResource)
				' The current selection is kept even though it is now Floating, so the picker can
				' still show and keep its present value.
				If outputResource Is currentOutputResource OrElse IsOutputAvailableForFlaotingPair(outputResource) Then
					enumMembers.Add(New PropertyEnumMember(outputResource.Index, outputResource.GetDefaultNameToDisplay()))
				End If
			Next

			Return enumMembers
		End Function

		Public Function GetOpenOutputResource() As BacnetHardwareOutputResource
			Return GetHardwareOutputResource(OpenOutput.Value)
		End Function

		Public Function GetCloseOutputResource() As BacnetHardwareOutputResource
			Return GetHardwareOutputResource(CloseOutput.Value)
		End Function

		Public Function GetHardwareOutputResource(ByVal index As Integer) As BacnetHardwareOutputResource
			If ModelResource.ResourceManager Is Nothing Then Return Nothing
			' Returns Nothing when the resource manager is missing, so GetAvailableHardwareOutputs
			' then treats no output as the current one.
			Return CType(ModelResource.ResourceManager.GetResourceInfo(GetType(BacnetHardwareOutputResource), index, True), BacnetHardwareOutputResource)
		End Function

		Private Sub UpdateViewModels()
			' Both pickers are re-notified so their candidate lists are queried again.
			OpenOutput.NotifyValueChanged(OpenOutput, Nothing)
			CloseOutput.NotifyValueChanged(CloseOutput, Nothing)
		End Sub

		Private Enum ConfigurationAction
			Reset
			Assign
		End Enum
	End Class
End Namespace
