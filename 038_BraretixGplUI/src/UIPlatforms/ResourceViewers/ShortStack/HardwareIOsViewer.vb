' Shows ShortStack hardware inputs and outputs in a resource grid. Most column text comes from
' callbacks that read each row's resource wrapper. A floating output is shown as one member of a
' pair. The pair resource is the source of the first relation where the output is the target, and
' it supplies the output's displayed name, its Open/Close role and where a rename is saved. When
' the device is online, a full refresh first refreshes each collected common network variable, and
' the Present Value and Mode columns read live from the device. Two custom buttons add a floating
' pair and open its configuration, or delete the selected output's pair after confirmation.
Imports Braretix.Gpl.Model.Platforms.ShortStack
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Shared.Tools
Imports Braretix.Network.Data.Lon

Namespace UIPlatforms.ResourceViewers.ShortStack
Public Class HardwareIOsViewer
	Inherits ResourceViewGrid

#Region " Initialization "

	Public Overrides ReadOnly Property ViewerName As String
		Get
			Return "Hardware IOs"
		End Get
	End Property

	Protected Overrides Sub Initialize()
		' Only these two types are listed. OnGetHardwareIOType relies on this, because it treats
		' every non-input resource as a hardware output.
		Me.SupportedResourceTypes.Add(GetType(Braretix.Gpl.Model.Configuration.ShortStack.ShortStackHardwareInputResource))
		Me.SupportedResourceTypes.Add(GetType(Braretix.Gpl.Model.Configuration.ShortStack.ShortStackHardwareOutputResource))

		' Source is added first, so it sits at index 0. SetApplication toggles column 0 by
		' position, and SortResourceGridColumn sorts column 1 (Number). Inserting a column before
		' these changes what both act on.
		Me.ResourceGridColumns.Add(New TextDataBoundGridColumn("Source", Me, "GetSourceNameToDisplay()", "Source"))
		Me.ResourceGridColumns.Add(New HardwareIONumberGridColumn("Number", Me, "Number"))
		' Name has a custom getter and setter, so floating outputs display and rename through
		' their pair.
		Me.ResourceGridColumns.Add(New CustomTextGridColumn("Name", Me, "Name", AddressOf OnGetHardwareIOName, AddressOf OnSetHardwareIOName))
		' Type and Default Value pass Nothing as the setter, so they only display text.
		Me.ResourceGridColumns.Add(New CustomTextGridColumn("Type",
			Me,
			"Type",
			AddressOf OnGetHardwareIOType,
			Nothing))
		Me.ResourceGridColumns.Add(New DescriptionGridColumn("Description", Me, "Description"))
		Me.ResourceGridColumns.Add(New CustomTextGridColumn("DefaultValue",
			Me,
			"Default Value",
			AddressOf OnGetHardwareIODefaultValue,
			Nothing))

		' Create a custom at-runtime non-added column to the grid
		Dim presentValueColumn As New CustomTextGridColumn("PresentValue",
			Me,
			"Present Value",
			AddressOf OnGetHardwareIOPresentValue,
			Nothing)
		' Each read goes to the device, so this column is hidden until added and is not redrawn on
		' every property change.
		presentValueColumn.AutoDisplayWhenAdded = False
		presentValueColumn.RefreshOnPropertyChange = False
		Me.ResourceGridColumns.Add(presentValueColumn)

		' Create a custom at-runtime non-added column to the grid
		Dim modeColumn As New CustomTextGridColumn("Mode",
			Me,
			"Mode",
			AddressOf OnGetMode,
			Nothing)
		' Mode is also read from the device per cell, so it gets the same hidden, no-auto-refresh
		' settings as Present Value.
		modeColumn.AutoDisplayWhenAdded = False
		modeColumn.RefreshOnPropertyChange = False
		Me.ResourceGridColumns.Add(modeColumn)

		Me.ResourceGridColumns.Add(New FormatGridColumn("Format",
			Me,
			"Format"))

		Me.ResourcePropertyNamesNetworkUpdate.Add("MemoryValue")

		' The keys "AddFloating" and "DeleteFloating" are matched by string in
		' IsCustomButtonVisible. Renaming DeleteFloating here alone would send it to the Case Else
		' branch there, which makes it always visible.
		Me.CustomButtons.Add(New CustomButtonInfo("AddFloating",
			My.Resources.UI_Strings.HardwareIOsViewer_AddFloatingPair,
			AddressOf OnAddFloatingPairClicked))

		Me.CustomButtons.Add(New CustomButtonInfo("DeleteFloating",
			My.Resources.UI_Strings.HardwareIOsViewer_DeleteFloatingPair,
			AddressOf OnDeleteFloatingPairClicked))
	End Sub

	Protected Overrides Function CreateResourceWrapper(resource As ResourceUsageInfo) As ResourceWrapper
		Return New ResourceWrapper(resource)
	End Function

