Imports System.Drawing
Imports Braretix.Shared.ComponentModel
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Gpl.Model.Validation
Imports Braretix.Gpl.Model.CustomEnumerations
Imports TypeDescriptor = Braretix.Shared.ComponentModel.TypeDescriptor
Imports NLog
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Units

Namespace Shapes.Blocks.ShortStack

    ''' <summary>
    ''' Wireless sensor link block
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()> <SinglePlatformRequirement("ShortStack"), SinglePlatformRequirement("Template:WirelessSensor"), ContextualHelp(610)> _
    Public Class ShortStackWirelessModule
        Inherits CollapsibleBlock
        Implements ISelfResourceManageable, ILimitedResource, IResourceDrivenContent

        ' The port name suffix for the out of service enable
        Private Const OutOfServicePortSuffix As String = "OutOfService"

        ' The port name suffix for the fault enable
        Private Const FaultPortSuffix As String = "Fault"

        ' The port name suffix for the reliability enable
        Private Const ReliabilityPortSuffix As String = "Reliability"

        ' The name of the update port
        Private Const UpdatePortName As String = "WirelessUpdate"

        ' The name of the RSSI port
        Private Const RSSIOutputPortName As String = "RSSI"

        ''' <summary>
        ''' The resource management enabled flag
        ''' </summary>
        ''' <remarks></remarks>
        <NonSerialized()> Private m_ResourceManagementEnabled As Boolean = True

        ''' <summary>
        ''' The list of output ports backed up
        ''' </summary>
        ''' <remarks></remarks>
        <NonSerialized()> _
        Private m_BackupOutputPorts As List(Of IPort) = New List(Of IPort)()

        ''' <summary>
        ''' The list of output links backed up
        ''' </summary>
        ''' <remarks></remarks>
        <NonSerialized()> _
        Private m_BackupOutputLinks As List(Of Link) = New List(Of Link)()

        ''' <summary>
        ''' The default index to use when cloning this shape
        ''' </summary>
        ''' <remarks></remarks>
        <NonSerialized()> _
        Private m_BackupResourceIndex As Integer

        ''' <summary>
        ''' The backup state
        ''' </summary>
        ''' <remarks></remarks>
        <NonSerialized()> _
        Private m_BackupState As BlockState = Nothing

        ''' <summary>
        ''' Gets the programmatic name of the block
        ''' </summary>
        ''' <remarks></remarks>
        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                ' Outside a document, or before a resource is assigned, the name falls back to the
                ' resource type's display name. The CType below throws if the resource is of
                ' another type.
                If Me.Document IsNot Nothing AndAlso Me.IndexProperty.Resource IsNot Nothing Then
                    Return CType(Me.IndexProperty.Resource, ShortStackWirelessModuleResource).GetDefaultNameToDisplay()
                Else
                    Return ResourceManager.GetResourceDisplayName(GetType(ShortStackWirelessModuleResource))
                End If
            End Get
        End Property

        ''' <summary>
        ''' Gets the shape image
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Overrides Function InternalGetImage() As System.Drawing.Image
            Return Block.GetBlockImage("WirelessModule")
        End Function

        ''' <summary>
        ''' Gets the category of this block
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                Return BlockCategory.Wireless
            End Get
        End Property

        ''' <summary>
        ''' Gets the Index property
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property IndexProperty() As LimitedResourceProperty Implements ILimitedResource.IndexProperty
            Get
                ' TryCast yields Nothing if "Index" is not a LimitedResourceProperty, and every
                ' caller dereferences the result.
                Return TryCast(Me.Properties("Index"), LimitedResourceProperty)
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the resource index
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public Property Index() As Integer Implements ILimitedResource.Index
            Get
                Return CInt(Me.IndexProperty.Value)
            End Get
            Set(ByVal Value As Integer)
                Me.IndexProperty.Value = Value
            End Set
        End Property

        ''' <summary>
        ''' Gets the resource type
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property ResourceType() As Type Implements ILimitedResource.ResourceType
            Get
                Return GetType(ShortStackWirelessModuleResource)
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets whether or not this object uses resource-driven content
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Private Property ResourceManagementEnabled() As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
            Get
                Return Me.m_ResourceManagementEnabled
            End Get
            Set(ByVal Value As Boolean)
                Me.m_ResourceManagementEnabled = Value
            End Set
        End Property

        ''' <summary>
        ''' Gets the RSSI output
        ''' </summary>
        ''' <remarks></remarks>
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property RSSIOutput() As OutputPort
            Get
                Return CType(Me.OutputPorts(RSSIOutputPortName), OutputPort)
            End Get
        End Property

        ''' <summary>
        ''' Gets the mode output
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property ModeOutput() As OutputPort
            Get
                Return CType(Me.OutputPorts("Mode"), OutputPort)
            End Get
        End Property

        ''' <summary>
        ''' Ports are not fixed at construction. UpdateContent rebuilds them from the resource's
        ''' inputs.
        ''' </summary>
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property UseDynamicPortCreation() As Boolean Implements IDynamicIOBlock.UseDynamicPortCreation
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Blank constructor
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New()
            ' No ports are created here. The block has none until UpdateContent runs with a
            ' resource.
            Me.Width = 120

        End Sub

        ''' <summary>
        ''' Deserialization Constructor
        ''' </summary>
        ''' <param name="info"></param>
        ''' <param name="context"></param>
        ''' <remarks></remarks>
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)

        End Sub

        ''' <summary>
        ''' Creates the shape properties
        ''' </summary>
        ''' <remarks></remarks>
        Protected Overrides Sub CreateProperties()
            MyBase.CreateProperties()

            Me.Properties.Add(New LimitedResourceProperty("Index", GetType(ShortStackWirelessModuleResource)))
            Me.IndexProperty.AutoAssign = False
            Me.IndexProperty.AllowCustomBlockCopy = True

        End Sub

        ''' <summary>
        ''' Clone the block
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function Clone() As Shape
            ' Only shape properties are copied. The new block gets its ports when its content is
            ' next updated from a resource.
            Dim _shape As New ShortStackWirelessModule()
            Me.CopyShapeProperties(_shape)
            Return _shape

        End Function

        ''' <summary>
        ''' Deattaches the block from its resource
        ''' </summary>
        ''' <param name="resource">the backup resource</param>
        ''' <remarks></remarks>
        Public Sub DeattachFromResource(ByVal resource As ConfigurableResource) Implements IResourceDrivenContent.DeattachFromResource
            ' The snapshot has to be taken before the ports are cleared. Afterwards there would be
            ' nothing left for UpdateContent to restore when the block is attached again.
            Me.m_BackupState = New BlockState(Me)
            Me.InputPorts.Clear()
            Me.OutputPorts.Clear()
            Me.IndexProperty.ReleaseResource()

        End Sub

        ''' <summary>
        ''' Updates port information from resource configuration
        ''' </summary>
        ''' <param name="resource"></param>
        ''' <remarks></remarks>
        Public Sub UpdateContent(ByVal resource As ConfigurableResource) Implements IResourceDrivenContent.UpdateContent
            ' Make sure there is a resource
            If resource Is Nothing Then Return

            ' Restore the state if it's there
            Dim _state As BlockState
            ' A saved state is used only while both port collections are still empty, which is
            ' what DeattachFromResource leaves behind. Once ports exist again, the backup is
            ' ignored and the live ports are snapshotted instead, so current links are not
            ' replaced by an older copy.
            If Me.m_BackupState IsNot Nothing AndAlso Me.InputPorts.Count = 0 AndAlso Me.OutputPorts.Count = 0 Then
                _state = Me.m_BackupState
            Else
                _state = New BlockState(Me)
            End If
            ' The backup is dropped whichever branch ran, so a later update never reapplies it.
            Me.m_BackupState = Nothing

            ' Clear the ports
            Me.OutputPorts.Clear()

            ' Create the output ports
            For Each _rel As ResourceRelationship In resource.GetRelationsAsSource(GetType(ShortStackWirelessInputResource))

                ' Get the input name
                Dim inputName As String = CType(_rel.ToResource, ShortStackWirelessInputResource).CustomInputName.Value

                ' Create the output object
                Dim _output As New OutputPort(Me, inputName, PortType.Numeric)
                ' The sensor value is the primary output. The three status outputs that follow are
                ' hidden, and each is named by appending a suffix to the input name.
                _output.SetIsPrimary(True)
                Me.OutputPorts.Add(_output)

                ' Create the Out of Service port
                _output = New OutputPort(Me, String.Format("{0}{1}", inputName, OutOfServicePortSuffix), PortType.Numeric)
                _output.Format = New BooleanFormat()
                _output.Visible = False
                Me.OutputPorts.Add(_output)

                ' Create the Fault port
                _output = New OutputPort(Me, String.Format("{0}{1}", inputName, FaultPortSuffix), PortType.Numeric)
                _output.Format = New BooleanFormat()
                _output.Visible = False
                Me.OutputPorts.Add(_output)

                ' Create the Reliability port
                _output = New OutputPort(Me, String.Format("{0}{1}", inputName, ReliabilityPortSuffix), PortType.Numeric)
                _output.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("ShortStack.Standard.Reliability")
                _output.Visible = False
                Me.OutputPorts.Add(_output)
            Next

            ' If there is an output port, add an "Update" port
            If Me.OutputPorts.Count > 0 Then
                ' Each configured input yields four outputs, and the update and RSSI ports are
                ' added once. Example: inputs "Temp" and "Humidity" give Temp, TempOutOfService,
                ' TempFault and TempReliability, the same four for Humidity, then WirelessUpdate
                ' and RSSI, 10 ports in all. With no inputs the update port is skipped and only
                ' RSSI remains.
                Dim _wirelessUpdate As New OutputPort(Me, UpdatePortName, PortType.Numeric)
                _wirelessUpdate.Format = New BooleanFormat()
                _wirelessUpdate.Visible = False
                Me.OutputPorts.Add(_wirelessUpdate)
            End If

            ' Create the RSSI output port
            Dim _rssiOutput As New OutputPort(Me, RSSIOutputPortName, PortType.Numeric)
            ' RSSI is created even when the resource has no inputs. Its format attaches the
            ' constant text dBm to the value.
            _rssiOutput.Format = New ConstantTextFormat("dBm")
            _rssiOutput.Visible = False
            ' This is the last port added. The saved state is restored right after it, so the
            ' state is applied to the complete port set.
            Me.OutputPorts.Add(_rssiOutput)

            ' Restore the state
            _state.Restore(Me)

        End Sub

        ''' <summary>
        ''' Return the port's input index based on the resource relation
        ''' </summary>
        ''' <param name="portName"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetInputIndexFromPortName(ByVal portName As String) As Integer
            ' An exact input name wins; otherwise a suffix is matched at the end of the name only.
            ' Example: "TempReliability" matches the input whose CustomInputName is Temp.
            Dim suffixMatchIndex As Integer = -1

            ' Requires an attached resource. With IndexProperty.Resource set to Nothing, this call
            ' throws.
            For Each _rel As ResourceRelationship In Me.IndexProperty.Resource.GetRelationsAsSource(GetType(ShortStackWirelessInputResource))
                Dim _rssiRes As ShortStackWirelessInputResource = CType(_rel.ToResource, ShortStackWirelessInputResource)

                ' The update port is not tied to one input, so it matches on the first relation
                ' and yields the first input's index. That is the same value GetRSSIInputIndex
                ' returns. Names are compared ignoring case.
                If String.Equals(portName, UpdatePortName, StringComparison.InvariantCultureIgnoreCase) OrElse _rssiRes.CustomInputName.Value.Equals(portName, StringComparison.InvariantCultureIgnoreCase) Then
                    Return _rel.ToResource.Index
                End If
                If suffixMatchIndex = -1 AndAlso IsSuffixedPortOfInput(portName, _rssiRes.CustomInputName.Value) Then
                    suffixMatchIndex = _rel.ToResource.Index
                End If
            Next

            ' -1 when no input name matches, and when the resource has no inputs at all.
            ' "RSSI" ends here too, unless an input carries that name.
            Return suffixMatchIndex

        End Function

        ''' <summary>
        ''' Gets the index of the RSSI input
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetRSSIInputIndex() As Integer
            ' Requires an attached resource, as in GetInputIndexFromPortName. The first input's
            ' index stands for the module's RSSI.
            Dim _relations As List(Of ResourceRelationship) = Me.IndexProperty.Resource.GetRelationsAsSource(GetType(ShortStackWirelessInputResource))

            ' Example: with inputs at indexes 3 and 5 in relation order, this returns 3. With no
            ' inputs it returns -1.
            If _relations.Count > 0 Then
                Return _relations(0).ToResource.Index
            Else
                Return -1
            End If

        End Function

        ''' <summary>
        ''' Gets the port type from name
        ''' </summary>
        ''' <param name="portName"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetPortTypeFromPortName(ByVal portName As String) As ShortStackWirelessModulePortType
            ' An input's own name is Standard first. Then checks run in this order and the first hit
            ' wins. The suffix tests look case-sensitively at the end of the name only, while Update
            ' and RSSI must match the whole name ignoring case. Example: "TempFault" gives Fault,
            ' "rssi" gives RSSI, and "Temp" falls through to Standard.
            If IsInputValuePortName(portName) Then
                Return ShortStackWirelessModulePortType.Standard
            ElseIf portName.EndsWith(OutOfServicePortSuffix, StringComparison.Ordinal) Then
                Return ShortStackWirelessModulePortType.OutOfService
            ElseIf portName.EndsWith(FaultPortSuffix, StringComparison.Ordinal) Then
                Return ShortStackWirelessModulePortType.Fault
            ElseIf portName.EndsWith(ReliabilityPortSuffix, StringComparison.Ordinal) Then
                Return ShortStackWirelessModulePortType.Reliability
            ElseIf String.Equals(portName, UpdatePortName, StringComparison.InvariantCultureIgnoreCase) Then
                Return ShortStackWirelessModulePortType.Update
            ElseIf String.Equals(portName, RSSIOutputPortName, StringComparison.InvariantCultureIgnoreCase) Then
                Return ShortStackWirelessModulePortType.RSSI
            End If

            Return ShortStackWirelessModulePortType.Standard

        End Function

        Private Function IsSuffixedPortOfInput(ByVal portName As String, ByVal inputName As String) As Boolean
            For Each suffix As String In {OutOfServicePortSuffix, FaultPortSuffix, ReliabilityPortSuffix}
                If String.Equals(portName, inputName & suffix, StringComparison.InvariantCultureIgnoreCase) Then
                    Return True
                End If
            Next
            Return False
        End Function

        Private Function IsInputValuePortName(ByVal portName As String) As Boolean
            If Me.IndexProperty.Resource Is Nothing Then
                Return False
            End If
            For Each _rel As ResourceRelationship In Me.IndexProperty.Resource.GetRelationsAsSource(GetType(ShortStackWirelessInputResource))
                If CType(_rel.ToResource, ShortStackWirelessInputResource).CustomInputName.Value.Equals(portName, StringComparison.InvariantCultureIgnoreCase) Then
                    Return True
                End If
            Next
            Return False
        End Function

    End Class

    ''' <summary>
    ''' Shortstack analog constant
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()> _
    <SinglePlatformRequirement("ShortStack")> _
    <ContextualHelp(811)> _
    Public Class ShortStackSetpointConstant
        Inherits CollapsibleBlock
        Implements ISelfResourceManageable, IMeasurementConvertible

        ''' <summary>
        ''' The resource management enabled flag
        ''' </summary>
        ''' <remarks></remarks>
        <NonSerialized()> Private m_ResourceManagementEnabled As Boolean

