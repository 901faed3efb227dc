' Places a BACnet generic extension on the diagram as a block whose ports are rebuilt from the
' configuration resource bound through its Index property. UpdateContent passes that resource to
' CreatePorts. CreatePorts walks the resource's register relationships and makes one port per
' register, or one per bitfield for Bit and Update registers, in each direction the register's
' flags allow; InitializePort then sets each port's conversion, format, default value and
' visibility. DeattachFromResource saves the block state in m_BackupState and clears the ports,
' and the next CreatePorts reuses that snapshot if the ports are still empty.
' ChangeMeasurementSystem finally re-applies unit conversion and display units for the project's
' measurement system.
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Units

Namespace Shapes.Blocks.Bacnet
<Serializable, _
 SinglePlatformRequirement("Bacnet"), _
 SinglePlatformRequirement("Template:GenericExtension"), _
 ContextualHelp(5)> _
Public Class BacnetGenericExtension
    Inherits Block
    Implements ISelfResourceManageable
    Implements ILimitedResource
    Implements IResourceDrivenContent
    Implements IMeasurementConvertible

    ''' <summary>
    ''' Holds the state saved at detach until the next CreatePorts consumes it. It is not
    ''' serialized, so it never survives a save.
    ''' </summary>
    <NonSerialized()>
    Private m_BackupState As BlockState = Nothing
#Region "Shape"
    Public Overrides ReadOnly Property ProgrammaticName As String
        Get
            ' The name is taken from the bound resource only when the block is in a document and
            ' bound. Otherwise it falls back to the generic display name of the resource type.
            If [Document] IsNot Nothing AndAlso IndexProperty.Resource IsNot Nothing Then
                Return IndexProperty.Resource.GetDefaultNameToDisplay()
            End If

            Return ResourceManager.GetResourceDisplayName(GetType(BacnetGenericExtensionResource))
        End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property UseDynamicPortCreation As Boolean Implements IDynamicIOBlock.UseDynamicPortCreation
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property Category As BlockCategory
        Get
            Return BlockCategory.Variable
        End Get
    End Property
#End Region

#Region "ILimitedResource"
    ' Must override the implicit implementation due to return type difference.
    Public Shadows ReadOnly Property IndexProperty As LimitedResourceProperty Implements ILimitedResource.IndexProperty
        Get
            ' The property is created under the key "Index" in CreateProperties, and this lookup
            ' relies on that key.
            Return DirectCast(Properties.Item("Index"), LimitedResourceProperty)
        End Get
    End Property

    ' Must override the implicit implementation due to Int32 cast.
    ' This cast cannot be made inside the IndexProperty directly because the core cannot reference the DataType enumeration.
    Public Shadows Property Index As Integer Implements ILimitedResource.Index
        Get
            ' Converts the stored property value to Integer. The setter writes the Integer back
            ' unchanged.
            Return CInt(IndexProperty.Value)
        End Get
        Set(ByVal value As Integer)
            IndexProperty.Value = value
        End Set
    End Property

    <Browsable(False)>
    Public ReadOnly Property ResourceType As Type Implements ILimitedResource.ResourceType
        Get
            Return GetType(BacnetGenericExtensionResource)
        End Get
    End Property
#End Region

#Region "ISelfResourceManageable"
    ''' <summary>
    ''' The field initializer sets this flag to True whenever the block is constructed; it is never
    ''' serialized.
    ''' </summary>
    <NonSerialized()>
    Private m_ResourceManagementEnabled As Boolean = True
    <Browsable(False)>
    Public Property ResourceManagementEnabled As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
        Get
            Return Me.m_ResourceManagementEnabled
        End Get
        Set(value As Boolean)
            Me.m_ResourceManagementEnabled = value
        End Set
    End Property
#End Region

    Public Sub New()

        Me.Width = 200

    End Sub

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

