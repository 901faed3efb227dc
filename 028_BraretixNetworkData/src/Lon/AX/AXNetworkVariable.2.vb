Imports System.Xml
Imports Braretix.[Shared].Xml
Imports Braretix.Network.Data.Lon.AX.Protocol
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Network.Data.Lon.Xif

Namespace Lon.AX
	''' <summary>
	''' Network variable on an AX server. Name, index and type data come from a device or protocol
	''' template. For changeable types, type, format and type index are fetched from the server
	''' once, on first access.
	''' </summary>
	Public Class AXNetworkVariable
		Inherits NetworkVariable
		Implements IAXEntity

#Region "Fields"
		' In AX, the name is unique for a LonNetwork and can be overriden by the user. We need to handle our own name.
		Protected m_Name As String
		Protected m_Index As Integer
		Protected m_IsChangeableType As Boolean
		Protected m_MaxLength As Integer
		Protected m_TypeIndex As Integer
		Protected m_Type As TypeFormatInfo
		Protected m_Format As TypeFormatInfo
		Protected m_BcsName As String

		' In AX network variables, Configuration properties are not on the network variable, they are read on the device (through PEPT and FPT).
		Protected m_ConfigurationProperties As GenericNetworkObjectCollection(Of IConfigurationProperty)
		Protected m_ConfigurationPropertyName As String
		Protected m_InformationRefreshed As Boolean

		Protected m_TypeScope As FileScope
		Protected m_Selector As Integer
		Protected m_TypeFileProgramId As ProgramIdInfo = ProgramIdInfo.Empty
		Protected m_Direction As NetworkVariableDirection
		Protected m_IsNci As Boolean
		Protected m_ProgrammaticName As String
#End Region

#Region "Properties"

		' Overrides the Name property because our naming strategy is different without multiple subnet/nodes.
		Public Overrides Property Name() As String
			Get
				Return m_Name
			End Get
			Set(value As String)
				m_Name = value
			End Set
		End Property

		'  In AX, this index is read from the device's template.
		Public Overrides ReadOnly Property Index() As Integer
			Get
				Return m_Index
			End Get
		End Property

		''' <summary>
		''' Gets the network variable name used inside an 'nci_network_variables' block of the functional profile file.
		''' </summary>
		''' <value>
		''' The name of the programmatic.
		''' </value>
		Public Overrides ReadOnly Property ProgrammaticName() As String
			Get
				Return m_ProgrammaticName
			End Get
		End Property


		''' <summary>
		''' Gets the format.
		''' In AX, the network variable format can change after creation.
		''' </summary>
		''' <value>The format.</value>
		Public Overrides ReadOnly Property Format As TypeFormatInfo
			Get
				' Refreshes only for changeable types, and only once per instance. Fixed types
				' rely on the template data.
				If Not m_InformationRefreshed And m_IsChangeableType Then
					RefreshNetworkVariableInformation()
				End If

				' With no explicit format, one is derived from the type and switched to default
				' SI. This is also how ResetFormat takes effect.
				If m_Format Is Nothing Then
					m_Format = Type.Clone()
					m_Format.ChangeToDefaultSI()
				End If

				Return m_Format
			End Get
		End Property

		''' <summary>
		''' The direction type of a standard network variable
		''' 
		''' Note that for standard network variables, this should always be input or output
		''' </summary>
		''' <value>Input, Output, InputOutput</value>
		Public Overrides ReadOnly Property Direction() As NetworkVariableDirection
			Get
				Return m_Direction
			End Get
		End Property

		Public Overrides ReadOnly Property TypeIndex() As Integer
			Get
				If Not m_InformationRefreshed And m_IsChangeableType Then
					RefreshNetworkVariableInformation()
				End If

				Return m_TypeIndex
			End Get
		End Property

		Public ReadOnly Property TypeScope() As Integer
			Get
				Return m_TypeScope
			End Get
		End Property

		Public Overrides ReadOnly Property Selector() As Integer
			Get
				' Unlike Type, Format and TypeIndex, the selector triggers a refresh whether or
				' not the type is changeable.
				If Not m_InformationRefreshed Then
					RefreshNetworkVariableInformation()
				End If

				Return m_Selector
			End Get
		End Property

		Public Overrides ReadOnly Property MaxLength() As Integer
			Get
				' A fixed type can never hold more than its current type size.
				If m_IsChangeableType Then
					Return m_MaxLength
				Else
					Return Length
				End If
			End Get
		End Property

		Public Overrides ReadOnly Property Length() As Integer
			Get
				' Reading Length goes through Type, so it can trigger a refresh or build the type.
				Return Type.TypeRootNode.NodeInfo.Size
			End Get
		End Property


		Public Overrides ReadOnly Property IsChangeableType() As Boolean
			Get
				Return m_IsChangeableType
			End Get
		End Property

		''' <summary>
		''' Gets the default type description of the network variable's value.
		''' </summary>
		''' <value>The type.</value>
		Public Overrides ReadOnly Property Type() As TypeFormatInfo
			Get
				If Not m_InformationRefreshed And m_IsChangeableType Then
					RefreshNetworkVariableInformation()
				End If

				If m_Type Is Nothing Then
					' On failure m_Type stays Nothing, so every later access retries the build and
					' logs again.
					Try
						' NCIs resolve their type from the configuration property type tree, other
						' variables from the network variable tree.
						m_Type = New TypeFormatInfo(TypeIndex, m_TypeScope, m_TypeFileProgramId,
													IIf(m_IsNci, Drf.TypeTreeSource.ConfigurationProperty, Drf.TypeTreeSource.NetworkVariable))
					Catch e As Exception
						Braretix.[Shared].Runtime.ErrorManager.LogErrorBackgroundOnly(e)
						Throw
					End Try
				End If

				Return m_Type
			End Get
		End Property


		Public Overrides ReadOnly Property IsNci() As Boolean
			Get
				Return m_IsNci
			End Get
		End Property

		Public ReadOnly Property BcsName() As String
			Get
				Return m_BcsName
			End Get
		End Property

		Public Overrides ReadOnly Property ConfigurationPropertyName() As String
			Get
				Return m_ConfigurationPropertyName
			End Get
		End Property

		Public Overrides ReadOnly Property ConfigurationProperties() As GenericNetworkObjectCollection(Of IConfigurationProperty)
			Get
				Return m_ConfigurationProperties
			End Get
		End Property