#Region "Constructors"
        ''' <summary>
        ''' Blank Constructor
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New()
            ' The field is NonSerialized, so a deserialized block would start with False. Both
            ' constructors therefore set it to True.
            Me.m_ResourceManagementEnabled = True

            'Create the input and output ports
            Me.CreatePorts()

            'set the width of the block
            Me.Width = 156

        End Sub

        ''' <summary>
        ''' Deserialization Constructor
        ''' </summary>
        ''' <param name="info"></param>
        ''' <param name="context"></param>
        ''' <remarks></remarks>
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)

            ' The deserialization constructor does not pass through the blank one, so ports are
            ' created here as well.
            Me.m_ResourceManagementEnabled = True

            'Create the input and output ports
            Me.CreatePorts()

        End Sub

        ''' <summary>
        ''' Creates the properties
        ''' </summary>
        ''' <remarks></remarks>
        Protected Overrides Sub CreateProperties()
            Me.Properties.Add(New LimitedResourceProperty("Index", GetType(ShortStackSetpointConstantResource)))

            MyBase.CreateProperties()

        End Sub

        ''' <summary>
        ''' Create the input and output ports
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub CreatePorts()
            Me.InputPorts.Add(New InputPort(Me, "OccupiedCool", PortType.Numeric))
            Me.InputPorts.Add(New InputPort(Me, "StandbyCool", PortType.Numeric))
            Me.InputPorts.Add(New InputPort(Me, "UnoccupiedCool", PortType.Numeric))


            Me.InputPorts.Add(New InputPort(Me, "OccupiedHeat", PortType.Numeric))
            Me.InputPorts.Add(New InputPort(Me, "StandbyHeat", PortType.Numeric))
            Me.InputPorts.Add(New InputPort(Me, "UnoccupiedHeat", PortType.Numeric))

            Me.OutputPorts.Add(New OutputPort(Me, "OccupiedCool", PortType.Numeric))
            Me.OutputPorts.Add(New OutputPort(Me, "StandbyCool", PortType.Numeric))
            Me.OutputPorts.Add(New OutputPort(Me, "UnoccupiedCool", PortType.Numeric))

            Me.OutputPorts.Add(New OutputPort(Me, "OccupiedHeat", PortType.Numeric))
            Me.OutputPorts.Add(New OutputPort(Me, "StandbyHeat", PortType.Numeric))
            Me.OutputPorts.Add(New OutputPort(Me, "UnoccupiedHeat", PortType.Numeric))

            'Ensure that the input ports unit conversion information is always in this format
            Me.InputPorts.Item("OccupiedCool").Configuration.UnitConversion = New PortUnitConversionInfo(EngineeringUnits.DegreesCelsius, EngineeringUnits.DegreesCelsius, True, False)
            Me.InputPorts.Item("StandbyCool").Configuration.UnitConversion = New PortUnitConversionInfo(EngineeringUnits.DegreesCelsius, EngineeringUnits.DegreesCelsius, True, False)
            Me.InputPorts.Item("UnoccupiedCool").Configuration.UnitConversion = New PortUnitConversionInfo(EngineeringUnits.DegreesCelsius, EngineeringUnits.DegreesCelsius, True, False)

            Me.InputPorts.Item("OccupiedHeat").Configuration.UnitConversion = New PortUnitConversionInfo(EngineeringUnits.DegreesCelsius, EngineeringUnits.DegreesCelsius, True, False)
            Me.InputPorts.Item("StandbyHeat").Configuration.UnitConversion = New PortUnitConversionInfo(EngineeringUnits.DegreesCelsius, EngineeringUnits.DegreesCelsius, True, False)
            Me.InputPorts.Item("UnoccupiedHeat").Configuration.UnitConversion = New PortUnitConversionInfo(EngineeringUnits.DegreesCelsius, EngineeringUnits.DegreesCelsius, True, False)

            'Ensure that the output ports unit conversion information is always in this format
            Me.OutputPorts.Item("OccupiedCool").Configuration.UnitConversion = New PortUnitConversionInfo(EngineeringUnits.DegreesCelsius, EngineeringUnits.DegreesCelsius, False, True)
            Me.OutputPorts.Item("StandbyCool").Configuration.UnitConversion = New PortUnitConversionInfo(EngineeringUnits.DegreesCelsius, EngineeringUnits.DegreesCelsius, False, True)
            Me.OutputPorts.Item("UnoccupiedCool").Configuration.UnitConversion = New PortUnitConversionInfo(EngineeringUnits.DegreesCelsius, EngineeringUnits.DegreesCelsius, False, True)

            Me.OutputPorts.Item("OccupiedHeat").Configuration.UnitConversion = New PortUnitConversionInfo(EngineeringUnits.DegreesCelsius, EngineeringUnits.DegreesCelsius, False, True)
            Me.OutputPorts.Item("StandbyHeat").Configuration.UnitConversion = New PortUnitConversionInfo(EngineeringUnits.DegreesCelsius, EngineeringUnits.DegreesCelsius, False, True)
            Me.OutputPorts.Item("UnoccupiedHeat").Configuration.UnitConversion = New PortUnitConversionInfo(EngineeringUnits.DegreesCelsius, EngineeringUnits.DegreesCelsius, False, True)

            ' Hides input ports because they are not visible by the user
            For Each _input As InputPort In Me.InputPorts
                _input.Visible = False
            Next
        End Sub