#End Region

#Region " Refresh "

	''' <summary>
	''' Returns early when there is no device platform, when the device is offline, or on a partial
	''' refresh. On a full refresh, each input and output row adds its common network variable to a
	''' list, and each listed variable is then refreshed.
	''' </summary>
	Protected Overrides Sub OnBeforeRefresh(resourceWrappers As List(Of ResourceWrapper), refreshAll As Boolean)
		If Me.Application.DevicePlatform Is Nothing OrElse Not Me.Application.DevicePlatform.DeviceIsOnline Then
			Return
		End If

		If refreshAll Then
			Dim nvList As New Braretix.Shared.Collections.PowerList(Of Braretix.Network.Data.Lon.INetworkVariable)
			' The list is set to reject repeated instances, so a variable shared by several rows
			' is meant to be collected once.
			nvList.AllowMultipleInstances = False

			For Each wrapper As ResourceWrapper In resourceWrappers
				' Select Case True runs the first matching TypeOf branch. Rows of any other type
				' add nothing.
				Select Case True
					Case TypeOf wrapper.Resource Is ShortStackHardwareInputResource
						nvList.Add(CType(wrapper.Resource, ShortStackHardwareInputResource).GetCommonNetworkVariable)
					Case TypeOf wrapper.Resource Is ShortStackHardwareOutputResource
						nvList.Add(CType(wrapper.Resource, ShortStackHardwareOutputResource).GetCommonNetworkVariable)
				End Select
			Next

			For Each nv As Braretix.Network.Data.Lon.INetworkVariable In nvList
				' Each variable is refreshed through ILonDataObject. The cast throws if a variable
				' does not implement that interface.
				CType(nv, Braretix.Network.Data.Lon.ILonDataObject).Refresh()
			Next
		End If
	End Sub

#End Region

#Region " Name "

	''' <summary>
	''' When a Name edit starts, the cell is reset to the resource's bare name. For a floating
	''' output that shows "Valve1/Out3", the editor therefore starts with "Out3", not the combined
	''' text.
	''' </summary>
	Protected Overrides Sub OnCellBeginEdit(e As DataGridViewCellCancelEventArgs)
		MyBase.OnCellBeginEdit(e)

		If e.ColumnIndex = Me.Columns("Name").Index Then
			Dim wrapper As ResourceWrapper = TryCast(Me.Rows(e.RowIndex).Tag, ResourceWrapper)

			If Not wrapper Is Nothing AndAlso Not wrapper.Resource Is Nothing Then
				Me.Item(e.ColumnIndex, e.RowIndex).Value = wrapper.Resource.Name
			End If
		End If
	End Sub

	''' <summary>
	''' Returns the wrapper name. For a floating output with a pair relation, the pair's name and a
	''' slash go in front: pair "Valve1" and output "Out3" give "Valve1/Out3". A floating output
	''' with no relation shows just its own name.
	''' </summary>
	Private Function OnGetHardwareIOName(resourceWrapper As ResourceWrapper) As Object
		Dim name As String = resourceWrapper.Name
		If TypeOf resourceWrapper.Resource Is ShortStackHardwareOutputResource Then
			If CType(resourceWrapper.Resource, ShortStackHardwareOutputResource).SignalType.Value = OutputSignalType.Floating Then
				Dim relations As List(Of ResourceRelationship) = resourceWrapper.Resource.GetRelationsAsTarget()
				
				If relations.Count > 0 Then
					name = CType(relations.Item(0).FromResource, ShortStackFloatingOutputResource).Name & "/" & name
				End If
			End If
		End If
		Return name
	End Function

	''' <summary>
	''' The wrapper name is always set at the end. For a paired floating output, the matching name
	''' on the pair is also written and saved right away.
	''' </summary>
	Private Sub OnSetHardwareIOName(resourceWrapper As ResourceWrapper, value As Object)
		If TypeOf resourceWrapper.Resource Is ShortStackHardwareOutputResource Then
			If CType(resourceWrapper.Resource, ShortStackHardwareOutputResource).SignalType.Value = OutputSignalType.Floating Then
				' The first relation's source, if any, is taken as its pair. Without a relation,
				' only the wrapper name changes.
				Dim relations As List(Of ResourceRelationship) = resourceWrapper.Resource.GetRelationsAsTarget()
				If relations.Count > 0 Then
					Dim pairRes As ShortStackFloatingOutputResource = CType(relations.Item(0).FromResource, ShortStackFloatingOutputResource)

					' The output's index picks which pair slot gets the name. Close is checked
					' first. An index that matches neither slot leaves the pair unchanged.
					If pairRes.CloseOutput.Value = resourceWrapper.Index Then
						pairRes.CloseOutputName.Value = CType(value, String)
						pairRes.CloseOutputName.Save()
					ElseIf pairRes.OpenOutput.Value = resourceWrapper.Index Then
						pairRes.OpenOutputName.Value = CType(value, String)
						pairRes.OpenOutputName.Save()
					End If
				End If
			End If
		End If
		resourceWrapper.Name = CType(value, String)
	End Sub

#End Region

#Region " Type "

	''' <summary>
	''' For an input, returns the description of its signal interpretation. For an output, returns
	''' the description of its signal type. A floating output with a pair gets " / Open" when its
	''' index equals the pair's OpenOutput, and " / Close" otherwise, including when it matches
	''' neither slot. Example: index 4 with OpenOutput 4 gives the Floating description plus " /
	''' Open".
	''' </summary>
	Private Function OnGetHardwareIOType(resourceWrapper As ResourceWrapper) As Object
		If TypeOf resourceWrapper.Resource Is ShortStackHardwareInputResource Then
			Dim signalInterpret As InputSignalInterpretation = CType(resourceWrapper.Resource, ShortStackHardwareInputResource).SignalInterpretation.Value
			Return EnumTools.GetEnumMemberDescription(signalInterpret.GetType(), signalInterpret)
		Else
			Dim outputSignal As OutputSignalType = CType(resourceWrapper.Resource, ShortStackHardwareOutputResource).SignalType.Value
			If outputSignal = OutputSignalType.Floating Then
				Dim floatingres As ShortStackFloatingOutputResource = CType(resourceWrapper.Resource, ShortStackHardwareOutputResource).GetFloatingResource()
				If floatingres IsNot Nothing Then
					If resourceWrapper.Resource.Index = floatingres.OpenOutput.Value Then
						Return EnumTools.GetEnumMemberDescription(outputSignal.GetType(), outputSignal) & " / Open"
					Else
						Return EnumTools.GetEnumMemberDescription(outputSignal.GetType(), outputSignal) & " / Close"
					End If
				End If
			End If
			Return EnumTools.GetEnumMemberDescription(outputSignal.GetType(), outputSignal)
		End If
	End Function