#End Region

#Region "Constructors"

		Public Sub New(owner As RootEntity)
			MyBase.New(owner)

			' No loader is set here; the collection is filled by InitializeFromTemplate or by the
			' loader set in InitializeFromDeviceTemplate.
			m_ConfigurationProperties = New GenericNetworkObjectCollection(Of IConfigurationProperty)(Me, "Configuration Properties")
			SubObjects.Add(m_ConfigurationProperties)

			' Supposing that a network variable file program id is always the same as the device, which is not always true.
			m_TypeFileProgramId = Device.ProgramId
		End Sub

#End Region


#Region "AX Specifics Methods"

		''' <summary>
		''' Initializes a network variable from a template, when adding the network variable to a pre-configured device.
		''' In our model, we cannot add a network variable if the device is not pre-configured.
		''' </summary>
		''' <param name="templateInfo">The template info.</param>
		Friend Sub InitializeFromTemplate(templateInfo As Protocol.v2.TemplateNvInfo)
			m_Name = templateInfo.Name
			m_ProgrammaticName = templateInfo.Name
			m_BcsName = templateInfo.Name
			m_Index = templateInfo.Index
			m_TypeIndex = templateInfo.TypeIndex
			' Any nonzero value means the type is changeable.
			m_IsChangeableType = (templateInfo.IsChangeableType <> 0)
			m_MaxLength = templateInfo.MaxLength
			' An unknown scope value falls back to Standard, so m_TypeScope never holds an
			' undefined enum value.
			If [Enum].IsDefined(GetType(FileScope), templateInfo.SnvtScope) Then
				m_TypeScope = CType(templateInfo.SnvtScope, FileScope)
			Else
				m_TypeScope = FileScope.Standard
			End If
			m_Selector = templateInfo.Selector

			'The configuration property names.
			For Each templateCp As Protocol.v2.TemplateCpInfo In templateInfo.ConfigurationProperties
				' The template lists a configuration property once per element. The first entry
				' with a name creates the property, and later entries with that name add elements
				' indexed by the current count. For example, three entries named X give one
				' property with elements added at indexes 1 and 2 after the first.
				Dim cp As AXConfigurationProperty = CType(ConfigurationProperties(templateCp.Name), AXConfigurationProperty)

				'First configuration property element
				If cp Is Nothing Then
					cp = New AXConfigurationProperty(Me)
					m_ConfigurationProperties.FastAdd(cp)

					cp.InitializeFromTemplate(templateCp)
				Else
					Dim element = New AXConfigurationPropertyElement(cp, cp.Elements.Count, templateCp.BcsName)
					element.Value = templateCp.Value
					element.RawValue = templateCp.RawValue

					cp.Elements.Add(element)
				End If
			Next
		End Sub

		Friend Sub InitializeFromTemplate(ByVal templateInfo As Protocol.v2.TemplateNciInfo)
			m_Name = templateInfo.Name
			m_BcsName = templateInfo.BcsName
			m_ProgrammaticName = templateInfo.Name
			m_Index = templateInfo.Index
			m_TypeIndex = templateInfo.TypeIndex
			' Marks this as an NCI, so Type is built from the configuration property type tree.
			m_IsNci = True

			If [Enum].IsDefined(GetType(FileScope), templateInfo.TypeScope) Then
				m_TypeScope = templateInfo.TypeScope
			Else
				m_TypeScope = FileScope.Standard
			End If
			m_Selector = templateInfo.Selector
		End Sub


		''' <summary>
		''' Initializes from device template.
		''' </summary>
		''' <param name="nvNode">The nv node.</param>
		Public Overrides Sub InitializeFromDeviceTemplate(nvNode As XmlNode)
			m_Name = XmlTools.GetAttributeValue("name", nvNode)
			m_ProgrammaticName = m_Name
			m_ConfigurationPropertyName = XmlTools.GetAttributeValue("cpName", nvNode, String.Empty)
			m_BcsName = XmlTools.GetAttributeValue("axName", nvNode)
			' oxide::V3_8-VS3-184 - Index should not be stored as string because sometime (AX) its value is bigger than 32 bits value.
			m_Index = XmlTools.GetAttributeValue("index", nvNode)
			m_IsChangeableType = XmlTools.GetAttributeValue("changeableType", nvNode, False)
			' The direction defaults to Input and is parsed case-insensitively. An unknown text
			' raises ArgumentException.
			m_Direction = [Enum].Parse(GetType(NetworkVariableDirection), XmlTools.GetAttributeValue("direction", nvNode, "Input"), True)
			m_IsNci = XmlTools.GetAttributeValue("isNci", nvNode, False)

			' Try to get the length from the network variable's type, if that fails,
			' then use the value in the node.
			Dim length As Integer = XmlTools.GetAttributeValue("length", nvNode)
			' The declared length is the fallback when no maxLength attribute is present.
			m_MaxLength = XmlTools.GetAttributeValue("maxLength", nvNode, length)

			'Get the type's format name.
			m_FormatName = XmlTools.GetAttributeValue("fullTypeName", nvNode)

			' In AX, the Network variable does not hold type info if it is an NCI.
			If String.IsNullOrEmpty(m_FormatName) AndAlso m_IsNci Then
				' An NCI carries no type name of its own, so the configuration property's type
				' name is used.
				m_FormatName = XmlTools.GetAttributeValue("cpFullTypeName", nvNode)
			End If

			'Load the standard formation.
			m_Format = New TypeFormatInfo(m_FormatName, Device.ProgramId)

			' Load the root nodes information.
			If m_Format.TypeRootNode IsNot Nothing Then
				' A format with no root node gives type index 0.
				m_TypeIndex = m_Format.TypeRootNode.NodeInfo.TypeIndex
			Else
				m_TypeIndex = 0
			End If
			m_TypeScope = m_Format.Scope
			m_Type = m_Format.Type
			m_TypeFileProgramId = m_Format.ProgramId

			' Initialize the configuration property names.
			ConfigurationProperties.CollectionLoader = New LonXmlEntityCollectionLoader(nvNode, "CPS/CP", GetType(AXConfigurationProperty))
		End Sub


		Private Sub ChangeSlotDisplayName()
			' When the server lacks the feature, the new name is kept locally only.
			If Not CType(ObjectServer, AXObjectServer).IsFeatureSupported(ServerFeature.NetworkVariableChangeName) Then
				' Feature not supported
				Exit Sub
			End If

			CType(ObjectServer, AXObjectServer).CommunicationLayer.RenameNetworkVariableSlot(Me, Name)
		End Sub

		Private Sub SendRawValueToServer()
			' Get the raw value.
			Dim buffer As Byte() = RootFieldNode.GetRawValueOfSize(Length)

			' Set the network variable's value.
			CType(ObjectServer, AXObjectServer).CommunicationLayer.SetNetworkVariableValue(Me, buffer)
		End Sub


		Protected Overrides Function GetRawValueFromServer() As Byte()
			Return CType(ObjectServer, AXObjectServer).CommunicationLayer.GetNetworkVariableValue(Me)
		End Function

#End Region

#Region "Format"

		Public Overrides Sub ChangeFormat(ByVal newFormat As TypeFormatInfo, ByVal permanent As Boolean)
			' AX can only keep compatible aliases as format. In addition, for AX aliases, the format is not nicely organized, since
			' all the configuration properties are of the same type.

			If newFormat IsNot Nothing AndAlso (newFormat.TypeRootNode Is Nothing OrElse
				newFormat.TypeRootNode.NodeInfo.Size <> Length) Then
				' Changing the standard format to this type isn't possible since it 
				' won't be the same length as the network variable.  Ignore everything.

				Exit Sub
			End If

			' Check if type or format information is available.
			If Not m_InformationRefreshed And m_IsChangeableType Then
				' Refreshing before the comparison makes it run against the server's current
				' format.
				RefreshNetworkVariableInformation()
			End If

			' Fields are reset only on an actual change. Inherited-type properties are still
			' updated and FormatChanged is always raised. A Nothing format makes the getter
			' rebuild the default SI format on next read.
			If Format <> newFormat Then

				m_Format = newFormat
				If m_Format IsNot Nothing Then
					m_FormatName = m_Format.FormatName
				Else
					m_FormatName = String.Empty
				End If

				' Reset all the fields.
				ResetRootField()
			End If

			' Change the format of the configuration properties if the type is inherited.
			For Each cp As IConfigurationProperty In ConfigurationProperties
				If (cp.TypeInherited) Then
					cp.ChangeFormat(newFormat, permanent)
				End If
			Next

			OnFormatChanged(EventArgs.Empty)
		End Sub

		Public Overrides Sub RefreshType()
			'	Reload the network variable information.
			RefreshNetworkVariableInformation()
		End Sub


		''' <summary>
		''' Refreshes the network variables basic information.
		''' This includes : selector, current network datatype, Changeable Type info and more.
		''' This should be executed only during initialization since the call is expensive.
		''' </summary>
		Public Sub RefreshNetworkVariableInformation()
			' Check if the type info is available.
			If ObjectServer Is Nothing Then
				Exit Sub
			End If

			' One server round trip, which is why the getters call this only once per instance.
			Dim varInfo As Protocol.NetworkVariableInfo = CType(ObjectServer, AXObjectServer).CommunicationLayer.GetNetworkVariableInfo(Me)


			' -1 marks that no earlier format existed, so the first refresh never resets the
			' format.
			Dim oldTypeIndex As Integer = -1
			If m_Format IsNot Nothing AndAlso m_Format.TypeRootNode IsNot Nothing Then
				oldTypeIndex = m_Format.TypeRootNode.NodeInfo.TypeIndex
			End If

			m_Selector = varInfo.Selector
			m_Type = varInfo.Type

			'Initialize the type index.
			m_TypeIndex = m_Type.TypeRootNode.NodeInfo.TypeIndex
			m_TypeScope = m_Type.Scope
			m_TypeFileProgramId = m_Type.ProgramId

			' Refreshed now !
			m_InformationRefreshed = True

			' The server now reports a different type than the current format was built for, so
			' that format is dropped.
			If oldTypeIndex <> -1 AndAlso oldTypeIndex <> m_TypeIndex Then
				ResetFormat()
			End If
		End Sub

		Public Overrides Sub ChangeType(ByVal newType As TypeFormatInfo, ByVal writeSIData As Boolean)
			' Set the new type
			If ObjectServer IsNot Nothing Then
				' The server is updated first; if that call throws, the local type is left as it
				' was. Without an object server only local state changes.
				CType(ObjectServer, AXObjectServer).CommunicationLayer.ChangeNetworkVariableType(Me, newType)
			End If

			m_TypeIndex = newType.TypeRootNode.NodeInfo.TypeIndex
			m_TypeScope = newType.Scope

			m_Type = newType.Clone()
			m_FormatName = newType.FullFormatName

			' m_Type must already be the new type here. ChangeFormat ignores formats whose size
			' differs from Length, and Length reads Type.
			ChangeFormat(newType.Clone(), False)
			Format.ChangeToDefaultSI()
			' Raise the type changed event
			OnTypeChanged(EventArgs.Empty)
		End Sub