#End Region

        ''' <summary>
        ''' Clones the block
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function Clone() As Shape
            Dim _shape As New ShortStackSetpointConstant()
            Me.CopyShapeProperties(_shape)
            Return _shape

        End Function

        ''' <summary>
        ''' Gets the programmatic name of the block
        ''' </summary>
        ''' <remarks></remarks>
        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                Return ResourceManager.GetResourceDisplayName(GetType(ShortStackSetpointConstantResource))
            End Get
        End Property

        ''' <summary>
        ''' Gets the image
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Overrides Function InternalGetImage() As System.Drawing.Image
            Return Block.GetBlockImage("GlobalConstantSetpoint")
        End Function

        ''' <summary>
        ''' Gets the category of this block
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                Return BlockCategory.Constant
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the resource index
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        <System.ComponentModel.Browsable(False)> _
        Public Property Index() As Integer
            Get
                Return CInt(Me.IndexProperty.Value)
            End Get
            Set(ByVal Value As Integer)
                Me.IndexProperty.Value = Value
            End Set
        End Property

        ''' <summary>
        ''' Gets the Index property
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property IndexProperty() As LimitedResourceProperty
            Get
                Return CType(Me.Properties("Index"), LimitedResourceProperty)
            End Get
        End Property

        ''' <summary>
        ''' Gets the resource type
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property ResourceType() As Type
            Get
                Return GetType(ShortStackSetpointConstantResource)
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets whether or not this object uses resource-driven content
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Private Property ResourceManagementEnabled() As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
            Get
                Return Me.m_ResourceManagementEnabled
            End Get
            Set(ByVal Value As Boolean)
                Me.m_ResourceManagementEnabled = Value
            End Set
        End Property

        ''' <summary>
        ''' DynamicBrowsableAttribute names CanDisplayControllerSpecific as a string, so renaming
        ''' that method breaks the link without a compile error.
        ''' </summary>
        <DCDescription("Whether the current object value is controller specific. Controller specific values are managed independently when synchronizing."), _
         System.ComponentModel.DefaultValue(False), _
         DynamicBrowsableAttribute("CanDisplayControllerSpecific"), _
         DCCategory("General_CategoryAttribute_Design")> _
        Public Property ControllerSpecific() As Boolean
            Get
                ' Without a resource the getter reports False and the setter does nothing. The
                ' value therefore cannot be set before a resource is assigned.
                Dim _myResource As ShortStackSetpointConstantResource = CType(Me.IndexProperty.Resource, ShortStackSetpointConstantResource)
                If _myResource Is Nothing Then Return False
                Return _myResource.ControllerSpecific.Value
            End Get
            Set(ByVal value As Boolean)
                'Update the resource
                Dim _resource As ShortStackSetpointConstantResource = CType(Me.IndexProperty.Resource, ShortStackSetpointConstantResource)
                If _resource IsNot Nothing Then
                    _resource.ControllerSpecific.Value = value
                    ' Save follows every assignment. The block itself keeps no copy of the flag.
                    _resource.ControllerSpecific.Save()
                End If
            End Set
        End Property