#Region "Method"

    ''' <summary>
    ''' Creates all the properties for this shape.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub CreateProperties()
        ' The single property of this block binds it to a BacnetGenericExtensionResource. Every
        ' lookup of IndexProperty depends on this entry.
        Me.Properties.Add(New LimitedResourceProperty("Index", GetType(BacnetGenericExtensionResource)))
        IndexProperty.AutoAssign = True

    End Sub

    ''' <summary>
    ''' Clones a new instance of a generic extension block
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function Clone() As Shape
        ' Starting from the parameterless constructor means the clone has no ports until its own
        ' content is updated. CopyShapeProperties supplies everything else.
        Dim clonedBacnetGenericExtension = New BacnetGenericExtension()

        CopyShapeProperties(clonedBacnetGenericExtension)

        Return clonedBacnetGenericExtension
    End Function

    Protected Overrides Function InternalGetImage() As Image
        Return GetBlockImage("SmartSensorInput")
    End Function

    ''' <summary>
    ''' Unbind from the resource
    ''' </summary>
    ''' <param name="resource"></param>
    ''' <remarks></remarks>
    Public Sub DeattachFromResource(ByVal resource As ConfigurableResource) Implements IResourceDrivenContent.DeattachFromResource
        'Store a backup ofthe current state to restore if the same resource gets attached again.
        m_BackupState = New BlockState(Me)

        ' Clearing the ports leaves exactly the empty state that CreatePorts checks for before it
        ' reuses m_BackupState.
        InputPorts.Clear()
        OutputPorts.Clear()
        IndexProperty.ReleaseResource()
    End Sub

    Public Sub UpdateContent(ByVal resource As ConfigurableResource) Implements IResourceDrivenContent.UpdateContent
        If resource Is Nothing Then
            Return
        End If

        ' The cast assumes that any resource given to this block is a
        ' BacnetGenericExtensionResource.
        CreatePorts(DirectCast(resource, BacnetGenericExtensionResource))

    End Sub

    ''' <summary>
    ''' Create all register ports (outputs, inputs). If register is bit/update, create all ports based on resource info
    ''' </summary>
    ''' <param name="resource"></param>
    ''' <remarks></remarks>
    Private Sub CreatePorts(ByVal resource As BacnetGenericExtensionResource)
        If (resource Is Nothing) Then
            Return
        End If

        Dim blockState As BlockState
        ' The backup is used only right after a detach, when both port collections are empty.
        ' Otherwise the current ports are captured, so a plain refresh keeps the block's present
        ' state.
        If m_BackupState IsNot Nothing AndAlso InputPorts.Count = 0 AndAlso OutputPorts.Count = 0 Then
            blockState = m_BackupState
        Else
            blockState = New BlockState(Me)
        End If

        ' The backup is cleared so that a saved state is restored at most once.
        m_BackupState = Nothing

        'We clear the ports collection since we will re-create them all, including the standard ones.
        InputPorts.Clear()
        OutputPorts.Clear()

        Dim registerResource As BacnetGenericExtensionRegisterResource = Nothing
        For Each relationship As ResourceRelationship In resource.GetRelationsAsSource(GetType(BacnetGenericExtensionRegisterResource))
            registerResource = DirectCast(relationship.ToResource, BacnetGenericExtensionRegisterResource)
            ' A register without register info is deleted from the configuration and gets no port.
            If (registerResource.RegisterResourceInfo Is Nothing) Then
                registerResource.Delete()
                Continue For
            End If

            ' Bit and Update registers produce one port per bitfield, named after the bitfield.
            ' Every other data type produces one port named after the register.
            If (registerResource.DataType = Common.GenericExtensionRegisterDataType.Bit OrElse
                registerResource.DataType = Common.GenericExtensionRegisterDataType.Update) Then
                For Each bitfield As Common.GenericExtensionBitfieldInfo In registerResource.RegisterResourceInfo.Bitfields

                    ' Direction is a flag set. A register with both the Output and Input bits gets
                    ' an output port and an input port of the same name.
                    If ((registerResource.RegisterResourceInfo.Direction And Common.GenericExtensionRegisterDirection.Output) > 0) Then
                        Dim outputPort = New OutputPort(Me, bitfield.Name, PortType.Numeric)

                        InitializePort(outputPort, bitfield)
                        OutputPorts.Add(outputPort)
                    End If

                    If ((registerResource.RegisterResourceInfo.Direction And Common.GenericExtensionRegisterDirection.Input) > 0) Then
                        Dim inputPort = New InputPort(Me, bitfield.Name, PortType.Numeric, False, 1)
                        InitializePort(inputPort, bitfield)
                        InputPorts.Add(inputPort)
                    End If

                Next
            Else
                If ((registerResource.RegisterResourceInfo.Direction And Common.GenericExtensionRegisterDirection.Output) > 0) Then
                    Dim outputPort = New OutputPort(Me, registerResource.RegisterResourceInfo.Name, PortType.Numeric)
                    ' This resource format survives only if InitializePort sets no other format.
                    ' An SI unit or a non-empty enum key on the register replaces it.
                    outputPort.Format = registerResource.ResourceFormat

                    InitializePort(outputPort, registerResource.RegisterResourceInfo)
                    OutputPorts.Add(outputPort)
                End If

                If ((registerResource.RegisterResourceInfo.Direction And Common.GenericExtensionRegisterDirection.Input) > 0) Then
                    Dim inputPort = New InputPort(Me, registerResource.RegisterResourceInfo.Name, PortType.Numeric, False, 1)
                    InitializePort(inputPort, registerResource.RegisterResourceInfo)
                    InputPorts.Add(inputPort)
                End If
            End If
        Next

        ' The captured state is reapplied only after every port has been rebuilt, so the restore
        ' sees the new ports.
        blockState.Restore(Me)

        ' The incoming resource is passed so that the extension info can be found even when
        ' IndexProperty has no resource yet. If it does have one, that resource takes precedence.
        ChangeMeasurementSystem(resource.ResourceManager.Project.MeasurementSystem, resource)
    End Sub

    ''' <summary>
    ''' The initialization of an output is the same than the input, but the conversion factor is opposite
    ''' </summary>
    ''' <param name="port"></param>
    ''' <param name="field"></param>
    ''' <remarks></remarks>
    Private Sub InitializePort(ByVal port As Port, ByVal field As Common.IGenericExtensionPortInfo)
        ' The enum offset is applied with scale 1.0, and its sign depends on direction. With an
        ' offset of 1, an output gets +1 and an input gets -1.
        If (field.IsEnum) Then
            port.Configuration.UnitConversion = New PortScalingConversionInfo(1.0, If(TypeOf port Is OutputPort, 1, -1) * field.BacnetEnumOffset)
        End If

        ' A negative SiUnit means there is no unit. A unit conversion, when ConversionUnit is set,
        ' replaces any enum scaling set above.
        If (field.SiUnit >= 0) Then
            If (field.ConversionUnit) Then
                Dim usUnit As EngineeringUnits = CType(field.SiUnit, EngineeringUnits)
                Dim siUnit As EngineeringUnits = CType(field.SiUnit, EngineeringUnits)
                port.Configuration.UnitConversion = New PortUnitConversionInfo(usUnit, siUnit, TypeOf port Is InputPort, TypeOf port Is OutputPort)
            End If

            ' Only outputs get a units format, and inputs have their format set to Nothing.
            port.Format = If(TypeOf port Is OutputPort, New EngineeringUnitsFormat(CType(field.SiUnit, EngineeringUnits)), Nothing)
        ElseIf (Not String.IsNullOrEmpty(field.BacnetEnumKey)) Then
            ' This branch runs only when there is no SI unit. The key "boolean" gets a
            ' BooleanFormat, and any other key is resolved through the general enumeration
            ' manager.
            port.Format = If(field.BacnetEnumKey = "boolean", New BooleanFormat(), CustomEnumerations.GeneralEnumerationManager.Instance.GetEnumerationFormat(field.BacnetEnumKey))
        End If

        ' A default value is set only on input ports, and DefaultValue is converted with CDbl.
        If (field.UseDefault AndAlso TypeOf port Is InputPort) Then
            DirectCast(port, InputPort).DefaultValue = New DefaultValueInfo(CDbl(field.DefaultValue))
        End If

        port.Visible = field.InitialVisible
    End Sub

    Private Sub ChangeMeasurementSystem(ByVal newSystem As MeasurementSystem, ByVal comingResource As BacnetGenericExtensionResource)
        ' Without a bound or incoming resource there is no extension id to look up, so nothing
        ' changes. This is always the case for the setter's call when the block is unbound.
        If (IndexProperty.Resource Is Nothing AndAlso comingResource Is Nothing) Then
            Return
        End If

        ' The bound resource is preferred over the incoming one, and its ExtensionId is converted
        ' to an Integer for the lookup.
        Dim extensionInfo As Common.GenericExtensionInfo = Common.GenericExtensionManager.GetGenericExtensionInfo(CInt(DirectCast(If(IndexProperty.Resource IsNot Nothing, IndexProperty.Resource, comingResource), BacnetGenericExtensionResource).ExtensionId.Value))
        If (extensionInfo Is Nothing) Then
            Return
        End If

        For Each registerInfo As Common.GenericExtensionRegisterInfo In extensionInfo.GenericExtensionRegisterDataInfos
            If (registerInfo.DataType = Common.GenericExtensionRegisterDataType.Bit OrElse
                registerInfo.DataType = Common.GenericExtensionRegisterDataType.Update) Then
                For Each bitfield As Common.GenericExtensionBitfieldInfo In registerInfo.Bitfields
                    ' This applies the same rules as CreatePorts: only units of zero or more, and
                    ' the same direction flags, so each call targets a port that CreatePorts would
                    ' have created.
                    If bitfield.SiUnit < 0 Then
                        Continue For
                    End If

                    If ((registerInfo.Direction And Common.GenericExtensionRegisterDirection.Output) > 0) Then
                        ChangePortMeasurementSystem(OutputPorts(bitfield.Name), newSystem, CType(bitfield.SiUnit, EngineeringUnits))
                    End If

                    If ((registerInfo.Direction And Common.GenericExtensionRegisterDirection.Input) > 0) Then
                        ChangePortMeasurementSystem(InputPorts(bitfield.Name), newSystem, CType(bitfield.SiUnit, EngineeringUnits))
                    End If
                Next
            Else
                If registerInfo.SiUnit < 0 Then
                    Continue For
                End If

                If ((registerInfo.Direction And Common.GenericExtensionRegisterDirection.Output) > 0) Then
                    ChangePortMeasurementSystem(OutputPorts(registerInfo.Name), newSystem, CType(registerInfo.SiUnit, EngineeringUnits))
                End If

                If ((registerInfo.Direction And Common.GenericExtensionRegisterDirection.Input) > 0) Then
                    ChangePortMeasurementSystem(InputPorts(registerInfo.Name), newSystem, CType(registerInfo.SiUnit, EngineeringUnits))
                End If
            End If
        Next
    End Sub

    Private Sub ChangePortMeasurementSystem(ByVal port As Port, ByVal newSystem As MeasurementSystem, ByVal unit As EngineeringUnits)
        ' A null port is skipped, which covers any lookup above that returns Nothing.
        If (port Is Nothing) Then
            Return
        End If

        ' Only ports that already carry a unit conversion are switched to the new system.
        If (port.Configuration IsNot Nothing AndAlso port.Configuration.UnitConversion IsNot Nothing) Then
            port.Configuration.UnitConversion.ChangeMeasurementSystem(newSystem)
        End If

        Dim format As EngineeringUnitsFormat = New EngineeringUnitsFormat(unit)
        ' The display unit follows the system read through the MeasurementSystem property. For US
        ' it becomes the base US unit of the SI unit's group, and otherwise the SI unit itself is
        ' shown.
        If (Me.MeasurementSystem = MeasurementSystem.US) Then
            port.Format = New EngineeringUnitsFormat(format.Units.Group.BaseUsUnit)
        Else
            port.Format = format
        End If

    End Sub
#End Region

#Region "IMeasurementConvertible"
    Private Property MeasurementSystem As MeasurementSystem Implements IMeasurementConvertible.MeasurementSystem
        Get
            ' Without a project the value falls back to 0 cast to MeasurementSystem.
            Return If(Me.Project IsNot Nothing, Me.Project.MeasurementSystem, 0)
        End Get
        Set(value As MeasurementSystem)
            ' No incoming resource is passed, so the change applies only while the block is bound.
            ChangeMeasurementSystem(value, Nothing)
        End Set
    End Property
#End Region

End Class
End Namespace
