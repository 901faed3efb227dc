Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Network.Data

Namespace Shapes.Blocks.Bacnet

''' <summary>
''' Wireless module block whose ports are rebuilt from the bound module resource. Each wireless
''' input becomes a primary value output plus hidden status ports, named as the input name followed
''' by a suffix.
''' </summary>
<Serializable,
 SinglePlatformRequirement("Bacnet"),
 SinglePlatformRequirement("Template:WirelessSensor"),
 ContextualHelp(1809)> _
Public Class BacnetWirelessModule
    Inherits CollapsibleBlock
    Implements ISelfResourceManageable
    Implements ILimitedResource
    Implements IResourceDrivenContent

    ''' <summary>
    ''' These suffixes are used both to build port names and to parse them back in
    ''' GetInputIndexFromPortName and GetPortTypeFromPortName. Renaming one changes the port names
    ''' and the parsing together.
    ''' </summary>
    Private Const OutOfServicePortSuffix As String = "OutOfService"
	Private Const FaultPortSuffix As String = "Fault"
	Private Const ReliabilityPortSuffix As String = "Reliability"
	Private Const AlarmSetpointPortSuffix As String = "AlarmSetpoint"
	Private Const AlarmValuePortSuffix As String = "AlarmValue"
	Private Const InAlarmPortSuffix As String = "InAlarm"
	Private Const UpdatePortName As String = "WirelessUpdate"
	Private Const RSSIOutputPortName As String = "RSSI"

	''' <summary>
	''' Port state captured at detach so it can be reused on reattach. It is not serialized, so a
	''' saved and reloaded block has no backup.
	''' </summary>
	<NonSerialized()>
	Private m_BackupState As BlockState = Nothing

#Region "Shape"
	Public Overrides ReadOnly Property ProgrammaticName As String
		Get
			' Falls back to the resource type's display name when the block is outside a document
			' or not bound to a resource.
			If Document IsNot Nothing AndAlso IndexProperty.Resource IsNot Nothing Then
				Return DirectCast(IndexProperty.Resource, BacnetWirelessModuleResource).GetDefaultNameToDisplay()
			End If

			Return ResourceManager.GetResourceDisplayName(GetType(BacnetWirelessModuleResource))
		End Get
	End Property

	Protected Overrides Function InternalGetImage() As Image
		Return GetBlockImage("WirelessModule")
	End Function

	Public Overrides ReadOnly Property Category As BlockCategory
		Get
			Return BlockCategory.Wireless
		End Get
	End Property
#End Region

#Region "ILimitedResource"
    ' Must override the implicit implementation due to return type difference.
	Public Shadows ReadOnly Property IndexProperty As LimitedResourceProperty Implements ILimitedResource.IndexProperty
		Get
			Return DirectCast(Properties.Item("Index"), LimitedResourceProperty)
		End Get
	End Property

    ' Must override the implicit implementation due to Int32 cast.
    ' This cast cannot be made inside the IndexProperty directly because the core cannot reference the DataType enumeration.
	Public Shadows Property Index As Integer Implements ILimitedResource.Index
		Get
			Return CInt(IndexProperty.Value)
		End Get
		Set(ByVal Value As Integer)
			IndexProperty.Value = Value
		End Set
	End Property

	<Browsable(False)>
	Public ReadOnly Property ResourceType As System.Type Implements ILimitedResource.ResourceType
		Get
			Return GetType(BacnetWirelessModuleResource)
		End Get
	End Property
#End Region

#Region "ISelfResourceManageable"
	<NonSerialized()>
	Private m_ResourceManagementEnabled As Boolean = True

	Private Property ResourceManagementEnabled As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
		Get
			Return m_ResourceManagementEnabled
		End Get
		Set(ByVal value As Boolean)
			m_ResourceManagementEnabled = value
		End Set
	End Property
#End Region