#Region "Input Ports"
        'OccupiedCool
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property OccupiedCoolInput() As InputPort
            Get
                Return CType(Me.InputPorts("OccupiedCool"), InputPort)
            End Get
        End Property

        'StandbyCool
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property StandbyCoolInput() As InputPort
            Get
                Return CType(Me.InputPorts("StandbyCool"), InputPort)
            End Get
        End Property

        'UnoccupiedCool
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property UnoccupiedCoolInput() As InputPort
            Get
                Return CType(Me.InputPorts("UnoccupiedCool"), InputPort)
            End Get
        End Property

        'OccupiedHeat
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property OccupiedHeatInput() As InputPort
            Get
                Return CType(Me.InputPorts("OccupiedHeat"), InputPort)
            End Get
        End Property

        'StandbyHeat
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property StandbyHeatInput() As InputPort
            Get
                Return CType(Me.InputPorts("StandbyHeat"), InputPort)
            End Get
        End Property

        'UnoccupiedHeat
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property UnoccupiedHeatInput() As InputPort
            Get
                Return CType(Me.InputPorts("UnoccupiedHeat"), InputPort)
            End Get
        End Property

#End Region

#Region "Output Port"
        'OccupiedCool
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property OccupiedCoolOutput() As OutputPort
            Get
                Return CType(Me.OutputPorts("OccupiedCool"), OutputPort)
            End Get
        End Property

        'StandbyCool
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property StandbyCoolOutput() As OutputPort
            Get
                Return CType(Me.OutputPorts("StandbyCool"), OutputPort)
            End Get
        End Property

        'UnoccupiedCool
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property UnoccupiedCoolOutput() As OutputPort
            Get
                Return CType(Me.OutputPorts("UnoccupiedCool"), OutputPort)
            End Get
        End Property

        'OccupiedHeat
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property OccupiedHeatOutput() As OutputPort
            Get
                Return CType(Me.OutputPorts("OccupiedHeat"), OutputPort)
            End Get
        End Property

        'StandbyHeat
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property StandbyHeatOutput() As OutputPort
            Get
                Return CType(Me.OutputPorts("StandbyHeat"), OutputPort)
            End Get
        End Property

        'UnoccupiedHeat
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property UnoccupiedHeatOutput() As OutputPort
            Get
                Return CType(Me.OutputPorts("UnoccupiedHeat"), OutputPort)
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Referenced by name from ControllerSpecific's DynamicBrowsableAttribute. Returning True
        ''' keeps that property always browsable.
        ''' </summary>
        Protected Function CanDisplayControllerSpecific() As Boolean
            Return True
        End Function