#End Region

#Region "Save/Discard/Refresh"

		''' <summary>
		''' Saves the bit structure this instance to the parent.
		''' </summary>
		Public Overrides Sub Save(ByVal force As Boolean)
			' Check if we need to save the root node. Else bit structure root node may not be created.
			If RootFieldCreated Then
				' Sends only when changed unless forced, and marks the holder saved only after the
				' send returns. A root field never created means nothing was edited, so nothing is
				' sent.
				If force OrElse RootFieldNode.RawValueHolder.HasChanged() Then
					SendRawValueToServer()
					RootFieldNode.RawValueHolder.Save()
				End If
			End If

			' Configuration properties are saved whether or not the variable value was sent.
			For Each cp As ILonDataObject In ConfigurationProperties
				cp.Save()
			Next
		End Sub


#End Region

#Region "Links"

		Public Overrides Function GetHubList(allowDuplicateSubnetNodeId As Boolean) As NetworkVariableLinkCollection
			Return CType(ObjectServer, AXObjectServer).CommunicationLayer.GetNetworkVariableHubList(Me, allowDuplicateSubnetNodeId)
		End Function

		Public Overrides Function GetTargetList(allowDuplicateSubnetNodeId As Boolean) As NetworkVariableLinkCollection
			Return CType(ObjectServer, AXObjectServer).CommunicationLayer.GetNetworkVariableTargetList(Me, allowDuplicateSubnetNodeId)
		End Function

#End Region

#Region "Monitoring"

		Public Overrides Sub StartMonitoring()
			CType(ObjectServer, AXObjectServer).StartMonitoringVariable(Me)
		End Sub


		Public Overrides Sub StopMonitoring()
			CType(ObjectServer, AXObjectServer).StopMonitoringVariable(Me)
		End Sub

#End Region

		Public Overrides Sub ResetFormat()
			' Clears the explicit format, so Format rebuilds it from Type in default SI.
			ChangeFormat(Nothing)
		End Sub


		Public Overrides Sub Rename(ByVal name As String, ByVal force As Boolean)
			' Forcing resends the name to the server even when it is unchanged.
			If force Then
				InternalRename(name)
			Else
				If name <> Me.Name Then
					InternalRename(name)
				End If
			End If
		End Sub


		Private Sub InternalRename(name As String)

			' Checked before any state changes, so a rejected name leaves the variable untouched.
			If (name.IndexOfAny(DataObjectServer.GetInvalidNameChars) >= 0) Then
				Throw New ArgumentException("The network variable name contains invalid characters.")
			End If

			' The local name is set before the server call, so it stays changed if the server
			' rename throws.
			m_Name = name

			ChangeSlotDisplayName()
		End Sub

	End Class
End Namespace
