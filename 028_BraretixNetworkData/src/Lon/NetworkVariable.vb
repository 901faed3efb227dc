' Represents a network variable on a device: its value lives in a lazily built root field tree
' that is refreshed from the server, and derived classes supply type, selector, monitoring and
' binding details. Reads through Value or RawValue refresh from the server once the root field
' exists, and writes update the root field and then call Save. Refresh, ResetRootField and
' CreateRootFieldNode keep the tree in step with the server and with type changes, raising
' ValueChanged. Binding methods turn network variables into device/index identifiers and forward
' them to the owning LonNetwork.
Imports System.Xml
Imports Braretix.Network.Data.Lon.Drf

Namespace Lon
Public MustInherit Class NetworkVariable
Inherits DataEntity
Implements IXmlTemplateLoadable
Implements INetworkVariable

	Private m_RootField As TreeNodeBase

	Protected Sub New(ByVal owner As RootEntity)
		MyBase.New(owner)
	End Sub

	Public Overridable Sub InitializeFromDeviceTemplate(ByVal nvNode As XmlNode) Implements IXmlTemplateLoadable.InitializeFromDeviceTemplate
	End Sub

	Public Overrides Function Display() As String
		Return Me.ProgrammaticName
	End Function


	Public MustOverride ReadOnly Property Direction As NetworkVariableDirection Implements INetworkVariable.Direction

	''' <summary>
	''' For unbound network variables returns False.
	''' </summary>
	Public Overridable ReadOnly Property IsBound As Boolean
		Get
			' True when Selector is at most 12287 and False above it, so a selector of 12288
			' reports unbound; derived classes may override this.
			Return Me.Selector <= 12287
		End Get
	End Property

	Protected MustOverride Function GetRawValueFromServer() As Byte()

	Public Overrides ReadOnly Property QueryPath() As String
		Get
			If Me.Owner Is Nothing Then
				Return String.Empty
			End If
			' Uses the same scheme as the network's QueryPath: the owner's path plus a
			' NetworkVariables segment, with leading slashes trimmed.
			Return (Me.Owner.QueryPath & "/NetworkVariables:ProgrammaticName=""" & Me.ProgrammaticName & """").TrimStart("/")
		End Get
	End Property

	Public Overrides Property Value As Object
		Get
			' A root field that already exists is refreshed from the server before its value is
			' returned, so repeated reads see current data; the setter writes into the root field
			' and then calls Save.
			If Me.m_RootField Is Nothing Then
				Return Me.RootFieldNode.Value
			Else
				Me.Refresh()
				Return Me.RootFieldNode.Value
			End If
		End Get
		Set(ByVal value As Object)
			Me.RootFieldNode.Value = value
			Me.Save()
		End Set
	End Property

	Public Overrides Property RawValue As Byte()
		Get
			If Me.m_RootField Is Nothing Then
				Return Me.RootFieldNode.RawValue
			Else
				Me.Refresh()
				Return Me.RootFieldNode.RawValue
			End If
		End Get
		Set(ByVal value As Byte())
			Me.RootFieldNode.RawValue = value
			Me.Save()
		End Set
	End Property

	''' <summary>
	''' Gets a boolean indicating whether this network variable is read-only or not.
	''' </summary>
	Public Overrides ReadOnly Property [ReadOnly] As Boolean
		Get
			' Output variables count as read-only; ResetRootField relies on this to skip restoring
			' old values.
			Return Me.Direction = NetworkVariableDirection.Output
		End Get
	End Property

	''' <summary>
	''' The root field is built on first access, so touching RootFieldNode can reach DrfManager;
	''' code that must not build it checks RootFieldCreated instead, as Cancel and CopyTo do.
	''' </summary>
	Public Overrides ReadOnly Property RootFieldNode As TreeNodeBase
		Get
			If Me.m_RootField Is Nothing Then
				Me.CreateRootFieldNode()
			End If
			Return Me.m_RootField
		End Get
	End Property

	Friend Overrides ReadOnly Property RootFieldCreated() As Boolean
		Get
			Return Me.m_RootField IsNot Nothing
		End Get
	End Property

	Public Overrides Sub ChangeMeasurementSystem(ByVal newSystem As MeasurementSystem)
		MyBase.ChangeMeasurementSystem(newSystem)

		For Each confProperty As ConfigurationProperty In Me.ConfigurationProperties
			confProperty.ChangeMeasurementSystem(newSystem)
		Next
	End Sub

	Protected Sub CreateRootFieldNode()
		' When DrfManager yields no tree for this variable, an UnknownTreeNode stands in so later
		' code always has a node; its raw holder is then sized to Length before
		' AfterRootFieldNodeCreated runs and listeners are notified.
		Me.m_RootField = DrfManager.GetTypeTreeRootNode(Me)
		If Me.m_RootField Is Nothing Then
			Me.m_RootField = New Drf.UnknownTreeNode(Nothing)
		End If
		Me.m_RootField.SetOwnerEntity(Me)
		Me.m_RootField.RawValueHolder.SetSize(Me.Length)
		Me.AfterRootFieldNodeCreated()
		Me.OnRootFieldNodeChanged(EventArgs.Empty)
	End Sub

	Protected Overridable Sub AfterRootFieldNodeCreated()
	End Sub

	Public ReadOnly Property NvTypeConfigurationProperty() As ConfigurationProperty
		Get
			Return CType(Me.GetEntityFromQuery("ConfigurationProperties:TypeIndex=" & CStr(254)), ConfigurationProperty)
		End Get
	End Property

	Public NotOverridable Overrides Sub Refresh()
		' rootFieldNotCreated is read before RootFieldNode is touched, because that getter creates
		' the node; a first-time build therefore always counts as a change below.
		Dim serverRawValue As Byte() = Me.GetRawValueFromServer()
		Dim rootFieldNotCreated As Boolean = Not Me.RootFieldCreated

		' An unknown node has no type layout, so it is resized to whatever the server returned;
		' for example, a 4-byte payload gives a 4-byte node.
		If TypeOf Me.m_RootField Is Drf.UnknownTreeNode Then
			CType(Me.m_RootField, UnknownTreeNode).SetSize(serverRawValue.Length)
		End If

		Me.RootFieldNode.InternalSetRawValue(serverRawValue, False, False)

		' The baseline is saved and ValueChanged raised only on a first build or when the raw
		' holder reports a change after the server bytes were set, so refreshing an unchanged
		' variable raises no event.
		If rootFieldNotCreated OrElse Me.RootFieldNode.RawValueHolder.HasChanged() Then
			Me.RootFieldNode.RawValueHolder.Save()
			Me.OnValueChanged(EventArgs.Empty)
		End If
	End Sub

	Public MustOverride ReadOnly Property IsChangeableType As Boolean

	Public MustOverride ReadOnly Property Type As TypeFormatInfo Implements INetworkVariable.Type

	Public MustOverride ReadOnly Property TypeIndex As Integer

    Public MustOverride ReadOnly Property Selector As Integer

	Public MustOverride ReadOnly Property Index As Integer Implements INetworkVariable.Index

	Public MustOverride ReadOnly Property IsNci As Boolean

	Public MustOverride ReadOnly Property ConfigurationPropertyName As String

	Public MustOverride Sub StartMonitoring()

	Public MustOverride Sub StopMonitoring()

	Public MustOverride Sub RefreshTypeFromServer()

	Private Sub NetworkVariable_RefreshType() Implements INetworkVariable.RefreshType
		RefreshTypeFromServer()
	End Sub

	Private Sub NetworkVariable_ChangeType(newType As TypeFormatInfo) Implements INetworkVariable.ChangeType
		ChangeType(newType, True)
	End Sub

	Private ReadOnly Property NetworkVariable_LonMarkObject As ILonMarkObject Implements INetworkVariable.LonMarkObject
		Get
			Return LonMarkObject
		End Get
	End Property

	Public Overridable Function CanChangeType() As Boolean
		' A type may change only when the type is changeable and the variable is unbound; with the
		' default IsBound, a selector of 100 blocks the change.
		Return Me.IsChangeableType AndAlso Not Me.IsBound
	End Function

	Public MustOverride Sub ChangeType(ByVal newType As TypeFormatInfo, ByVal writeSIData As Boolean) Implements INetworkVariable.ChangeType

	Public Overrides Sub Save()
		Me.Save(True)
	End Sub

	Public Overrides Sub Cancel()
		' Skips an unbuilt root field so that cancelling never forces its creation, then cancels
		' every configuration property.
		If Me.RootFieldCreated Then
			Me.RootFieldNode.Cancel()
		End If

		For Each confProperty As ConfigurationProperty In Me.ConfigurationProperties
			confProperty.Cancel()
		Next
	End Sub

	Public MustOverride ReadOnly Property ConfigurationProperties As GenericNetworkObjectCollection(Of ConfigurationProperty)

	Public Function GetHubList() As NetworkVariableLinkCollection
		Return Me.GetHubList(True)
	End Function
	Public MustOverride Function GetHubList(ByVal allowDuplicateSubnetNodeId As Boolean) As NetworkVariableLinkCollection Implements INetworkVariable.GetHubList

	Public Function GetTargetList() As NetworkVariableLinkCollection
		Return Me.GetTargetList(True)
	End Function
	Public MustOverride Function GetTargetList(ByVal allowDuplicateSubnetNodeId As Boolean) As NetworkVariableLinkCollection

	''' <summary>
	''' Each variable is identified by its Device and Index, with this one as the source and the
	''' argument as the destination; CType raises if Network is not a LonNetwork.
	''' </summary>
	Public Sub BindTo(ByVal networkVariable As NetworkVariable, ByVal bindingInfo As NetworkVariableBindingInfo)
		CType(Me.Network, LonNetwork).BindNetworkVariables(New NetworkVariableIdentifier(Me.Device, Me.Index), New NetworkVariableIdentifier(networkVariable.Device, networkVariable.Index), bindingInfo)
	End Sub

	Public Sub BindTo(ByVal networkVariables As List(Of NetworkVariable), ByVal bindingInfo As NetworkVariableBindingInfo)
		Dim nvIdentifiers As New List(Of NetworkVariableIdentifier)

		For Each nv As NetworkVariable In networkVariables
			nvIdentifiers.Add(New NetworkVariableIdentifier(nv.Device, nv.Index))
		Next

		CType(Me.Network, LonNetwork).BindNetworkVariables(New NetworkVariableIdentifier(Me.Device, Me.Index), nvIdentifiers, bindingInfo)
	End Sub

	Public Sub Unbind(ByVal networkVariable As NetworkVariable)
		CType(Me.Network, LonNetwork).UnbindNetworkVariables(New NetworkVariableIdentifier(Me.Device, Me.Index), New NetworkVariableIdentifier(networkVariable.Device, networkVariable.Index))
	End Sub

	Public Sub Unbind(ByVal networkVariables As List(Of NetworkVariable))
		Dim nvIdentifiers As New List(Of NetworkVariableIdentifier)

		For Each nv As NetworkVariable In networkVariables
			nvIdentifiers.Add(New NetworkVariableIdentifier(nv.Device, nv.Index))
		Next

		CType(Me.Network, LonNetwork).UnbindNetworkVariables(New NetworkVariableIdentifier(Me.Device, Me.Index), nvIdentifiers)
	End Sub

	''' <summary>
	''' Rebuilds the tree after this variable's layout changed while keeping edits. The old initial
	''' and current bytes go through GetRawValueOfSize with the new node size. The initial bytes are
	''' set first, and any pending edit is reapplied on top with a ValueChanged event. Nothing
	''' happens if the root field was never built, and read-only variables get a fresh tree without
	''' the old values.
	''' </summary>
	Protected Sub ResetRootField()
		If Me.m_RootField IsNot Nothing Then
			Dim oldRootField As TreeNodeBase = Me.m_RootField
			Me.CreateRootFieldNode()
			If Not Me.[ReadOnly] Then
				Dim oldInitialRawValue As Byte() = RawValueHolder.GetRawValueOfSize(oldRootField.RawValueHolder.InitialRawValue, Me.m_RootField.NodeInfo.Size)
				Dim oldRawValue As Byte() = RawValueHolder.GetRawValueOfSize(oldRootField.RawValueHolder.RawValue, Me.m_RootField.NodeInfo.Size)
				Dim hasChanged As Boolean = oldRootField.RawValueHolder.HasChanged

				' An empty array replaces a missing initial raw value, so InternalSetRawValue is
				' not passed Nothing here.
				If oldInitialRawValue Is Nothing Then
					oldInitialRawValue = New Byte(-1) {}
				End If

				Me.RootFieldNode.InternalSetRawValue(oldInitialRawValue, True, False)

				If hasChanged Then
					Me.RootFieldNode.InternalSetRawValue(oldRawValue, False, False)

					Me.OnValueChanged(EventArgs.Empty)
				End If
			End If
		End If
	End Sub

	Public Overrides Sub CopyTo(ByVal entity As DataEntity, ByVal options As DataEntityCopyOptions)
		Dim destinationNv As NetworkVariable = TryCast(entity, NetworkVariable)

		If destinationNv Is Nothing Then
			Return
		End If

		' Type and format are changed before limits are cleared and the value is copied, so the
		' copied value goes into the destination's new layout.
		If (options And DataEntityCopyOptions.ChangeType) = DataEntityCopyOptions.ChangeType Then
			destinationNv.ChangeType(Me.Type, True)
		End If

		' ChangeFormat wins over ChangeFormatPermanent when both flags are set; the first passes
		' False as the second argument and the second passes True.
		If (options And DataEntityCopyOptions.ChangeFormat) = DataEntityCopyOptions.ChangeFormat Then
			destinationNv.ChangeFormat(Me.Format, False)
		ElseIf (options And DataEntityCopyOptions.ChangeFormatPermanent) = DataEntityCopyOptions.ChangeFormatPermanent Then
			destinationNv.ChangeFormat(Me.Format, True)
		End If

		If (options And DataEntityCopyOptions.ResetCustomLimits) = DataEntityCopyOptions.ResetCustomLimits AndAlso destinationNv.RootFieldCreated Then
			destinationNv.RootFieldNode.ClearCustomLimits(True)
		End If

		' CopyValue takes precedence over CopyRawValue. With RefreshSourceValueBefore, the source
		' is read through Value or RawValue, which refresh an already built root field; otherwise
		' the cached root field is read. With SaveAfter, the destination is written through its
		' property, which calls Save; otherwise only its root field changes. For example,
		' CopyValue Or SaveAfter copies the source's cached value and saves the destination.
		If (options And DataEntityCopyOptions.CopyValue) = DataEntityCopyOptions.CopyValue Then
			'Copy Value
			Dim sourceValue As Object

			If (options And DataEntityCopyOptions.RefreshSourceValueBefore) = DataEntityCopyOptions.RefreshSourceValueBefore Then
				sourceValue = Me.Value
			Else
				sourceValue = Me.RootFieldNode.Value
			End If

			If (options And DataEntityCopyOptions.SaveAfter) = DataEntityCopyOptions.SaveAfter Then
				destinationNv.Value = sourceValue
			Else
				destinationNv.RootFieldNode.Value = sourceValue
			End If
		ElseIf (options And DataEntityCopyOptions.CopyRawValue) = DataEntityCopyOptions.CopyRawValue Then
			'Copy RawValue
			Dim sourceRawValue As Byte()

			If (options And DataEntityCopyOptions.RefreshSourceValueBefore) = DataEntityCopyOptions.RefreshSourceValueBefore Then
				sourceRawValue = Me.RawValue
			Else
				sourceRawValue = Me.RootFieldNode.RawValue
			End If

			If (options And DataEntityCopyOptions.SaveAfter) = DataEntityCopyOptions.SaveAfter Then
				destinationNv.RawValue = sourceRawValue
			Else
				destinationNv.RootFieldNode.RawValue = sourceRawValue
			End If
		End If
	End Sub

	Public Overrides Function IsValueChanged() As Boolean
		' A variable whose root field was never built reports no change without looking at its
		' configuration properties; otherwise a pending root field edit or any changed
		' configuration property counts as a change.
		If Me.m_RootField Is Nothing Then
			Return False
		End If

		If Me.RootFieldNode.RawValueHolder.HasChanged Then
			Return True
		End If

		For Each configProperty As ConfigurationProperty In Me.ConfigurationProperties
			If configProperty.IsValueChanged Then
				Return True
			End If
		Next

		Return False
	End Function


	''' <summary>
	''' Occurs when the type of the network variable is changed.
	''' </summary>
	Public Event TypeChanged(ByVal sender As Object, ByVal e As EventArgs)

	''' <summary>
	''' Occurs when the format of the network variable is changed.
	''' </summary>
	Public Event FormatChanged(ByVal sender As Object, ByVal e As EventArgs)

	Protected Overridable Sub OnTypeChanged(ByVal e As EventArgs)
		' Uses the same marshalling as the network's open/close events, but also raises the event
		' directly when there is no object server.
		If Me.ObjectServer IsNot Nothing AndAlso Me.ObjectServer.Synchronizer IsNot Nothing AndAlso Me.ObjectServer.Synchronizer.InvokeRequired Then
			Me.ObjectServer.Synchronizer.Invoke(New EventHandlerCallback(AddressOf Me.OnTypeChanged), New Object() {e})
		Else
			RaiseEvent TypeChanged(Me, e)
		End If
	End Sub

	Protected Overridable Sub OnFormatChanged(ByVal e As EventArgs)
		If Me.ObjectServer IsNot Nothing AndAlso Me.ObjectServer.Synchronizer IsNot Nothing AndAlso Me.ObjectServer.Synchronizer.InvokeRequired Then
			Me.ObjectServer.Synchronizer.Invoke(New EventHandlerCallback(AddressOf Me.OnFormatChanged), New Object() {e})
		Else
			RaiseEvent FormatChanged(Me, e)
		End If
	End Sub

	Public Sub Rename(ByVal name As String) Implements INetworkVariable.Rename
		Me.Rename(name, False)
	End Sub

	Public MustOverride Sub Rename(ByVal name As String, ByVal force As Boolean) Implements INetworkVariable.Rename

	''' <summary>
	''' Resets this entity's configuration properties to default value.
	''' </summary>
	Public Overridable Sub ResetConfigurationPropertiesToDefaultValue()
		For Each confProperty As ConfigurationProperty In Me.ConfigurationProperties
			confProperty.ResetToDefaultValue()
		Next
	End Sub

End Class
End Namespace