#Region "IMeasurementConvertible"
        ''' <summary>
        ''' Gets or sets the measurement system currently used by this object
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Private Property IMeasurementConvertible_MeasurementSystem() As Braretix.Network.Data.MeasurementSystem Implements IMeasurementConvertible.MeasurementSystem
            Get
                ' The getter reads the project, not a stored field, so a value passed to the
                ' setter is not what comes back here. With no project it reports SI.
                If Me.Project IsNot Nothing Then
                    Return Me.Project.MeasurementSystem
                Else
                    Return MeasurementSystem.Metric
                End If
            End Get
            Set(ByVal value As Braretix.Network.Data.MeasurementSystem)

                'Change all unit conversion info
                Me.InputPorts("OccupiedCool").Configuration.UnitConversion.ChangeMeasurementSystem(value)
                Me.InputPorts("StandbyCool").Configuration.UnitConversion.ChangeMeasurementSystem(value)
                Me.InputPorts("UnoccupiedCool").Configuration.UnitConversion.ChangeMeasurementSystem(value)

                Me.InputPorts("OccupiedHeat").Configuration.UnitConversion.ChangeMeasurementSystem(value)
                Me.InputPorts("StandbyHeat").Configuration.UnitConversion.ChangeMeasurementSystem(value)
                Me.InputPorts("UnoccupiedHeat").Configuration.UnitConversion.ChangeMeasurementSystem(value)

                Me.OutputPorts("OccupiedCool").Configuration.UnitConversion.ChangeMeasurementSystem(value)
                Me.OutputPorts("StandbyCool").Configuration.UnitConversion.ChangeMeasurementSystem(value)
                Me.OutputPorts("UnoccupiedCool").Configuration.UnitConversion.ChangeMeasurementSystem(value)

                Me.OutputPorts("OccupiedHeat").Configuration.UnitConversion.ChangeMeasurementSystem(value)
                Me.OutputPorts("StandbyHeat").Configuration.UnitConversion.ChangeMeasurementSystem(value)
                Me.OutputPorts("UnoccupiedHeat").Configuration.UnitConversion.ChangeMeasurementSystem(value)

                'Change all unit formats
                Dim _format As EngineeringUnitsFormat
                ' Only SI selects Celsius, and any other system gets Fahrenheit. Input ports keep
                ' their formats; only outputs are reformatted.
                If value = Braretix.Network.Data.MeasurementSystem.Metric Then
                    _format = New EngineeringUnitsFormat(EngineeringUnits.DegreesCelsius)
                Else
                    _format = New EngineeringUnitsFormat(EngineeringUnits.DegreesFahrenheit)
                End If

                For Each _output As IOutputPort In Me.OutputPorts
                    ' Each output receives its own Clone() result rather than the one _format
                    ' object.
                    _output.Format = _format.Clone()
                Next

            End Set
        End Property