#Region "Outputs"
	<Browsable(False)>
	Public ReadOnly Property RSSIOutput As OutputPort
		Get
			Return DirectCast(OutputPorts(RSSIOutputPortName), OutputPort)
		End Get
	End Property

	<Browsable(False)>
    Public ReadOnly Property ModeOutput As OutputPort
		Get
			Return DirectCast(OutputPorts("Mode"), OutputPort)
		End Get
	End Property
#End Region

#Region "Dynamic Port Addition"
	<Browsable(False)>
    Public ReadOnly Property UseDynamicPortCreation As Boolean Implements IDynamicIOBlock.UseDynamicPortCreation
		Get
			Return True
		End Get
	End Property
#End Region

	Public Sub New()

		Width = 120

	End Sub

	Protected Sub New(ByVal info As Runtime.Serialization.SerializationInfo, ByVal context As Runtime.Serialization.StreamingContext)

		MyBase.New(info, context)

	End Sub

#Region "Methods"
	''' <summary>
	''' Creates all the properties for this shape.
	''' </summary>
	''' <remarks></remarks>
	Protected Overrides Sub CreateProperties()

		Properties.Add(New LimitedResourceProperty("Index", GetType(BacnetWirelessModuleResource)))
		' Unlike BacnetGenericExtension, AutoAssign is off for this block.
		IndexProperty.AutoAssign = False
		IndexProperty.AllowCustomBlockCopy = True

	End Sub

	''' <summary>
	''' Clones a new instance of a wireless module block
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overrides Function Clone() As Shape
		Dim clonedModule = New BacnetWirelessModule()

		CopyShapeProperties(clonedModule)

		Return clonedModule
	End Function

	''' <summary>
	''' Unbind from the resource
	''' </summary>
	''' <param name="resource"></param>
	''' <remarks></remarks>
    Public Sub DeattachFromResource(ByVal resource As ConfigurableResource) Implements IResourceDrivenContent.DeattachFromResource
		'Store a backup ofthe current state to restore if the same resource gets attached again.
		m_BackupState = New BlockState(Me)

		' Ports are cleared after the snapshot, so the next UpdateContent finds both collections
		' empty and uses m_BackupState.
		InputPorts.Clear()
		OutputPorts.Clear()
		IndexProperty.ReleaseResource()
	End Sub

    Public Sub UpdateContent(ByVal resource As ConfigurableResource) Implements IResourceDrivenContent.UpdateContent
		If resource Is Nothing Then
            Return
        End If

        Dim blockState As BlockState
		' The backup is used only while both port collections are still empty, meaning nothing was
		' rebuilt since detach. Otherwise the current ports are snapshotted instead.
		If m_BackupState IsNot Nothing AndAlso InputPorts.Count = 0 AndAlso OutputPorts.Count = 0 Then
            blockState = m_BackupState
        Else
            blockState = New BlockState(Me)
        End If

        ' The backup is consumed once and cannot be applied to a later update.
        m_BackupState = Nothing

        'We clear the ports collection since we will re-create them all, including the standard ones.
        InputPorts.Clear()
        OutputPorts.Clear()

        'Put back the non-custom ports.

        For Each relationship As ResourceRelationship In resource.GetRelationsAsSource(GetType(BacnetWirelessInputResource))
			Dim wirelessInput = DirectCast(relationship.ToResource, BacnetWirelessInputResource)
			Dim sInputName As String
			' Every port for this input derives from its custom name. For example, "Temp" yields
			' "Temp", "TempOutOfService", "TempFault" and "TempReliability".
			sInputName = wirelessInput.CustomInputName.Value

			Dim outputPort As OutputPort
			outputPort = New OutputPort(Me, sInputName, PortType.Numeric)
			' Only the value port of each input is marked primary. The status ports stay hidden.
			outputPort.SetIsPrimary(True)
			OutputPorts.Add(outputPort)

			outputPort = New OutputPort(Me, String.Format("{0}{1}", sInputName, OutOfServicePortSuffix), PortType.Numeric)
			outputPort.Format = New BooleanFormat()
			outputPort.Visible = False
			OutputPorts.Add(outputPort)

			outputPort = New OutputPort(Me, String.Format("{0}{1}", sInputName, FaultPortSuffix), PortType.Numeric)
			outputPort.Format = New BooleanFormat()
			outputPort.Visible = False
			OutputPorts.Add(outputPort)

			outputPort = New OutputPort(Me, String.Format("{0}{1}", sInputName, ReliabilityPortSuffix), PortType.Numeric)
			outputPort.Format = CustomEnumerations.GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Reliability")
			outputPort.Visible = False
			OutputPorts.Add(outputPort)

			' Ports related to the Alarm calibration UI
			If resource.DevicePlatform.SupportsRequirement("Alarms") Then

				' Analog inputs get a hidden setpoint input and binary inputs get a hidden alarm
				' value input. Any other object type gets only the InAlarm output below.
				If wirelessInput.GetObjectType() = BacnetObjectType.Analog Then
					Dim inputSetPointPort = New InputPort(Me, String.Format("{0}{1}", sInputName, AlarmSetpointPortSuffix), PortType.Numeric)
					inputSetPointPort.Visible = False
					InputPorts.Add(inputSetPointPort)
				ElseIf wirelessInput.GetObjectType() = BacnetObjectType.Binary Then
					Dim inputValuePort As InputPort
					inputValuePort = New InputPort(Me, String.Format("{0}{1}", sInputName, AlarmValuePortSuffix), PortType.Numeric)
					inputValuePort.Visible = False
					InputPorts.Add(inputValuePort)
				End If

				outputPort = New OutputPort(Me, String.Format("{0}{1}", sInputName, InAlarmPortSuffix), PortType.Numeric)
				outputPort.Format = New BooleanFormat()
				outputPort.Visible = False
				OutputPorts.Add(outputPort)
			End If

		Next

		' Each input adds at least four outputs, so the Update port exists only when the resource
		' has at least one input.
		If OutputPorts.Count > 0 Then
			Dim outputPort As OutputPort
			outputPort = New OutputPort(Me, UpdatePortName, PortType.Numeric)
			outputPort.Format = New BooleanFormat()
			outputPort.Visible = False
			OutputPorts.Add(outputPort)
		End If

        ' RSSI is added even when the module has no inputs. Restore then runs last, so the saved
        ' state is applied on top of the rebuilt standard ports.
        Dim outputPortRSSI As New OutputPort(Me, RSSIOutputPortName, PortType.Numeric)
        outputPortRSSI.Format = New ConstantTextFormat("dBm")
        outputPortRSSI.Visible = False
        OutputPorts.Add(outputPortRSSI)

        'Put back the custom Input ports on the shape.
        blockState.Restore(Me)
    End Sub

#Region "Helpers for deployement purposes"

	''' <summary>
	''' Determines the input index where the supplied port name refers to. 
	''' </summary>
	''' <param name="portName">The name of the input to find the index of.</param>
	''' <returns></returns>
	Public Function GetInputIndexFromPortName(ByVal portName As String) As Integer

        'See shape_wirelessmodule.cpp : GetInputIndexFromPortName()
        'The .OutOfService, .Fault, .InAlarm, .Reliability extensions, if any, are matched at the end of the name to determine the input index.
        Dim suffixMatchIndex As Integer = -1

        ' Requires a bound resource. An exact input name match wins; otherwise "TempFault" is
        ' matched to input "Temp" plus a suffix, case-insensitively. The Update port matches on the
        ' first input and returns its index. Returns -1 when nothing matches or there are no inputs.
        For Each wirelessInputRes As ResourceRelationship In IndexProperty.Resource.GetRelationsAsSource(GetType(BacnetWirelessInputResource))
			Dim resWirelessInput = DirectCast(wirelessInputRes.ToResource, BacnetWirelessInputResource)
			If String.Equals(portName, UpdatePortName, StringComparison.InvariantCultureIgnoreCase) OrElse resWirelessInput.CustomInputName.Value.Equals(portName, StringComparison.InvariantCultureIgnoreCase) Then
                Return wirelessInputRes.ToResource.Index
            End If
            If suffixMatchIndex = -1 AndAlso IsSuffixedPortOfInput(portName, resWirelessInput.CustomInputName.Value) Then
                suffixMatchIndex = wirelessInputRes.ToResource.Index
            End If
        Next

        'Suffixed match, or -1 when not found.
        Return suffixMatchIndex

    End Function

    Private Function IsSuffixedPortOfInput(ByVal portName As String, ByVal inputName As String) As Boolean
        For Each suffix As String In {OutOfServicePortSuffix, FaultPortSuffix, ReliabilityPortSuffix, InAlarmPortSuffix, AlarmValuePortSuffix, AlarmSetpointPortSuffix}
            If String.Equals(portName, inputName & suffix, StringComparison.InvariantCultureIgnoreCase) Then
                Return True
            End If
        Next
        Return False
    End Function

    Public Function GetRSSIInputIndex() As Integer

        ' RSSI is reported against the first wireless input's index. The result is -1 when the
        ' module has no inputs, and a bound resource is required.
        Dim wirelessInputRelations = IndexProperty.Resource.GetRelationsAsSource(GetType(BacnetWirelessInputResource))

        If wirelessInputRelations.Count > 0 Then
            Return wirelessInputRelations.Item(0).ToResource.Index
        End If

        Return -1

    End Function

    Public Function GetPortTypeFromPortName(ByVal portName As String) As BacnetWirelessModulePortType

        'This truth omission simulates a Select/Case statement of a Switch statement.  It
        'allow us to keep the code simple and short.
        Const omitTruth As Boolean = True

        ' An input's own name is Standard first. Select Case True takes the first case that
        ' evaluates True, in listed order. Suffix tests look only at the end of the name and are
        ' case-sensitive, while Update and RSSI compare case-insensitively.
        If IsInputValuePortName(portName) Then
            Return BacnetWirelessModulePortType.Standard
        End If

        Select Case omitTruth
            Case portName.EndsWith(OutOfServicePortSuffix, StringComparison.Ordinal)
                Return BacnetWirelessModulePortType.OutOfService

            Case portName.EndsWith(FaultPortSuffix, StringComparison.Ordinal)
                Return BacnetWirelessModulePortType.Fault

            Case portName.EndsWith(ReliabilityPortSuffix, StringComparison.Ordinal)
                Return BacnetWirelessModulePortType.Reliability

            Case portName.EndsWith(InAlarmPortSuffix, StringComparison.Ordinal)
                Return BacnetWirelessModulePortType.InAlarm

			Case portName.EndsWith(AlarmValuePortSuffix, StringComparison.Ordinal)
				Return BacnetWirelessModulePortType.AlarmValue

			Case portName.EndsWith(AlarmSetpointPortSuffix, StringComparison.Ordinal)
                Return BacnetWirelessModulePortType.AlarmSetpoint

            Case String.Equals(portName, UpdatePortName, StringComparison.InvariantCultureIgnoreCase)
                Return BacnetWirelessModulePortType.Update

            Case String.Equals(portName, RSSIOutputPortName, StringComparison.InvariantCultureIgnoreCase)
                Return BacnetWirelessModulePortType.RSSI
        End Select

        ' Any other name, including an input's primary value port, is Standard.
        Return BacnetWirelessModulePortType.Standard

    End Function

    Private Function IsInputValuePortName(ByVal portName As String) As Boolean
        If IndexProperty.Resource Is Nothing Then
            Return False
        End If
        For Each relationship As ResourceRelationship In IndexProperty.Resource.GetRelationsAsSource(GetType(BacnetWirelessInputResource))
            If DirectCast(relationship.ToResource, BacnetWirelessInputResource).CustomInputName.Value.Equals(portName, StringComparison.InvariantCultureIgnoreCase) Then
                Return True
            End If
        Next
        Return False
    End Function
#End Region

#End Region

End Class

End Namespace