#End Region

#Region " Default Value "

	''' <summary>
	''' The default goes through the resource's format when one is set, and is returned raw when
	''' not. Unassigned outputs, disconnected inputs and any other resource type show the text
	''' "NaN".
	''' </summary>
	Private Function OnGetHardwareIODefaultValue(resourceWrapper As ResourceWrapper) As Object
		If TypeOf resourceWrapper.Resource Is ShortStackHardwareOutputResource Then
			Dim hwOutput As ShortStackHardwareOutputResource = CType(resourceWrapper.Resource, ShortStackHardwareOutputResource)
			If hwOutput.SignalType.Value <> OutputSignalType.Unassigned Then
				If hwOutput.ResourceFormat Is Nothing Then
					Return hwOutput.Default.Value
				Else
					Return hwOutput.ResourceFormat.GetFormattedText(hwOutput.Default.Value, Me.Application.ProjectManager.Project)
				End If
			End If
		ElseIf TypeOf resourceWrapper.Resource Is ShortStackHardwareInputResource Then
			Dim hostInput As ShortStackHardwareInputResource = CType(resourceWrapper.Resource, ShortStackHardwareInputResource)
			If hostInput.SignalInterpretation.Value <> InputSignalInterpretation.Disconnected Then
				If hostInput.ResourceFormat Is Nothing Then
					Return hostInput.Default.Value
				Else
					Return hostInput.ResourceFormat.GetFormattedText(hostInput.Default.Value, Me.Application.ProjectManager.Project)
				End If
			End If
		End If
		Return "NaN"
	End Function

#End Region

	''' <summary>
	''' Returns "Device is offline" while offline. Otherwise it reads the value through
	''' INetworkVariableModifiableValue. When a format is set, the value is converted to Single
	''' before formatting.
	''' </summary>
	Private Function OnGetHardwareIOPresentValue(resourceWrapper As ResourceWrapper) As Object
		If Not Me.Application.DevicePlatform.DeviceIsOnline Then
			Return "Device is offline"
		End If

		Try
			Dim inoutResource As INetworkVariableModifiableValue = CType(resourceWrapper.Resource, INetworkVariableModifiableValue)
			Dim value As String = String.Empty
			If Not resourceWrapper.Resource.ResourceFormat Is Nothing Then
                value = resourceWrapper.Resource.ResourceFormat.GetFormattedText(CType(inoutResource.Read(False), Single), Me.Application.ProjectManager.Project)
			Else
				value = CStr(inoutResource.Read(False))
			End If
			Return value
		Catch ex As Exception
			Return ex.Message
		End Try
	End Function

	Private Function OnGetMode(resourceWrapper As ResourceWrapper) As Object
		If Not Me.Application.DevicePlatform.DeviceIsOnline Then
			Return "Device is offline"
		End If

		Try
			' Shows "Manual" when IsManual(False) is true and "Auto" otherwise. Errors are shown
			' as their message text.
			Return CStr(IIf(CType(resourceWrapper.Resource, INetworkVariableModifiableValue).IsManual(False), "Manual", "Auto"))
		Catch ex As Exception
			Return ex.Message
		End Try
	End Function

	Protected Overrides Function IsCustomButtonVisible(button As CustomButtonInfo) As Boolean
		' DeleteFloating needs the first selected wrapper to be exactly
		' ShortStackHardwareOutputResource, not a subclass, with signal Floating. Every
		' other button is always visible.
		Select Case button.ButtonKey
			Case "DeleteFloating"
				If Me.SelectedRows.Count > 0 AndAlso Me.SelectedResourceWrappers.Item(0).ResourceType Is GetType(ShortStackHardwareOutputResource) Then
					Return CType(Me.SelectedResourceWrappers.Item(0).Resource, ShortStackHardwareOutputResource).SignalType.Value = OutputSignalType.Floating
				End If
				Return False
			Case Else
				Return True
		End Select
	End Function

	Private Sub OnAddFloatingPairClicked(sender As Object, e As EventArgs)
		' The new floating output is created using the first index found for that resource type.
		' Its configuration dialog then opens right away.
		Dim firstOpenResIdx As Integer = Me.Application.ProjectManager.Project.ResourceManager.GetFirstResourceIndex(GetType(ShortStackFloatingOutputResource), True)
		Dim openRes As ResourceUsageInfo = Me.Application.ProjectManager.Project.ResourceManager.CreateNextResource(
			GetType(ShortStackFloatingOutputResource),
			Nothing,
			String.Empty,
			True,
			0,
			firstOpenResIdx)

        ' The cast throws InvalidCastException if the application's UI platform is not
        ' ShortStackUIPlatform.
        Dim uiPlatform As UIPlatforms.ShortStack.ShortStackUIPlatform = CType(Me.Application.UIPlatform, UIPlatforms.ShortStack.ShortStackUIPlatform)
        uiPlatform.ShowResourceConfiguration(New AdvancedConfigurableResource() {openRes})
	End Sub

	Private Sub OnDeleteFloatingPairClicked(sender As Object, e As EventArgs)
		' Only the first selected row's pair is deleted. Nothing happens when the row has no
		' pair relation.
		Dim relations As List(Of ResourceRelationship) = Me.SelectedResourceWrappers(0).Resource.GetRelationsAsTarget
		If relations.Count = 0 Then
			Return
		End If
		' The cast throws if the first relation's source is not a floating output resource.
		Dim floatingRes As ShortStackFloatingOutputResource = CType(relations.Item(0).FromResource, ShortStackFloatingOutputResource)

		' Button2 (No) is the default, so pressing Enter without choosing keeps the pair.
		If System.Windows.Forms.MessageBox.Show(My.Resources.UI_Strings.HardwareIOsViewer_DeleteFloatingPairConfirmation,
				Braretix.Shared.Runtime.ApplicationInformation.ApplicationName,
				MessageBoxButtons.YesNo,
				MessageBoxIcon.Question,
				MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
			floatingRes.Delete()
		End If
	End Sub

	''' <summary>
	''' Gathers the distinct floating pairs of all selected output rows. Rows without a wrapper,
	''' input rows and outputs without a floating resource are skipped. If both the open and close
	''' outputs of one pair are selected, Contains keeps that pair only once.
	''' </summary>
	Private Function GetSelectedFloatingPairs() As List(Of ShortStackFloatingOutputResource)
		Dim floatingPairs As New List(Of ShortStackFloatingOutputResource)
		For Each row As DataGridViewRow In Me.SelectedRows
			Dim resourceWrapper As ResourceWrapper = TryCast(row.Tag, ResourceWrapper)
			If Not resourceWrapper Is Nothing Then
				Dim floatingRes As ShortStackFloatingOutputResource
				If TypeOf resourceWrapper.Resource Is ShortStackHardwareOutputResource Then
					floatingRes = CType(resourceWrapper.Resource, ShortStackHardwareOutputResource).GetFloatingResource()
				Else
					floatingRes = Nothing
				End If

				If Not floatingRes Is Nothing AndAlso Not floatingPairs.Contains(floatingRes) Then
					floatingPairs.Add(floatingRes)
				End If
			End If
		Next
		Return floatingPairs
	End Function

	''' <summary>
	''' Does nothing with no selection. If any selected row belongs to a floating pair, only the
	''' first collected pair's block references are searched. Otherwise the base search runs.
	''' </summary>
	Protected Overrides Sub FindAllResourceReferences()
		If Me.SelectedRows.Count = 0 Then
			Return
		End If

		Dim fpres As List(Of ShortStackFloatingOutputResource) = GetSelectedFloatingPairs()
		If fpres.Count > 0 Then
			Me.Application.SearchResultsPane.FindLimitedResourceBlockReferences(fpres.Item(0))
		Else
			MyBase.FindAllResourceReferences()
		End If
	End Sub

	Protected Sub ConfigureBlock(wrapper As ResourceWrapper)
        Dim uiPlatform As UIPlatforms.ShortStack.ShortStackUIPlatform = CType(Me.Application.UIPlatform, UIPlatforms.ShortStack.ShortStackUIPlatform)
        ' Opens the ShortStack configuration dialog for this one wrapper's resource. The cast
        ' above throws on any other UI platform.
        uiPlatform.ShowResourceConfiguration(New AdvancedConfigurableResource() {wrapper.Resource})
	End Sub

	''' <summary>
	''' The base call runs first so Application is set. The Source column is then shown only when
	''' the ShortStack platform supports extended IO. The cast throws for any other device platform.
	''' </summary>
	Protected Overrides Sub SetApplication(application As GplApplication)
		MyBase.SetApplication(application)

		If Not Me.Application Is Nothing Then
			Me.ResourceGridColumns(0).DataGridColumn.Visible = CType(Me.Application.DevicePlatform, ShortStackPlatform).SupportsExtendedIO()
		End If
	End Sub

	Protected Overrides Sub SortResourceGridColumn()
		' Column 1 is Number, because Source is added first, so rows sort by ascending number.
		Me.Sort(Me.Columns(1), System.ComponentModel.ListSortDirection.Ascending)
	End Sub

End Class
End Namespace