#End Region

    End Class

    ''' <summary>
    ''' Shortstack numeric constant
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()> _
    <SinglePlatformRequirement("ShortStack")> _
    <ContextualHelp(801)> _
    Public Class ShortStackNumericConstant
        Inherits ShortStackConstantObject

        ''' <summary>
        ''' Gets the programmatic name of the block
        ''' </summary>
        ''' <remarks></remarks>
        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                If Me.Document IsNot Nothing AndAlso Me.IndexProperty.Resource IsNot Nothing Then
                    Return CType(Me.IndexProperty.Resource, ShortStackNumericConstantResource).GetDefaultNameToDisplay()
                Else
                    Return ResourceManager.GetResourceDisplayName(GetType(ShortStackNumericConstantResource))
                End If
            End Get
        End Property

        ''' <summary>
        ''' Gets the shape image
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Overrides Function InternalGetImage() As System.Drawing.Image
            Return Block.GetBlockImage("GlobalConstantNumeric")
        End Function

#Region "Properties"
        ''' <summary>
        ''' Gets the resource type property
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        <System.ComponentModel.Browsable(False)> _
        Public Overrides ReadOnly Property ResourceType() As System.Type
            Get
                Return GetType(ShortStackNumericConstantResource)
            End Get
        End Property

#End Region

