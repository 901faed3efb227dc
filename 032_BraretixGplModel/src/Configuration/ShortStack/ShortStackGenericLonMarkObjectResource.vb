' Builds and binds configuration-property infos for the LonMark profile objects that the device
' template supports, and groups them for display. InternalSetupResource drives the flow. It first
' drops stored infos whose object is no longer supported. It then reuses or creates one info per
' query path, rebuilds the list, and registers one binding per info. LonMarkObjects and MainId are
' read lazily from the template's LonMarkProfileComponent and are not serialized.
' GetConfigurationGroups depends on setup having linked every profile configuration property to
' its info.
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Lon
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Platforms.ShortStack
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.Shapes.Blocks.ShortStack
Imports Braretix.Gpl.Model.Platforms.ShortStack.LonMarkProfile

Namespace Configuration.ShortStack

	<Serializable()>
	<System.ComponentModel.Description("LonMark Object")>
	<IncludeInStatistics(True)>
	<DefaultResourceMode(ResourceMode.SingleIndex Or ResourceMode.SingleResource Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed)>
	<ResourceConfigurationInfo("LonMarkProfile")>
	Public Class ShortStackGenericLonMarkObjectResource
		Inherits ShortStackResource

		''' <summary>
		''' One info per query path; setup clears and refills this same list, so the reference
		''' returned by ConfigurationPropertyInfos stays valid.
		''' </summary>
		Private m_ConfigurationPropertyInfos As New List(Of ConfigurationPropertyInfo)

		Public Overrides Property Name() As String
			Get
				' Comes from the type's display name, so every instance shows the same name and
				' the setter ignores assignments.
				Return ResourceManager.GetResourceDisplayName(GetType(ShortStackGenericLonMarkObjectResource))
			End Get
			Set(ByVal value As String)
				'do nothing since name is readonly for this type of ressource
			End Set
		End Property

		Public ReadOnly Property ConfigurationPropertyInfos As List(Of ConfigurationPropertyInfo)
			Get
				Return m_ConfigurationPropertyInfos
			End Get
		End Property

		Public Sub New(ByVal index As Integer)
			MyBase.New(index)
		End Sub

		Protected Sub New(ByVal info As Runtime.Serialization.SerializationInfo, ByVal context As Runtime.Serialization.StreamingContext)
			MyBase.New(info, context)
		End Sub

		<NonSerialized()>
		Private m_LonMarkObjects As List(Of ShortStackLonMarkProfileObject)
		Public ReadOnly Property LonMarkObjects As List(Of ShortStackLonMarkProfileObject)
			Get
				' While no device is attached this stays Nothing and is retried on the next
				' access; once built, the list is never refreshed. Callers that loop over it need
				' a device.
				If m_LonMarkObjects Is Nothing Then
					If (DevicePlatform IsNot Nothing) AndAlso (DevicePlatform.Device IsNot Nothing) = True Then
						m_LonMarkObjects = ShortStackLonMarkProfileTemplateManager.GetLonMarkProfileObjects(GetSupportedLonMarkProfileObjectIds())
					End If
				End If

				Return m_LonMarkObjects
			End Get
		End Property

		<NonSerialized()>
		Private m_MainId As Integer = 0
		''' <summary>
		''' Zero means not read yet, so a template whose Main is 0 is re-read on every access.
		''' </summary>
		Public ReadOnly Property MainId As Integer
			Get
				If m_MainId = 0 Then
					m_MainId = GetLonMarkProfileObjectId()
				End If

				Return m_MainId
			End Get
		End Property

		Public Function IsLonMarkObjectSupported(ByVal value As Block) As Boolean

			Dim lonMarkBlock = TryCast(value, ShortStackGenericLonMarkObject)
			If lonMarkBlock Is Nothing Then Return False

			' Wrapping both the joined list and the id in pipes makes the match whole-id only. For
			' example, ids {"3","12"} give "|3|12|": id 12 gives "|12|" and is found, while id 2
			' gives "|2|" and is not. Blocks that are not ShortStackGenericLonMarkObject return
			' False.
			Return String.Format("|{0}|", String.Join("|", GetSupportedLonMarkProfileObjectIds())).Contains(String.Format("|{0}|", CInt(lonMarkBlock.LonMarkObjectProperty.Value)))
		End Function

		Private Function GetSupportedLonMarkProfileObjectIds() As String()
			' Requires a ShortStackPlatform whose device template carries a
			' LonMarkProfileComponent.
			Return CType(CType(DevicePlatform, ShortStackPlatform).DeviceTemplate.GetComponent(GetType(LonMarkProfileComponent)), LonMarkProfileComponent).GetLonMarkProfileObjectIds()
		End Function

		Private Function GetLonMarkProfileObjectId() As Integer
			Return CType(CType(DevicePlatform, ShortStackPlatform).DeviceTemplate.GetComponent(GetType(LonMarkProfileComponent)), LonMarkProfileComponent).Main
		End Function

		Protected Overrides Sub InternalSetupResource()
			MyBase.InternalSetupResource()

			' Pruning runs before the dictionary is built, so infos of unsupported objects are not
			' carried into the rebuilt list.
			RemoveInvalidInfos()

			Dim infoDic As New Dictionary(Of String, ConfigurationPropertyInfo)
			For Each info As ConfigurationPropertyInfo In ConfigurationPropertyInfos
				' Add throws on a repeated path, so stored paths must be unique.
				infoDic.Add(info.Path, info)
			Next

			For Each profileObject In LonMarkObjects
				For Each networkVariable In profileObject.NetworkVariables
					' Two-pass formatting: "{0}" is left in as a literal so
					' CreateConfigurationPropertyInfos can insert each property name. Object "A"
					' and variable "B" give
					' LonMarkObjects:ProgrammaticName="A"/NetworkVariables:ProgrammaticName="B"/ConfigurationProperties:ProgrammaticName="{0}".
					CreateConfigurationPropertyInfos(String.Format("LonMarkObjects:{3}=""{0}""/NetworkVariables:{3}=""{1}""/ConfigurationProperties:{3}=""{2}""", profileObject.Name, networkVariable.Name, "{0}", "ProgrammaticName"), networkVariable.ConfigurationProperties, infoDic)
				Next
				CreateConfigurationPropertyInfos(String.Format("LonMarkObjects:{2}=""{0}""/ConfigurationProperties:{2}=""{1}""", profileObject.Name, "{0}", "ProgrammaticName"), profileObject.ConfigurationProperties, infoDic)
			Next

			ConfigurationPropertyInfos.Clear()
			ConfigurationPropertyInfos.AddRange(infoDic.Values)

			' Runs after the list is final, so each binding refers to an info that is kept.
			CreateBindingInfo()

			' A new resource is saved as soon as it is set up.
			If IsNew Then
				Save()
			End If
		End Sub

		Private Sub RemoveInvalidInfos()
			Dim validLonMarkObjects As New List(Of String)

			For Each profileObject In LonMarkObjects
				validLonMarkObjects.Add(String.Format("LonMarkObjects:ProgrammaticName=""{0}""", profileObject.Name))
			Next

			' Iterating backwards keeps Remove from shifting items that have not been visited yet.
			For i As Integer = ConfigurationPropertyInfos.Count - 1 To 0 Step -1
				Dim info As ConfigurationPropertyInfo = ConfigurationPropertyInfos(i)
				' The segment before the first "/" is compared with the valid object prefixes, so
				' any path starting with "LonMarkObject" must contain "/". Paths with other
				' prefixes are always kept.
				If info.Path.StartsWith("LonMarkObject") = True AndAlso validLonMarkObjects.Contains(info.Path.Substring(0, info.Path.IndexOf("/"))) = False Then
					ConfigurationPropertyInfos.Remove(info)
				End If
			Next
		End Sub

		Private Sub CreateConfigurationPropertyInfos(ByVal queryPath As String, ByVal list As List(Of ShortStackLonMarkProfileConfigurationProperty), ByVal dic As Dictionary(Of String, ConfigurationPropertyInfo))
			For Each configurationProperty In list

				Dim path As String = String.Format(queryPath, configurationProperty.Name)

				Dim ValueInfo As ConfigurationPropertyInfo

				' An existing info is reused so its stored value survives setup; only unknown
				' paths get a new info with the property's format and default value.
				If dic.ContainsKey(path) = False Then
					ValueInfo = New ConfigurationPropertyInfo(configurationProperty.Name, configurationProperty.DisplayName, path, configurationProperty.Format, configurationProperty.DefaultValue)
					dic.Add(path, ValueInfo)
				Else
					ValueInfo = dic(path)
				End If

				' Links are set in both directions every time, including for reused infos, so they
				' point at the freshly loaded profile property.
				ValueInfo.SetOwner(configurationProperty)
				configurationProperty.ConfigurationPropertyInfo = ValueInfo
			Next

		End Sub

		Private Sub CreateBindingInfo()

			For Each configurationPropertyInfo In m_ConfigurationPropertyInfos

				Try
					' An exception here is ignored, so one failing info does not stop the others,
					' and its binding is still added.
					configurationPropertyInfo.SetResource(Me)
				Catch ex As Exception

				End Try

				ConfigurationPropertyBindings.Add(New ConfigurationPropertyBindingInfo(configurationPropertyInfo.ValueProperty, configurationPropertyInfo.Path))
			Next
		End Sub

		Public Overrides Sub Save()

			MyBase.Save()

			' Each info's value is saved after the base save, holding SyncRoot.
			SyncLock SyncRoot
				For Each configurationPropertyInfo In ConfigurationPropertyInfos
					configurationPropertyInfo.ValueProperty.Save()
				Next
			End SyncLock
		End Sub

		Public Function GetNetworkVariable(ByVal queryPath As String) As INetworkVariable
			' Without a device there is no LON service to query, so Nothing is returned.
			If DevicePlatform Is Nothing OrElse DevicePlatform.Device Is Nothing Then Return Nothing
			Return CType(CType(DevicePlatform.Device, INetworkObject).GetService(Of ILonService)().GetObjectFromQuery(queryPath, False), INetworkVariable)
		End Function

		Public Overrides Sub ChangeMeasurementSystem(ByVal newSystem As Braretix.Network.Data.MeasurementSystem)
			' Both the property's format and its value node's format are switched, then
			' resource-driven users are updated.
			For Each configurationPropertyInfo In m_ConfigurationPropertyInfos
				If newSystem = Network.Data.MeasurementSystem.US Then
					configurationPropertyInfo.ValueProperty.Format.ChangeToDefaultUS()
					configurationPropertyInfo.ValueProperty.ValueNode.Format.ChangeToDefaultUS()
				Else
					configurationPropertyInfo.ValueProperty.Format.ChangeToDefaultSI()
					configurationPropertyInfo.ValueProperty.ValueNode.Format.ChangeToDefaultSI()
				End If
			Next

			UpdateResourceDrivenUsers()
		End Sub

		''' <summary>
		''' Linear search by ID; Nothing when no object matches, in which case
		''' GetConfigurationGroups fails, so callers must pass a supported id.
		''' </summary>
		Private Function GetLonMarkProfileObject(ByVal id As Integer) As ShortStackLonMarkProfileObject

			For Each profileObject In LonMarkObjects
				If profileObject.ID = id Then Return profileObject
			Next

			Return Nothing
		End Function

		Public Function GetConfigurationGroups(ByVal id As Integer) As ConfigurationPropertyGroups

			Dim groups As New ConfigurationPropertyGroups

			Dim profileObject As ShortStackLonMarkProfileObject = GetLonMarkProfileObject(id)

			Dim valueProperty As DrfConfigurationProperty
			Dim group As ConfigurationPropertyGroupInfo
			Dim treeNodeList As New List(Of TreeNodeBase)

			' One group per network variable that has configuration properties, named after the
			' variable.
			For Each networkVariable In profileObject.NetworkVariables
				If networkVariable.ConfigurationProperties.Count = 0 Then Continue For
				group = New ConfigurationPropertyGroupInfo(String.Format("{0}", networkVariable.Name))
				For Each configurationProperty In networkVariable.ConfigurationProperties
					valueProperty = configurationProperty.ConfigurationPropertyInfo.ValueProperty
					treeNodeList.Clear()
					ShortStackNetworkVariableResource.FillTreeNodeList(treeNodeList, valueProperty.ValueNode)
					group.Properties.Add(valueProperty.ValueNode)
					' A value node whose list holds one entry takes one field; otherwise it takes
					' the count plus one, so a list of 3 nodes reserves 4 fields.
					group.UpdateItemFieldCount(If(treeNodeList.Count = 1, 1, (treeNodeList.Count + 1)))
					groups.NameMapping.Add(valueProperty.ValueNode, valueProperty.DisplayName)
				Next
				groups.Items.Add(group)
			Next

			' Object-level properties: each structure gets its own subgroup named by its display
			' name, and scalars are collected into one unnamed group. That group is added after
			' the subgroups, and only if it is not empty.
			If profileObject.ConfigurationProperties.Count > 0 Then
				group = New ConfigurationPropertyGroupInfo(String.Format("{0}", ""))
				For Each configurationProperty In profileObject.ConfigurationProperties
					If configurationProperty.ConfigurationPropertyInfo.ValueProperty.ValueNode.IsStructure = True Then

						Dim subGroup As New ConfigurationPropertyGroupInfo(String.Format("{0}", configurationProperty.DisplayName))
						valueProperty = configurationProperty.ConfigurationPropertyInfo.ValueProperty

						treeNodeList.Clear()
						ShortStackNetworkVariableResource.FillTreeNodeList(treeNodeList, valueProperty.ValueNode)
						subGroup.Properties.Add(valueProperty.ValueNode)

						subGroup.UpdateItemFieldCount(If(treeNodeList.Count = 1, 1, (treeNodeList.Count + 1)))
						groups.NameMapping.Add(valueProperty.ValueNode, valueProperty.DisplayName)

						groups.Items.Add(subGroup)
					Else
						valueProperty = configurationProperty.ConfigurationPropertyInfo.ValueProperty
						group.Properties.Add(valueProperty.ValueNode)
						group.UpdateItemFieldCount(1)
						groups.NameMapping.Add(valueProperty.ValueNode, valueProperty.DisplayName)
					End If
				Next
				If group.Properties.Count > 0 Then groups.Items.Add(group)
			End If

			Return groups
		End Function

		''' <summary>
		''' For the first user that is a block, the first format wins: with no resource format yet,
		''' the block's primary output port format is adopted; otherwise the port is given the
		''' resource format.
		''' </summary>
		Protected Overrides Sub ManageFirstUserAdded(ByVal user As ResourceUserInfo)

			If TypeOf user.User Is Block Then
				Dim port As IPort = CType(user.User, Block).OutputPorts.PrimaryPort
				If ResourceFormat Is Nothing Then
					If port IsNot Nothing Then ResourceFormat = port.Format
				Else
					If port IsNot Nothing Then port.Format = ResourceFormat
				End If
			End If

			OnFirstUserAdded(user)
		End Sub

		''' <summary>
		''' Later block users get the block format copied, then their primary output port is forced
		''' to the resource format.
		''' </summary>
		Protected Overrides Sub ManageNewUserAdded(ByVal user As ResourceUserInfo)
			If TypeOf user.User Is Block Then
				CopyBlockFormat(CType(user.User, Block))
			End If
			If TypeOf user.User Is Block Then
				Dim port As IPort = CType(user.User, Block).OutputPorts.PrimaryPort
				If port IsNot Nothing Then port.Format = ResourceFormat
			End If
		End Sub
	End Class
End Namespace