#Region "Input Ports"
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property InputInput() As InputPort
            Get
                Return CType(Me.InputPorts("Input"), InputPort)
            End Get
        End Property

#End Region

#Region "Output Ports"
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property OutOutput() As OutputPort
            Get
                Return CType(Me.OutputPorts("Output"), OutputPort)
            End Get
        End Property

        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property NumberOutput() As OutputPort
            Get
                Return CType(Me.OutputPorts("Number"), OutputPort)
            End Get
        End Property

#End Region

#Region "Constructors"
        Public Sub New()
            MyBase.New()

            'Create the input and output ports
            Me.CreatePorts()

            'set the width of the block
            Me.Width = 132

        End Sub

        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            ' Deserialization does not run the blank constructor, so ports are rebuilt here. Width
            ' is set only for newly created blocks.
            MyBase.New(info, context)

            'Create the input and output ports
            Me.CreatePorts()
        End Sub

        Protected Overrides Sub CreateProperties()
            Me.Properties.Add(New LimitedResourceProperty("Index", GetType(ShortStackNumericConstantResource)))

            MyBase.CreateProperties()
        End Sub

        Private Sub CreatePorts()
            Me.InputPorts.Add(New InputPort(Me, "Input", PortType.Numeric))

            Me.OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric))
            Me.OutputPorts.Add(New OutputPort(Me, "Number", PortType.Numeric))
            ' OutOutput looks the port up by name, so this must come after the Add calls above.
            Me.OutOutput.SetIsPrimary(True)

            'Hide input
            Me.InputInput.Visible = False

            'Hide the number output
            Me.NumberOutput.Visible = False
        End Sub

#End Region

        ''' <summary>
        ''' Clones the block
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function Clone() As Shape
            Dim _shape As New ShortStackNumericConstant()
            Me.CopyShapeProperties(_shape)
            Return _shape

        End Function

    End Class

    ''' <summary>
    ''' Enumerated constant whose Output format is exposed through IEnumeratedConstant. It has the
    ''' same Input, Output and Number ports as the numeric and boolean constants.
    ''' </summary>
    <Serializable(), SinglePlatformRequirement("ShortStack"), ContextualHelp(803)> _
    Public Class ShortStackEnumConstant
        Inherits ShortStackConstantObject
        Implements IEnumeratedConstant

        ''' <summary>
        ''' Gets the programmatic name of the block
        ''' </summary>
        ''' <remarks></remarks>
        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                If Me.Document IsNot Nothing AndAlso Me.IndexProperty.Resource IsNot Nothing Then
                    Return CType(Me.IndexProperty.Resource, ShortStackEnumConstantResource).GetDefaultNameToDisplay()
                Else
                    Return ResourceManager.GetResourceDisplayName(GetType(ShortStackEnumConstantResource))
                End If
            End Get
        End Property

        ''' <summary>
        ''' Gets the shape image
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Overrides Function InternalGetImage() As System.Drawing.Image
            Return Block.GetBlockImage("GlobalConstantEnum")
        End Function

#Region "Properties"
        ''' <summary>
        ''' Gets the resource type property
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        <System.ComponentModel.Browsable(False)> _
        Public Overrides ReadOnly Property ResourceType() As System.Type
            Get
                Return GetType(ShortStackEnumConstantResource)
            End Get
        End Property

#End Region

#Region "Input Ports"
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property InputInput() As InputPort
            Get
                Return CType(Me.InputPorts("Input"), InputPort)
            End Get
        End Property

#End Region

#Region "Output Ports"
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property OutOutput() As OutputPort
            Get
                Return CType(Me.OutputPorts("Output"), OutputPort)
            End Get
        End Property

        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property NumberOutput() As OutputPort
            Get
                Return CType(Me.OutputPorts("Number"), OutputPort)
            End Get
        End Property

#End Region

        ''' <summary>
        ''' IEnumeratedConstant.Format reads and writes only the Output port's format. The hidden
        ''' Number output keeps its own.
        ''' </summary>
        Private Property IEnumeratedConstant_Format() As PortFormat Implements IEnumeratedConstant.Format
            Get
                Return Me.OutOutput.Format
            End Get
            Set(ByVal value As PortFormat)
                Me.OutOutput.Format = value
            End Set
        End Property

#Region "Constructors"
        Public Sub New()
            MyBase.New()

            'Create the input and output ports
            Me.CreatePorts()

            'Set the default width of the block
            Me.Width = 132

        End Sub

        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            ' Deserialization does not run the blank constructor, so ports are rebuilt here. The
            ' default width applies only to new blocks.
            MyBase.New(info, context)

            'Create the input and output ports
            Me.CreatePorts()
        End Sub

        Protected Overrides Sub CreateProperties()
            Me.Properties.Add(New LimitedResourceProperty("Index", GetType(ShortStackEnumConstantResource)))

            MyBase.CreateProperties()
        End Sub

        Private Sub CreatePorts()
            Me.InputPorts.Add(New InputPort(Me, "Input", PortType.Numeric))

            Me.OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric))
            Me.OutputPorts.Add(New OutputPort(Me, "Number", PortType.Numeric))
            ' OutOutput looks the port up by name, so this must come after the Add calls above.
            Me.OutOutput.SetIsPrimary(True)

            'Hide Input
            Me.InputInput.Visible = False

            'Hide Number
            Me.NumberOutput.Visible = False

        End Sub

#End Region

        ''' <summary>
        ''' Clones the block
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function Clone() As Shape
            Dim _shape As New ShortStackEnumConstant()
            Me.CopyShapeProperties(_shape)
            Return _shape

        End Function

    End Class

    ''' <summary>
    ''' Shortstack boolean constant
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()> _
    <SinglePlatformRequirement("ShortStack")> _
    <ContextualHelp(815)> _
    Public Class ShortStackBooleanConstant
        Inherits ShortStackConstantObject

        ''' <summary>
        ''' Gets the programmatic name of the block
        ''' </summary>
        ''' <remarks></remarks>
        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                If Me.Document IsNot Nothing AndAlso Me.IndexProperty.Resource IsNot Nothing Then
                    Return CType(Me.IndexProperty.Resource, ShortStackBooleanConstantResource).GetDefaultNameToDisplay()
                Else
                    Return ResourceManager.GetResourceDisplayName(GetType(ShortStackBooleanConstantResource))
                End If
            End Get
        End Property

        ''' <summary>
        ''' Gets the shape image
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Overrides Function InternalGetImage() As System.Drawing.Image
            Return Block.GetBlockImage("GlobalConstantBoolean")
        End Function

#Region "Properties"
        ''' <summary>
        ''' Gets the resource type property
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        <System.ComponentModel.Browsable(False)> _
        Public Overrides ReadOnly Property ResourceType() As System.Type
            Get
                Return GetType(ShortStackBooleanConstantResource)
            End Get
        End Property

#End Region

#Region "Input Ports"
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property InputInput() As InputPort
            Get
                Return CType(Me.InputPorts("Input"), InputPort)
            End Get
        End Property

#End Region

#Region "Output Ports"
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property OutOutput() As OutputPort
            Get
                Return CType(Me.OutputPorts("Output"), OutputPort)
            End Get
        End Property

        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property NumberOutput() As OutputPort
            Get
                Return CType(Me.OutputPorts("Number"), OutputPort)
            End Get
        End Property

#End Region

#Region "Constructors"
        ''' <summary>
        ''' The BooleanFormat on Output is set here, after CreatePorts, because the port does not
        ''' exist before that call.
        ''' </summary>
        Public Sub New()
            MyBase.New()

            'Create the input and output ports
            Me.CreatePorts()

            'Set the width of the block
            Me.Width = 132

            'Set the default format
            Me.OutOutput.Format = New BooleanFormat()
        End Sub

        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            ' Only the blank constructor assigns BooleanFormat to Output. This path creates the
            ' ports without setting a format.
            MyBase.New(info, context)

            'Create the input and output ports
            Me.CreatePorts()
        End Sub

        Protected Overrides Sub CreateProperties()
            Me.Properties.Add(New LimitedResourceProperty("Index", GetType(ShortStackBooleanConstantResource)))

            MyBase.CreateProperties()
        End Sub

        Private Sub CreatePorts()
            Me.InputPorts.Add(New InputPort(Me, "Input", PortType.Numeric))

            Me.OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric))
            Me.OutputPorts.Add(New OutputPort(Me, "Number", PortType.Numeric))

            ' OutOutput looks the port up by name, so this must come after the Add calls above.
            Me.OutOutput.SetIsPrimary(True)

            'Hide input
            Me.InputInput.Visible = False

            'Hide number
            Me.NumberOutput.Visible = False

        End Sub

#End Region

#Region "Methods"
        ''' <summary>
        ''' Clones the block
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function Clone() As Shape
            Dim _shape As New ShortStackBooleanConstant()
            Me.CopyShapeProperties(_shape)
            Return _shape

        End Function

#End Region

    End Class

End Namespace
